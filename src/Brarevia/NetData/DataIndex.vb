' Describes an index by its name and two flags, primary and unique, that are independent of each
' other. All three values are set within this assembly, through the constructor or the Friend
' setters, and are read-only to outside code.
Namespace Brarevia.NetData
    Public NotInheritable Class DataIndex

        ''' <summary>
        ''' Leaves the name Nothing and both flags False.
        ''' </summary>
        Friend Sub New()
        End Sub

        Friend Sub New(ByVal indexName As String, ByVal isPrimary As Boolean, ByVal isUnique As Boolean)
            mName = indexName
            ' The flags are stored as given; nothing here makes a primary index unique.
            Primaty = isPrimary
            Unique = isUnique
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

        Private mPrimaty As Boolean 'Primaty
        ''' <summary>
        ''' Only the setter is Friend, so outside code can read the flag but not change it.
        ''' </summary>
        Public Property Primaty() As Boolean
            Friend Set(ByVal Value As Boolean)
                Me.mPrimaty = Value
            End Set
            Get
                Return Me.mPrimaty
            End Get
        End Property

        Private mUnique As Boolean 'Unique
        Public Property Unique() As Boolean
            Friend Set(ByVal Value As Boolean)
                Me.mUnique = Value
            End Set
            Get
                Return Me.mUnique
            End Get
        End Property

    End Class
End Namespace
