' Describes a foreign key by its own name and the name of the table it references, as plain
' strings. Both values can be set only from within this assembly, either through the constructor
' or the setters, and are read-only to other code.
Namespace Brarevia.NetData
    Public NotInheritable Class DataForeignKey

        ''' <summary>
        ''' Leaves both names Nothing until the assembly sets them.
        ''' </summary>
        Friend Sub New()
        End Sub

        Friend Sub New(ByVal keyName As String, ByVal referencedTableName As String)
            mName = keyName
            ' Stores only the table name; no table object is looked up or checked.
            ReferencedTable = referencedTableName
        End Sub

        Private mName As String    'Name

        Public Property Name() As String
            Friend Set(ByVal Value As String)
                Me.mName = Value
            End Set
            Get
                Return Me.mName
            End Get
        End Property

        Private mReferencedTable As String    'referenced table
        Public Property ReferencedTable() As String
            Friend Set(ByVal Value As String)
                Me.mReferencedTable = Value
            End Set
            Get
                Return Me.mReferencedTable
            End Get
        End Property

    End Class
End Namespace
