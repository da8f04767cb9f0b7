' Lists modes for opening a data source, with Unspecified at 0.
Namespace Brarevia.NetData
Public Enum OpenModeEnum
    Unspecified = 0
    ''' <summary>
    ''' ReadWrite 3 equals Read 1 plus Write 2.
    ''' </summary>
    ReadWrite = 3
    Read = 1
    Write = 2
    DenyRead = 4
    DenyWrite = 8
    ''' <summary>
    ''' Exclusive 12 equals DenyRead 4 plus DenyWrite 8.
    ''' </summary>
    Exclusive = 12
    DenyNone = 16
End Enum
End Namespace
