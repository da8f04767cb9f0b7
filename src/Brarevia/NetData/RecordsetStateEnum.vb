' Two recordset states: Closed is 0 and Open is 1.
Namespace Brarevia.NetData
Public Enum RecordsetStateEnum
    Closed = 0
    Open = 1
End Enum
End Namespace
