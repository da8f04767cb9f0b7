Imports Brarevia.NetData

Namespace Brarevia.NetData
''' <summary>
''' Execute in run-time a SQL Insert statement
''' using the Fields Collection as value source
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class SQLInsert
    Private _Connection As Connection
    Private _DefaultValueNoDbNull As Boolean = False
    Private _FullSchemaFields As Boolean = False
    Private _Fields As New Fields(True)
    Private _ReplaceSingleQuoteWithCompatibleChar As Boolean = False
    Private mySB As New System.Text.StringBuilder(1024)
    Private _TableName As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub New(ByVal oConnection As Connection, ByVal TableName As String)
        Init(oConnection, TableName, False, False)
    End Sub

    Public Sub New(ByVal oConnection As Connection, ByVal TableName As String, ByVal bDefaultValueNoDbNull As Boolean)
        Init(oConnection, TableName, bDefaultValueNoDbNull, False)
    End Sub

    Public Sub New(ByVal oConnection As Connection, ByVal TableName As String, ByVal bDefaultValueNoDbNull As Boolean, bFullSchemaFields As Boolean)
        Init(oConnection, TableName, bDefaultValueNoDbNull, bFullSchemaFields)
    End Sub

    ''' <summary>
    ''' Execute the SQL Insert and return True if success otherwise raise an Exception
    ''' </summary>
    ''' <returns>True if record writed otherwise raise an Exception</returns>
    ''' <remarks></remarks>
    Public Function Execute() As Boolean
        Return Execute(String.Empty, True)
    End Function

    ''' <summary>
    ''' Execute the SQL Insert and return True if success otherwise raise an Exception
    ''' </summary>
    ''' <param name="FieldCounter">The field name as counter for the record (Normaly is the Identity Field)</param>
    ''' <returns>True if record writed otherwise raise an Exception</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal FieldCounter As String) As Boolean
        Return Execute(FieldCounter, True)
    End Function

    ''' <summary>
    ''' Execute the SQL Insert and return True if success otherwise raise an Exception
    ''' </summary>
    ''' <param name="ExcludeBinaryFieldsType">Is true by default</param>
    ''' <returns>True if record writed otherwise raise an Exception</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal ExcludeBinaryFieldsType As Boolean) As Boolean
        Return Execute(String.Empty, ExcludeBinaryFieldsType)
    End Function

    ''' <summary>
    ''' Execute the SQL Insert and return True if success otherwise raise an Exception
    ''' </summary>
    ''' <param name="FieldCounter">The field name as counter for the record (Normaly is the Identity Field)</param>
    ''' <param name="ExcludeBinaryFieldsType">Is true by default</param>
    ''' <returns>True if record writed otherwise raise an Exception</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal FieldCounter As String, ByVal ExcludeBinaryFieldsType As Boolean) As Boolean

        Execute = False
        If Check() Then

            ' The values come first: they set the counter field, which the column list then includes.
            Dim sValues As String = GetValues(FieldCounter, ExcludeBinaryFieldsType)
            Dim sStart As String = GetStart(ExcludeBinaryFieldsType)

            If sValues.Length = 0 Then Throw New System.Exception("No Valid field type for insert operation!")

            mySB.Length = 0
            With mySB
                .Append(sStart)
                .Append(sValues)
            End With

            Try
                Execute = _Connection.ExecuteSqlCommand(mySB.ToString, True)
            Catch ex As System.Exception
                DataShared.AddErrorContext(ex, mySB.ToString)
                Throw ex
            End Try

        End If

    End Function

    ''' <summary>
    ''' Get the SQL Insert statement And return as String
    ''' </summary>
    ''' <param name="FieldCounter">The field name as counter for the record (Normaly is the Identity Field)</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function SQL(ByVal FieldCounter As String) As String
        Return SQL(FieldCounter, True)
    End Function

    ''' <summary>
    ''' Get the SQL Insert statement And return as String
    ''' </summary>
    ''' <param name="ExcludeBinaryFieldsType">Is true by default</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function SQL(ByVal ExcludeBinaryFieldsType As Boolean) As String
        Return SQL(String.Empty, ExcludeBinaryFieldsType)
    End Function

    ''' <summary>
    ''' Get the SQL Insert statement And return as String
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function SQL() As String
        Return SQL(String.Empty, True)
    End Function

    ''' <summary>
    ''' Get the SQl for insert record in a table mapped in this class or, trought his properties
    ''' </summary>
    ''' <param name="FieldCounter">The field name as counter for the record (Normaly is the Identity Field)</param>
    ''' <param name="ExcludeBinaryFieldsType">Is true by default</param>
    ''' <exception cref="System.Exception">Throws when the instance is not valid</exception>
    ''' <returns>The SQL statement as string</returns>
    ''' <remarks></remarks>
    Public Function SQL(ByVal FieldCounter As String, ByVal ExcludeBinaryFieldsType As Boolean) As String

        SQL = String.Empty
        If Check() Then
            ' The values come first: they set the counter field, which the column list then includes.
            Dim sValues As String = GetValues(FieldCounter, ExcludeBinaryFieldsType)
            Dim sStart As String = GetStart(ExcludeBinaryFieldsType)

            If sValues.Length = 0 Then Throw New System.Exception("No Valid field type for insert operation!")

            mySB.Length = 0
            With mySB
                .Append(sStart)
                .Append(sValues)
                SQL = mySB.ToString
            End With

        End If

    End Function

    ''' <summary>
    ''' Get the start of sql insert definition
    ''' </summary>
    ''' <param name="ExcludeBinaryFieldsType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStart(ExcludeBinaryFieldsType As Boolean) As String

        Dim bFullFields As Boolean = False

        mySB.Length = 0
        With mySB
            .Append("INSERT INTO ")
            .Append(_Connection.FormatSQL(_TableName, False))
            .Append(" (")

            For i As Integer = 0 To _Fields.Count - 1

                With _Fields.Item(i)
                    If Not ((Not .AutoIncrement AndAlso Not .ReadOnly) OrElse .InsertExplicitValue) Then Continue For
                    If Not .HasValue() Then Continue For
                    If .DataType = DataTypeEnum.dtBinary Then
                        If ExcludeBinaryFieldsType = False Then
                            Throw New System.Exception("Binary field cannot be included in value fields for table '" & _TableName & "', column: " & .Name)
                        End If
                    Else
                        If bFullFields Then mySB.Append(",")
                        If .BaseName.Length > 0 Then
                            mySB.Append(_Connection.FormatSQL(.BaseName, False))
                        Else
                            mySB.Append(_Connection.FormatSQL(.Name, False))
                        End If
                        bFullFields = True
                    End If
                End With

            Next

            .Append(") VALUES (")
        End With

        Return mySB.ToString

    End Function

    ''' <summary>
    ''' Get the values part of string
    ''' </summary>
    ''' <param name="FieldCounter"></param>
    ''' <param name="ExcludeBinaryFieldsType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetValues(FieldCounter As String, ExcludeBinaryFieldsType As Boolean) As String

        Dim bfullFields As Boolean = False

        mySB.Length = 0
        With mySB

            For i As Integer = 0 To _Fields.Count - 1

                With _Fields(i)

                    If Not ((Not .AutoIncrement AndAlso Not .ReadOnly) OrElse .InsertExplicitValue) Then Continue For

                    If FieldCounter.Length > 0 Then
                        If FieldCounter.ToUpper = .Name.ToUpper Then
                            If .BaseName.Length > 0 Then
                                .SetValueField(_Connection.CounterValue(_TableName, .BaseName))
                            Else
                                .SetValueField(_Connection.CounterValue(_TableName, .Name))
                            End If

                        End If
                    End If

                    If Not .HasValue() Then Continue For
                    If .DataType = DataTypeEnum.dtBinary Then
                        If ExcludeBinaryFieldsType = False Then
                            Throw New System.Exception("Binary field cannot be included in value fields for table '" & _TableName & "', column: " & .Name)
                        End If
                    Else
                        If bfullFields Then mySB.Append(",")
                        If .DataType = DataTypeEnum.dtText OrElse .DataType = DataTypeEnum.dtMemo Then

                            If _ReplaceSingleQuoteWithCompatibleChar Then
                                If DataShared.IsNullOrEmptyValue(.Value) = False Then
                                    Dim sValue As String = CStr(.Value).Replace("'"c, Chr(146))
                                    mySB.Append(_Connection.SqlValue(sValue, .DataType))
                                Else
                                    mySB.Append(_Connection.SqlValue(.Value, .DataType))
                                End If
                            Else
                                mySB.Append(_Connection.SqlValue(.Value, .DataType))
                            End If

                        Else
                            mySB.Append(_Connection.SqlValue(.Value, .DataType, .FullDateTime))
                        End If

                        bfullFields = True

                    End If

                End With
            Next

            If bfullFields Then .Append(")")

            GetValues = mySB.ToString

        End With

    End Function

    ''' <summary>
    ''' Checks for valid initialization
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Check() As Boolean

        If _Connection Is Nothing Then Throw New System.Exception("Invalid instance")
        If String.IsNullOrEmpty(_TableName) Then Throw New System.Exception("Empty table name")
        If _Fields.Count = 0 Then Throw New System.Exception("Empty fields collection")
        Return True

    End Function

    ''' <summary>
    ''' Clear all fields values. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearValues()
        For i As Integer = 0 To _Fields.Count - 1
            If Not _Fields.Item(i).ReadOnly Then
                _Fields.Item(i).ValueReset(_DefaultValueNoDbNull)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Initialize the class and their properties
    ''' </summary>
    ''' <param name="oConnection"></param>
    ''' <param name="TableName"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal oConnection As Connection, ByVal TableName As String)
        Init(oConnection, TableName, False, False)
    End Sub

    ''' <summary>
    ''' Initialize the class and their properties
    ''' </summary>
    ''' <param name="oConnection"></param>
    ''' <param name="TableName"></param>
    ''' <param name="bDefaultValueNoDbNull"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal oConnection As Connection, ByVal TableName As String, bDefaultValueNoDbNull As Boolean)
        Init(oConnection, TableName, bDefaultValueNoDbNull, False)
    End Sub

    ''' <summary>
    ''' Initialize the class and their properties
    ''' </summary>
    ''' <param name="oConnection"></param>
    ''' <param name="TableName"></param>
    ''' <param name="bDefaultValueNoDbNull"></param>
    ''' <param name="bFullSchemaFields"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal oConnection As Connection, ByVal TableName As String, bDefaultValueNoDbNull As Boolean, bFullSchemaFields As Boolean)
        _Connection = oConnection
        _TableName = TableName
        _DefaultValueNoDbNull = bDefaultValueNoDbNull
        _FullSchemaFields = bFullSchemaFields
        If bFullSchemaFields Then
            _Fields = _Connection.TableFieldsList(TableName, True, True)
        Else
            _Fields = _Connection.GetTableFields(TableName)
        End If
        If bDefaultValueNoDbNull Then ClearValues()
    End Sub

    ''' <summary>
    ''' Get or set a default value of properties (String=String.Empty, Number=0, DateTime=Now, Boolean=false)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DefaultValueNoDbNull() As Boolean
        Get
            Return _DefaultValueNoDbNull
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValueNoDbNull = Value
        End Set
    End Property

    ''' <summary>
    ''' Return a Fields collection of Field object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Fields() As Fields
        Get
            Return _Fields
        End Get
    End Property

    ''' <summary>
    ''' Get or set the Replace Single Quote(') with Compatible char property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Default Value is false. Set true if is compatible with result</remarks>
    Public Property ReplaceSingleQuoteWithCompatibleChar() As Boolean
        Get
            Return _ReplaceSingleQuoteWithCompatibleChar
        End Get
        Set(ByVal Value As Boolean)
            _ReplaceSingleQuoteWithCompatibleChar = Value
        End Set
    End Property


    ''' <summary>
    ''' Return a Table Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TableName() As String
        Get
            Return _TableName
        End Get
    End Property

    ''' <summary>
    ''' Get a boolean value that represents the FullSchemaFields 
    ''' </summary>
    ''' <value></value>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FullSchemaFields() As Boolean
        Get
            Return _FullSchemaFields
        End Get
    End Property

    ''' <summary>
    ''' Return the Connection object for this instance
    ''' </summary>
    ''' <value></value>
    ''' <returns>A Connection object</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Connection() As Connection
        Get
            Return _Connection
        End Get
    End Property

End Class
End Namespace
