Namespace Brarevia.NetData
    ''' <summary>
    ''' <para>Καθορίζει άν ένα provider είναι OLE-DB ή Native (συγκεκριμένου database-vendor π.χ. SqlServer, Oracle)</para>
    ''' </summary>
    Public NotInheritable Class DataDriver
        ''' <summary>
        ''' Set only by the constructors and exposed read-only, so a driver never changes after
        ''' creation. The parameterless constructor leaves both names Nothing.
        ''' </summary>
        Private _strDriverName As String
        Private _strProviderName As String
        Private _ProviderType As ProviderTypeEnum
        ''' <summary>
        ''' <para>Creates a driver</para>
        ''' </summary>
        Friend Sub New()
        End Sub
        ''' <summary>
        ''' <para>Creates a driver with the specified options</para>
        ''' </summary>
        Friend Sub New(ByVal strDriverName As String, ByVal strProviderName As String, ByVal ProviderType As ProviderTypeEnum)
            ' The constructors are Friend, so only this assembly creates drivers and callers get
            ' them ready-made.
            _strDriverName = strDriverName
            _strProviderName = strProviderName
            _ProviderType = ProviderType
        End Sub

        ''' <summary>
        ''' <para>The DriverName</para>
        ''' </summary>
        Public ReadOnly Property DriverName() As String
            Get
                Return _strDriverName
            End Get
        End Property

        ''' <summary>
        ''' <para>The ProviderName</para>
        ''' </summary>
        Public ReadOnly Property ProviderName() As String
            Get
                Return _strProviderName
            End Get
        End Property

        ''' <summary>
        ''' <para>The type of the provider (OleDb or Native)</para>
        ''' </summary>
        Public ReadOnly Property ProviderType() As ProviderTypeEnum
            Get
                ' Returns the enum's zero value when the parameterless constructor was used.
                Return _ProviderType
            End Get
        End Property
    End Class
End Namespace
