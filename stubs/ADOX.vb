' Stand-in for the ADOX COM library (Windows only, Access catalogs, users and groups). Only the
' types and members the library calls are declared. No driver of this project reaches the Access
' path, so members that would need the Access engine throw NotSupportedException.
Namespace ADOX
    Public Class Catalog
        Public Property ActiveConnection As Object
        Public ReadOnly Property Tables As Tables
            Get
                Throw ADODB.Unavailable()
            End Get
        End Property
        Public ReadOnly Property Users As Users
            Get
                Throw ADODB.Unavailable()
            End Get
        End Property
        Public ReadOnly Property Groups As Groups
            Get
                Throw ADODB.Unavailable()
            End Get
        End Property
        Public Function Create(ConnectString As String) As Object
            Throw ADODB.Unavailable()
        End Function
    End Class
    Public Class CatalogClass
        Inherits Catalog
    End Class
    Public Class Table
        Public Property Name As String
        Public Property ParentCatalog As Catalog
        Public ReadOnly Property Columns As Columns
            Get
                Throw ADODB.Unavailable()
            End Get
        End Property
        Public ReadOnly Property Properties As Properties
            Get
                Throw ADODB.Unavailable()
            End Get
        End Property
    End Class
    Public Interface Tables
        Default ReadOnly Property Item(Index As Object) As Table
        Sub Append(Item As Object)
        Sub Refresh()
    End Interface
    Public Class Column
        Public Property Name As String
        Public Property ParentCatalog As Catalog
        Public Property Type As DataTypeEnum
        Public Property Attributes As ColumnAttributesEnum
        Public Property DefinedSize As Integer
        Public ReadOnly Property Properties As Properties
            Get
                Throw ADODB.Unavailable()
            End Get
        End Property
    End Class
    Public Interface Columns
        Sub Append(Item As Object, Optional Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional DefinedSize As Integer = 0)
    End Interface
    Public Interface User
        ReadOnly Property Name As String
        Sub SetPermissions(Name As Object, ObjectType As ObjectTypeEnum, Action As ActionEnum, Rights As RightsEnum)
    End Interface
    Public Interface Users
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As User
        Sub Refresh()
    End Interface
    Public Interface Group
        ReadOnly Property Name As String
        ReadOnly Property Users As Users
    End Interface
    Public Interface Groups
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As Group
    End Interface
    Public Interface [Property]
        Property Value As Object
    End Interface
    Public Interface Properties
        Default ReadOnly Property Item(Index As Object) As [Property]
    End Interface
    Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum
    ''' <summary>
    ''' ADOX declares the same full set of data types as ADO; only eleven of them are declared here,
    ''' with ADO's numbers.
    ''' </summary>
    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adGUID = 72
        adLongVarBinary = 205
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum
    Public Enum RightsEnum
        adRightNone = 0
        adRightDrop = 256
        adRightReadDesign = 1024
        adRightWriteDesign = 2048
        adRightCreate = 16384
        adRightInsert = 32768
        adRightDelete = 65536
        adRightReadPermissions = 131072
        adRightWritePermissions = 262144
        adRightWriteOwner = 524288
        adRightFull = 268435456
        adRightUpdate = 1073741824
        adRightRead = &H80000000
    End Enum
    ''' <summary>
    ''' ADOX also has permission targets such as columns, views and procedures; only tables are
    ''' declared.
    ''' </summary>
    Public Enum ObjectTypeEnum
        adPermObjTable = 1
    End Enum
    ''' <summary>
    ''' Of ADOX's grant, set, deny and revoke actions, only set is declared.
    ''' </summary>
    Public Enum ActionEnum
        adAccessSet = 2
    End Enum
End Namespace
