' Lists database providers, valued 0 to 5, with Unknow below them.
Namespace Brarevia.NetData
Public Enum ProviderTypeEnum
    ''' <summary>
    ''' Unknow is -1, outside the 0-based provider range.
    ''' </summary>
    Unknow = -1
    Access = 0
    MSSQL = 1
    SQLite = 2
    Firebird = 3
    PostgreSql = 4
    MySQL = 5
End Enum
End Namespace
