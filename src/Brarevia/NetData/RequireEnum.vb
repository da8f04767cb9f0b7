' Three values: ServerDNS 0, DatabaseName 1, SystemDatabase 2 by declared order.
Namespace Brarevia.NetData
Public Enum RequireEnum
    ServerDNS
    DatabaseName
    SystemDatabase
End Enum
End Namespace
