Namespace Brarevia.NetData
''' <summary>
''' A table column: its name and schema as read by Create, plus a value to write with SQLInsert or
''' SQLUpdate. HasValue stays False until a value is set, so unset fields are left out.
''' </summary>
Public NotInheritable Class Field

    Private _Index As Integer
    Private _Name As String = String.Empty
    Private _BaseName As String = String.Empty
    Private _DataType As DataTypeEnum
    Private _DefinedSize As Integer
    Private _AllowDBNull As Boolean = True
    Private _Unique As Boolean
    Private _PrimaryKey As Boolean
    Private _AutoIncrement As Boolean
    Private _DefaultValue As Object = DBNull.Value
    Private _ReadOnly As Boolean
    Private _Value As Object = DBNull.Value
    Private _HasValue As Boolean
    Private _FullDateTime As Boolean
    Private _InsertExplicitValue As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads the column from an ADO field; AutoIncrement only when IncludeAutoincrement is set.
    ''' </summary>
    Public Sub Create(ByVal oConnection As Connection, ByVal Index As Integer, ByVal oField As ADODB.Field, ByVal Database As String, ByVal UserName As String, ByVal TableName As String, ByVal IncludeAutoincrement As Boolean)
        _Index = Index
        _Name = oField.Name
        _DefinedSize = oField.DefinedSize
        _DataType = DataShared.ToDataType(oConnection.ProviderDriver, CInt(oField.Type), oField.DefinedSize, oField.Precision, oField.NumericScale)
        _AutoIncrement = IncludeAutoincrement AndAlso DataShared.ToBooleanOrFalse(oField.Properties.Item("ISAUTOINCREMENT").Value)
    End Sub

    ''' <summary>
    ''' Reads the column from a row of a schema table (DataReader.GetSchemaTable or
    ''' DataShared.RecordsetSchemaTable). Columns the table lacks count as DBNull.
    ''' </summary>
    Public Sub Create(ByVal oConnection As Connection, ByVal SchemaRow As DataRow, ByVal Database As String, ByVal UserName As String, ByVal TableName As String, ByVal IncludeAutoincrement As Boolean)
        _Name = DataShared.ToStringOrEmpty(SchemaValue(SchemaRow, Common.SchemaTableColumn.ColumnName))
        _BaseName = DataShared.ToStringOrEmpty(SchemaValue(SchemaRow, Common.SchemaTableColumn.BaseColumnName))
        _DefinedSize = DataShared.ToIntegerOrZero(SchemaValue(SchemaRow, Common.SchemaTableColumn.ColumnSize))
        _DataType = DataShared.MapToDataType(oConnection.ProviderDriver, CType(SchemaRow(Common.SchemaTableColumn.DataType), Type),
                                             DataShared.GetTypeCodeByName(SchemaValue(SchemaRow, Common.SchemaTableColumn.ProviderType)), _DefinedSize,
                                             DataShared.ToIntegerOrZero(SchemaValue(SchemaRow, Common.SchemaTableColumn.NumericPrecision)),
                                             DataShared.ToIntegerOrZero(SchemaValue(SchemaRow, Common.SchemaTableColumn.NumericScale)))
        _AllowDBNull = DataShared.ToBooleanOrFalse(SchemaValue(SchemaRow, Common.SchemaTableColumn.AllowDBNull))
        _Unique = DataShared.ToBooleanOrFalse(SchemaValue(SchemaRow, Common.SchemaTableColumn.IsUnique))
        _PrimaryKey = DataShared.ToBooleanOrFalse(SchemaValue(SchemaRow, Common.SchemaTableColumn.IsKey))
        _AutoIncrement = IncludeAutoincrement AndAlso DataShared.ToBooleanOrFalse(SchemaValue(SchemaRow, Common.SchemaTableOptionalColumn.IsAutoIncrement))
        _DefaultValue = SchemaValue(SchemaRow, "Data_Default")
    End Sub

    ''' <summary>
    ''' Sets name, type and size only; Size 0 means unknown, so a String becomes dtMemo.
    ''' </summary>
    Public Sub Create(ByVal oConnection As Connection, ByVal Name As String, ByVal oType As Type, ByVal Size As Integer)
        _Name = Name
        _DefinedSize = Size
        _DataType = DataShared.MapToDataType(oConnection.ProviderDriver, oType, 0, Size, 0, 0)
    End Sub

    Private Shared Function SchemaValue(ByVal SchemaRow As DataRow, ByVal Column As String) As Object
        If DataShared.HasColumn(SchemaRow.Table, Column) Then Return SchemaRow(Column)
        Return DBNull.Value
    End Function

    Public Function Clone() As Field
        Return CType(Me.MemberwiseClone(), Field)
    End Function

    ''' <summary>
    ''' True once a value is set, until ValueReset.
    ''' </summary>
    Public Function HasValue() As Boolean
        Return _HasValue
    End Function

    Public Sub ValueReset()
        ValueReset(False)
    End Sub

    ''' <summary>
    ''' Clears the value. With bDefaultValueNoDbNull the field instead takes the empty value of its
    ''' type (String=String.Empty, Number=0, DateTime=Now, Boolean=False); binary stays unset.
    ''' </summary>
    Public Sub ValueReset(ByVal bDefaultValueNoDbNull As Boolean)
        _Value = DBNull.Value
        _HasValue = False
        If Not bDefaultValueNoDbNull Then Exit Sub
        Select Case _DataType
            Case DataTypeEnum.dtText, DataTypeEnum.dtMemo : SetValueField(String.Empty)
            Case DataTypeEnum.dtDate : SetValueField(Now)
            Case DataTypeEnum.dtTime : SetValueField(TimeSpan.Zero)
            Case DataTypeEnum.dtBoolean : SetValueField(False)
            Case DataTypeEnum.dtGuid : SetValueField(Guid.Empty)
            Case DataTypeEnum.dtBinary
            Case Else : SetValueField(0)
        End Select
    End Sub

    Friend Sub SetValueField(ByVal Value As Object)
        _Value = Value
        _HasValue = True
    End Sub

    Friend Sub SetIndex(ByVal Index As Integer)
        _Index = Index
    End Sub

    Friend Sub SetName(ByVal Name As String)
        _Name = Name
    End Sub

    Friend Sub SetReadOnly(ByVal bReadOnly As Boolean)
        _ReadOnly = bReadOnly
    End Sub

    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal Value As Object)
            SetValueField(Value)
        End Set
    End Property

    ''' <summary>
    ''' Date values are written with their time part when True.
    ''' </summary>
    Public Property FullDateTime() As Boolean
        Get
            Return _FullDateTime
        End Get
        Set(ByVal Value As Boolean)
            _FullDateTime = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, SQLInsert writes this field even if it is AutoIncrement or ReadOnly.
    ''' </summary>
    Public Property InsertExplicitValue() As Boolean
        Get
            Return _InsertExplicitValue
        End Get
        Set(ByVal Value As Boolean)
            _InsertExplicitValue = Value
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' The column name in its base table, or String.Empty when the schema gives none.
    ''' </summary>
    Public ReadOnly Property BaseName() As String
        Get
            Return _BaseName
        End Get
    End Property

    Public ReadOnly Property DataType() As DataTypeEnum
        Get
            Return _DataType
        End Get
    End Property

    Public ReadOnly Property DefinedSize() As Integer
        Get
            Return _DefinedSize
        End Get
    End Property

    Public ReadOnly Property AllowDBNull() As Boolean
        Get
            Return _AllowDBNull
        End Get
    End Property

    Public ReadOnly Property Unique() As Boolean
        Get
            Return _Unique
        End Get
    End Property

    Public ReadOnly Property PrimaryKey() As Boolean
        Get
            Return _PrimaryKey
        End Get
    End Property

    Public ReadOnly Property AutoIncrement() As Boolean
        Get
            Return _AutoIncrement
        End Get
    End Property

    ''' <summary>
    ''' DBNull.Value means the column has no default.
    ''' </summary>
    Public ReadOnly Property DefaultValue() As Object
        Get
            Return _DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' Set by the Fields collection the field belongs to; read-only fields are not written or reset.
    ''' </summary>
    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
    End Property

End Class
End Namespace
