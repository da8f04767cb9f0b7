' Lists capabilities, each with an explicit distinct value from -1 to 20.
Namespace Brarevia.NetData
Public Enum SupportsEnum
    ''' <summary>
    ''' Authentication is -1, below AsyncFetch at 0.
    ''' </summary>
    Authentication = -1
    AsyncFetch = 0
    DatabaseBackup = 1
    DatabaseCompact = 2
    DatabaseDelete = 4
    DatabaseExist = 5
    ''' <summary>
    ''' DatabaseCreate is 3, declared out of numeric order.
    ''' </summary>
    DatabaseCreate = 3
    DatabasePassword = 6
    DatabaseRestore = 7
    DatabasesList = 8
    ForeignKeys = 9
    Groups = 10
    GroupUsers = 11
    OSAuthentication = 12
    Procedures = 13
    Schemas = 14
    Transactions = 15
    Triggers = 16
    Users = 17
    UserPasswordChange = 18
    Views = 19
    OpenMode = 20
End Enum
End Namespace
