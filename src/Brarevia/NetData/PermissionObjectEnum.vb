' Lists four object kinds, valued 0 to 3 in declared order.
Namespace Brarevia.NetData
Public Enum PermissionObjectEnum
    Database
    Table
    View
    Procedure
End Enum
End Namespace
