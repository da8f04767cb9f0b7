' Builds SQL from in-memory descriptions of tables and field values. SQLTable records one table's
' name, the table it joins to, the join type and the join fields, and can split either name around
' a case-insensitive alias prefix. SQLTables creates these records and gives each one its own copy
' of the prefix. SQLUpdate is bound to a Connection and a table by Init, which loads that table's
' Fields from the connection. It turns the fields that carry values, plus an optional Where text,
' into one statement that SQL returns and Execute runs. Init must come before SQL or Execute, or
' the connection check throws.
Namespace Brarevia.NetData
  Public NotInheritable Class SQLTable
    Private csTableName As String = String.Empty, csJoinTable As String = String.Empty,
      csJoinFields As String = String.Empty
    Private ceJoinType As JoinTypeEnum = JoinTypeEnum.InnerJoin
    ''' <summary>
    ''' This default is always replaced by the constructor argument. The constructor is Friend, so
    ''' instances come from SQLTables.Add, which passes the collection's prefix.
    ''' </summary>
    Private csTableAliasPrefix As String = About.StringTable.ReadPackedString(22912)
    Friend Sub New(ByVal TableAliasPrefix As String)
      csTableAliasPrefix = TableAliasPrefix
    End Sub
    Public Property JoinType() As JoinTypeEnum
      Get
        Return ceJoinType
      End Get
      Set
        ceJoinType = Value
      End Set
    End Property
    Public Property JoinFields() As String
      Get
        Return csJoinFields
      End Get
      Set
        csJoinFields = Value
      End Set
    End Property
    Public Property JoinTable() As String
      Get
        Return csJoinTable
      End Get
      Set
        csJoinTable = Value
      End Set
    End Property

    ''' <summary>
    ''' The setter is Friend, so only code in this assembly such as SQLTables.Add sets the name.
    ''' Outside callers may change only the join table, join type and join fields.
    ''' </summary>
    Public Property TableName() As String
      Get
        Return csTableName
      End Get
      Friend Set
        csTableName = Value
      End Set
    End Property

    ''' <summary>
    ''' Both checks compare upper-cased copies, so the prefix matches whatever its case.
    ''' </summary>
    Friend Function TableNameContainsAlias() As Boolean
      Return csTableName.ToUpper.Contains(csTableAliasPrefix.ToUpper)
    End Function
    Friend Function JoinTableContainsAlias() As Boolean
      Return csJoinTable.ToUpper.Contains(csTableAliasPrefix.ToUpper)
    End Function

    ''' <summary>
    ''' Example: with prefix "~" and name "Orders ~ o", IndexOf gives 7, and Substring(0, 7) is
    ''' "Orders ", which TrimEnd turns into "Orders". With no prefix present, the whole name comes
    ''' back unchanged.
    ''' </summary>
    Friend Function TableNameBeforeAlias() As String
      Dim li As Integer = 0

      li = csTableName.ToUpper.IndexOf(csTableAliasPrefix.ToUpper)
      If li = -1 Then Return csTableName
      Return csTableName.Substring(0, li).TrimEnd
    End Function
    ''' <summary>
    ''' Same example: the text starts at 7 + 1 = 8, giving " o", which TrimStart turns into "o". A
    ''' name without the prefix is returned whole, so callers cannot tell the two cases apart from
    ''' the result alone.
    ''' </summary>
    Friend Function TableNameAfterAlias() As String
      Dim li As Integer

      li = csTableName.ToUpper.IndexOf(csTableAliasPrefix.ToUpper)
      If li = -1 Then Return csTableName
      Return csTableName.Substring(li + csTableAliasPrefix.Length).TrimStart
    End Function
    ''' <summary>
    ''' Applies the same split as TableNameBeforeAlias and TableNameAfterAlias to the join table's
    ''' text.
    ''' </summary>
    Friend Function JoinTableBeforeAlias() As String
      Dim li As Integer

      li = csJoinTable.ToUpper.IndexOf(csTableAliasPrefix.ToUpper)
      If li = -1 Then Return csJoinTable
      Return csJoinTable.Substring(0, li).TrimEnd
    End Function
    Friend Function JoinTableAfterAlias() As String
      Dim li As Integer

      li = csJoinTable.ToUpper.IndexOf(csTableAliasPrefix.ToUpper)
      If li = -1 Then Return csJoinTable
      Return csJoinTable.Substring(li + csTableAliasPrefix.Length).TrimStart
    End Function
    Public Function TableAliasPrefix() As String
      Return csTableAliasPrefix
    End Function
  End Class

  Public NotInheritable Class SQLTables
    Inherits System.Collections.Specialized.NameObjectCollectionBase

    ''' <summary>
    ''' Each SQLTable keeps its own copy of this prefix from the moment it is created.
    ''' </summary>
    Private csTableAliasPrefix As String = About.StringTable.ReadPackedString(22912)
    Friend Sub New(ByVal TableAliasPrefix As String)
      csTableAliasPrefix = TableAliasPrefix
    End Sub

    ''' <summary>
    ''' The shorter overloads fill in an empty join table, InnerJoin and empty join fields, then
    ''' delegate to the four-argument Add.
    ''' </summary>
    Public Function Add(ByVal TableName As String) As SQLTable
      Return Add(TableName, String.Empty, JoinTypeEnum.InnerJoin, String.Empty)
    End Function
    Public Function Add(ByVal TableName As String, ByVal JoinTable As String) As SQLTable
      Return Add(TableName, JoinTable, JoinTypeEnum.InnerJoin, String.Empty)
    End Function
    Public Function Add(ByVal TableName As String, ByVal JoinTable As String, ByVal JoinType As JoinTypeEnum) As SQLTable
      Return Add(TableName, JoinTable, JoinType, String.Empty)
    End Function
    Public Function Add(ByVal TableName As String, ByVal JoinTable As String, ByVal JoinType As JoinTypeEnum, ByVal JoinFields As String) As SQLTable
      Dim loItem As New SQLTable(csTableAliasPrefix)

      loItem.TableName = TableName
      loItem.JoinTable = JoinTable
      loItem.JoinType = JoinType
      loItem.JoinFields = JoinFields

      ' The key is Nothing, so items are reached only by index, and adding the same table name
      ' twice gives two separate entries.
      MyBase.BaseAdd(Nothing, loItem)

      Return loItem
    End Function
    Public Sub Clear()
      MyBase.BaseClear()
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As SQLTable
      Get
        Return CType(MyBase.BaseGet(Index), SQLTable)
      End Get
    End Property
    ''' <summary>
    ''' BaseGetAllValues returns an array of the items. The enumerator walks that copy, so calling
    ''' Remove or Add during a loop does not disturb it.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator
      Return MyBase.BaseGetAllValues(GetType(SQLTable)).GetEnumerator
    End Function
    Public Sub Remove(ByVal Index As Integer)
      MyBase.BaseRemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Changing the prefix here affects only tables added afterwards. Tables already added keep the
    ''' prefix they were given.
    ''' </summary>
    Public Property TableAliasPrefix() As String
      Get
        Return csTableAliasPrefix
      End Get
      Set
        csTableAliasPrefix = Value
      End Set
    End Property
  End Class

  Public NotInheritable Class SQLUpdate
    ''' <summary>
    ''' csSQL is one buffer shared by SQL and Execute. Each call clears it first, so it always holds
    ''' the most recent statement.
    ''' </summary>
    Private coConnection As Connection,
      csTableName As String = String.Empty, coFields As Fields,
      csSQL As System.Text.StringBuilder = New System.Text.StringBuilder(1024),
      csWhere As String = String.Empty,
      cbReplaceSingleQuoteWithCompatibleChar As Boolean = False

    ''' <summary>
    ''' Leaves coConnection as Nothing with an empty field list. SQL and Execute throw until Init is
    ''' called.
    ''' </summary>
    Public Sub New()
      coFields = New Fields(True)
    End Sub
    Public Sub New(ByVal oConnection As Connection, ByVal TableName As String)
      Me.Init(oConnection, TableName)
    End Sub

    Public Overloads Function Execute() As Boolean
      Return Execute(String.Empty, True)
    End Function
    Public Overloads Function Execute(ByVal FieldCounter As String) As Boolean
      Return Execute(FieldCounter, True)
    End Function
    Public Overloads Function Execute(ByVal ExcludeBinaryFieldsType As Boolean) As Boolean
      Return Execute(String.Empty, ExcludeBinaryFieldsType)
    End Function
    ''' <summary>
    ''' Returns whatever ExecuteSqlCommand reports. Every failed check throws instead of returning
    ''' False.
    ''' </summary>
    Public Overloads Function Execute(ByVal FieldCounter As String, ByVal ExcludeBinaryFieldsType As Boolean) As Boolean
      Dim lbResult As Boolean = False

      If AssertSQLUpdate() Then
        Dim lbData As Boolean = False

        csSQL.Length = 0
        csSQL.Append(About.StringTable.ReadPackedString(83628)).Append(coConnection.FormatSQL(csTableName, False)).Append(About.StringTable.ReadPackedString(83643))
        ' A field is emitted only if it is not AutoIncrement, not ReadOnly and HasValue. The field
        ' named by FieldCounter is also skipped.
        For i As Integer = 0 To coFields.Count - 1
          With coFields(i)
            If Not .AutoIncrement AndAlso Not .ReadOnly Then
              If .HasValue Then
                ' The name match ignores case. Example: Execute("ID") with fields ID, Name and a
                ' binary Photo, all holding values, emits only the Name pair, because ID matches
                ' FieldCounter and Photo is binary.
                If FieldCounter.Length > 0 AndAlso .Name.ToUpper = FieldCounter.ToUpper Then Continue For
                ' Binary fields are never written into the text. By default they are skipped
                ' silently; if ExcludeBinaryFieldsType is False, the first binary field with a
                ' value throws instead.
                If .DataType = DataTypeEnum.dtBinary Then
                  If Not ExcludeBinaryFieldsType Then
                    Throw New Exception(About.StringTable.ReadPackedString(107546) & csTableName & About.StringTable.ReadPackedString(87845) & .Name)
                  End If
                Else
                  ' lbData is True after the first pair, so the separator is placed between pairs
                  ' and never before the first one.
                  If lbData Then csSQL.Append(About.StringTable.ReadPackedString(89342))
                  ' With the flag set, each apostrophe in a non-empty text or memo value is
                  ' replaced by Chr(146) before SqlValue formats it. Empty or null values are
                  ' formatted as they are.
                  If cbReplaceSingleQuoteWithCompatibleChar AndAlso (.DataType = DataTypeEnum.dtText OrElse .DataType = DataTypeEnum.dtMemo) Then
                    If Not DataShared.IsNullOrEmptyValue(.Value) Then
                      Dim lsVal As String = CStr(.Value).Replace("'"c, Chr(146))
                      csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(lsVal, .DataType, .FullDateTime))
                    Else
                      csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(.Value, .DataType, .FullDateTime))
                    End If
                  Else
                    csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(.Value, .DataType, .FullDateTime))
                  End If
                  lbData = True
                End If
              End If
            End If
          End With
        Next i
        ' Where is appended verbatim after a fixed lead-in. An empty or Nothing Where adds no
        ' clause.
        If Not String.IsNullOrEmpty(csWhere) Then
          csSQL.Append(About.StringTable.ReadPackedString(83577))
          csSQL.Append(csWhere)
        End If

        ' If no field produced a pair, the buffer is cleared before throwing, so it never holds a
        ' half-built statement.
        If Not lbData Then
          csSQL.Length = 0
          Throw New Exception(About.StringTable.ReadPackedString(107635))
        End If

        ' The statement text is attached to the exception as context before it is rethrown, so
        ' callers see which SQL failed.
        Try
          lbResult = coConnection.ExecuteSqlCommand(csSQL.ToString, True)
        Catch loEx As Exception
          DataShared.AddErrorContext(loEx, csSQL.ToString)
          Throw loEx
        End Try
      End If
      Return lbResult
    End Function
    Public Overloads Function SQL(ByVal FieldCounter As String) As String
      Return SQL(FieldCounter, True)
    End Function
    Public Overloads Function SQL(ByVal ExcludeBinaryFieldsType As Boolean) As String
      Return SQL(String.Empty, ExcludeBinaryFieldsType)
    End Function
    ''' <summary>
    ''' Builds the same text as Execute but returns it instead of running it. One difference: text
    ''' and memo values go through the two-argument SqlValue, without FullDateTime.
    ''' </summary>
    Public Overloads Function SQL(ByVal FieldCounter As String, ByVal ExcludeBinaryFieldsType As Boolean) As String
      Dim lsSQL As String = String.Empty

      If AssertSQLUpdate() Then
        Dim lbData As Boolean = False

        csSQL.Length = 0
        csSQL.Append(About.StringTable.ReadPackedString(83628)).Append(coConnection.FormatSQL(csTableName, False)).Append(About.StringTable.ReadPackedString(83643))
        For i As Integer = 0 To coFields.Count - 1
          With coFields(i)
            If Not .AutoIncrement AndAlso Not .ReadOnly Then
              If .HasValue Then
                If FieldCounter.Length > 0 AndAlso .Name.ToUpper = FieldCounter.ToUpper Then Continue For
                If .DataType = DataTypeEnum.dtBinary Then
                  If Not ExcludeBinaryFieldsType Then
                    Throw New Exception(About.StringTable.ReadPackedString(107546) & csTableName & About.StringTable.ReadPackedString(87845) & .Name)
                  End If
                Else
                  If lbData Then csSQL.Append(About.StringTable.ReadPackedString(89342))
                  ' Only non-text types pass FullDateTime here. Text and memo values, with or
                  ' without apostrophe replacement, use the shorter SqlValue call.
                  If .DataType = DataTypeEnum.dtText OrElse .DataType = DataTypeEnum.dtMemo Then
                    If cbReplaceSingleQuoteWithCompatibleChar Then
                      If Not DataShared.IsNullOrEmptyValue(.Value) Then
                        Dim lsVal As String = CStr(.Value).Replace("'"c, Chr(146))
                        csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(lsVal, .DataType))
                      Else
                        csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(.Value, .DataType))
                      End If
                    Else
                      csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(.Value, .DataType))
                    End If
                  Else
                    csSQL.Append(coConnection.FormatSQL(.Name, False) & About.StringTable.ReadPackedString(899) & coConnection.SqlValue(.Value, .DataType, .FullDateTime))
                  End If
                  lbData = True
                End If
              End If
            End If
          End With
        Next i

        If Not String.IsNullOrEmpty(csWhere) Then
          csSQL.Append(About.StringTable.ReadPackedString(83577))
          csSQL.Append(csWhere)
        End If

        If Not lbData Then
          csSQL.Length = 0
          Throw New Exception(About.StringTable.ReadPackedString(107635))
        End If

        lsSQL = csSQL.ToString
      End If
      Return lsSQL
    End Function

    ''' <summary>
    ''' Never returns False; every failure throws. Callers' If branches therefore either run or end
    ''' in an exception.
    ''' </summary>
    Private Function AssertSQLUpdate() As Boolean
      If coConnection Is Nothing Then Throw New Exception(About.StringTable.ReadPackedString(107730))
      If String.IsNullOrEmpty(csTableName) Then Throw New Exception(About.StringTable.ReadPackedString(107807))
      If coFields.Count = 0 Then Throw New Exception(About.StringTable.ReadPackedString(107884))

      Return True
    End Function

    ''' <summary>
    ''' Resets every field that is not ReadOnly, leaving read-only fields as they are. Table,
    ''' connection and Where stay the same.
    ''' </summary>
    Public Sub ClearValues()
      For i As Integer = 0 To coFields.Count - 1
        If Not coFields(i).ReadOnly Then coFields(i).ValueReset()
      Next i
    End Sub
    ''' <summary>
    ''' Replaces the field list with the connection's fields for TableName and clears Where. The
    ''' apostrophe-replacement flag is left unchanged.
    ''' </summary>
    Public Sub Init(ByVal oConnection As Connection, ByVal TableName As String)
      coConnection = oConnection
      csTableName = TableName
      coFields = coConnection.GetTableFields(TableName)
      csWhere = String.Empty
    End Sub

    Public ReadOnly Property Fields() As Fields
      Get
        Return coFields
      End Get
    End Property
    Public ReadOnly Property TableName() As String
      Get
        Return csTableName
      End Get
    End Property
    ''' <summary>
    ''' Raw condition text inserted into the statement as it stands. Init clears it.
    ''' </summary>
    Public Property Where() As String
      Get
        Return csWhere
      End Get
      Set
        csWhere = Value
      End Set
    End Property
    Public Property ReplaceSingleQuoteWithCompatibleChar() As Boolean
      Get
        Return cbReplaceSingleQuoteWithCompatibleChar
      End Get
      Set
        cbReplaceSingleQuoteWithCompatibleChar = Value
      End Set
    End Property
    Public ReadOnly Property Connection() As Connection
      Get
        Return coConnection
      End Get
    End Property
  End Class
End Namespace
