Namespace Brarevia.NetData
''' <summary>
''' <para>Ένα ζευγάρι Key-Value που αποτελεί μέρος ενός ConnectionString</para>
''' </summary>
Public NotInheritable Class ConnectionStringProperty
    Private _key, _value As String
    Private _valueType As ConnectionStringValueTypeEnum

    ''' <summary>
    ''' <para>Constructs a ConnectionStringProperty with the specified Key and Value</para>
    ''' </summary>
    Public Sub New(ByVal sKey As String, ByVal sValue As String, _
                   ByVal sValueType As ConnectionStringValueTypeEnum)
        ' An empty key is rejected because every pair needs a key. The value is not checked and
        ' may be empty.
        If sKey.Length = 0 Then
            Throw New Exception(Global.About.StringTable.ReadPackedString(2492))
        End If
        _key = sKey
        _value = sValue
        _valueType = sValueType
    End Sub

    ''' <summary>
    ''' <para>The Key</para>
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' <para>The Value</para>
    ''' </summary>
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            ' Only the value can change after construction. The key and value type stay fixed.
            _value = Value
        End Set
    End Property

    ''' <summary>
    ''' <para>The ValueType. Like Default,Required,NotApplied,InUse etc.</para>
    ''' </summary>
    Public ReadOnly Property ValueType() As ConnectionStringValueTypeEnum
        Get
            Return _valueType
        End Get
    End Property
End Class
End Namespace
