' Reads a table's index metadata through queries supplied by the connection's driver, and appends
' diagnostic entries with a filtered stack trace to a log file. IndexesList and IndexFieldsList
' share one pattern. Each splits the table name into catalog, owner and short name and stores them
' in a named-value dictionary. Each then runs the driver's query either as a schema-table request
' or as a parameterized command, and keeps only rows that pass an owner check and name the table.
' IndexExist and IndexInfo are lookups over IndexesList, so every call re-runs the metadata query.
' WriteLog writes only when _loggingEnabled is set and uses FormatStackTrace to render the calling
' frames.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports About

Namespace Brarevia.NetData

Partial Public NotInheritable Class Connection
  Implements IDisposable

#Region "Fields"

  '
  ' trace flag
  '
  Private _loggingEnabled As Boolean
  '
  ' user name
  '
#End Region ' Fields

  ''' <summary>
  ''' Builds the table's distinct indexes with unique and primary-key flags, then sorts them.
  ''' Duplicate names, compared case-insensitively, are kept once, and the first row seen supplies
  ''' the flags. No exception is caught here, so any failure reaches the caller after the Finally
  ''' block disposes what was opened.
  ''' </summary>
  Public Function IndexesList(ByVal TableName As String) As DataIndex()
    Dim Tablecmd As Command = Nothing
    Dim TableData As System.Data.DataTable = Nothing
    ' Schema filtering applies only when the driver supports schemas; otherwise every row
    ' passes the owner check.
    Dim bUseTableSchema As Boolean = _driver.SupportsSchemas
    Dim sCatalog As String = String.Empty
    Dim sShortName As String = String.Empty
    Dim sOwner As String = String.Empty
    ' The array grows by one slot per new index. nIndex holds the last used slot and starts at -1,
    ' so the first index lands at slot 0.
    Dim oRetVal() As DataIndex = New DataIndex() {}
    Dim sTableName As String = String.Empty
    Dim sTableSchema As String = String.Empty
    Dim sIndexName As String = String.Empty
    Dim sIndexUnique As String = String.Empty
    Dim bUniqueNegate As Boolean = False
    Dim sPrimaryKey As String = String.Empty
    Dim bPrimaryKeyNegate As Boolean = False
    Dim sRowSchema As String = String.Empty
    Dim sIndex As String = String.Empty
    Dim bUnique As Boolean = False
    Dim bPrimaryKey As Boolean = False
    Dim bFound As Boolean = False
    Dim nIndex As Integer = -1
    Dim nI As Integer = 0
    Dim sTableIndexes As String = String.Empty
    Dim bLoadIndex As Boolean = False
    IndexesList = oRetVal
    Try
      ' The catalog, owner and short name go into dSchema under fixed keys, so the driver's query
      ' text can refer to them by name.
      Call ParseThreePartName(TableName, sCatalog, sOwner, sShortName)
      Dim dSchema As ListDictionary = New ListDictionary()
      dSchema.Add(StringTable.ReadPackedString(84272), sCatalog)
      dSchema.Add(StringTable.ReadPackedString(87820), sOwner)
      dSchema.Add(StringTable.ReadPackedString(84212), sShortName)
      sTableName = _driver.IndexesTableColumn
      sTableSchema = _driver.IndexesSchemaColumn
      sIndexName = _driver.IndexesNameColumn
      sIndexUnique = _driver.IndexesUniqueColumn
      ' The driver's unique-column setting may hold two parts split by a separator. The second
      ' part must equal a fixed keyword (compared upper-cased), or an exception is thrown. When it
      ' matches, the first part is the real column and its value is inverted later. Only an exact
      ' two-part split is handled this way.
      Dim aUnique() As String = Split(sIndexUnique, StringTable.ReadPackedString(2381))
      If (aUnique.Length = 2) Then
        If (aUnique(1).ToUpper() <> StringTable.ReadPackedString(89651)) Then
          Throw New Exception(StringTable.ReadPackedString(89658))
        End If
        bUniqueNegate = True
        sIndexUnique = aUnique(0)
      End If
      sPrimaryKey = _driver.IndexesPrimaryKeyColumn
      ' Same two-part rule as the unique column, applied to the primary-key column setting, with
      ' its own exception message.
      Dim aPrimaryKey() As String = Split(sPrimaryKey, StringTable.ReadPackedString(2381))
      If (aPrimaryKey.Length = 2) Then
        If (aPrimaryKey(1).ToUpper() <> StringTable.ReadPackedString(89651)) Then
          Throw New Exception(StringTable.ReadPackedString(89828))
        End If
        bPrimaryKeyNegate = True
        sPrimaryKey = aPrimaryKey(0)
      End If
      sTableIndexes = _driver.IndexesListQuery
      ' A query starting with the marker prefix loses its first character and is split into two
      ' parts. The first part names what OpenSchemaTable opens. The second part has its named
      ' values replaced and is parsed by ParseRecord into args. Without the second separator,
      ' Temp(1) does not exist and indexing it throws.
      If (sTableIndexes.StartsWith(StringTable.ReadPackedString(83876))) Then
        Dim Temp() As String = Split(sTableIndexes.Substring(1), StringTable.ReadPackedString(86124))
        Dim args() As Object = New Object() {}
        Dim sSql As String = ReplaceNamedValues(Temp(1), dSchema)
        ParseRecord(sSql, args)
        TableData = OpenSchemaTable(Temp(0), args)
      Else
        ' Otherwise the query is command text. ApplyParameterList substitutes the dSchema values
        ' before the command is created, and the Finally block disposes that command.
        sTableIndexes = ApplyParameterList(sTableIndexes, dSchema)
        Tablecmd = CreateCommand(sTableIndexes, True)
        TableData = Me.DataTable(Tablecmd)
      End If
      For Each oRow As DataRow In TableData.Rows
        sRowSchema = String.Empty
        '
        ' if schema informations are used, read the schema of the row
        '
        If bUseTableSchema Then
          ' An empty schema column name means the driver reports no schema, so the row is treated
          ' as having none.
          If (sTableSchema.Length > 0) Then
            sRowSchema = DataShared.ToStringOrEmpty(oRow(sTableSchema)).Trim()
          End If
        End If
        '
        ' row with a schema ?
        '
        If (sRowSchema.Length > 0) Then
          ' When an owner is given, a row loads only if its schema equals the owner or the current
          ' user name, ignoring case. For example, with owner "dbo", a row schema "DBO" loads, and
          ' "sales" loads only if the user is "sales". Without an owner, every schema passes.
          If (sOwner.Length > 0) Then
            '
            ' load it only if the schema is the owner or the current user
            '
            bLoadIndex = ((sOwner.ToUpper() = sRowSchema.ToUpper()) OrElse (_userName.ToUpper() = sRowSchema.ToUpper()))
          Else
            bLoadIndex = True
          End If
        Else
          bLoadIndex = True
        End If
        '
        ' add index ?
        '
        If (bLoadIndex) Then
          '
          ' this table name ?
          '
          If (DataShared.ToStringOrEmpty(oRow(sTableName)).ToUpper() = sShortName.ToUpper()) Then
            sIndex = DataShared.ToStringOrEmpty(oRow(sIndexName))
            If (sIndex.Length > 0) Then
              '
              ' index already in list ?
              '
              bFound = False
              ' Linear scan over the indexes collected so far. With nIndex at -1 the loop body
              ' never runs, so the first index is always added.
              For nI = 0 To nIndex
                bFound = False
                If (oRetVal(nI).Name.ToUpper() = sIndex.ToUpper()) Then
                  '
                  ' yes it is, so ignore
                  '
                  bFound = True
                  Exit For
                End If
              Next
              If (Not bFound) Then
                ' With no unique column configured, MySQL decides uniqueness by comparing the
                ' index name to a fixed name. Every other provider calls AreIndexFieldsUnique once
                ' per new index.
                If (sIndexUnique.Length = 0) Then
                  If (_driver.ProviderType = ProviderTypeEnum.MySQL) Then
                    bUnique = (sIndex.ToUpper() = StringTable.ReadPackedString(89320))
                  Else
                    bUnique = AreIndexFieldsUnique(sShortName, sIndex)
                  End If
                Else
                  ' The column value goes through DataShared.ToBooleanOrFalse. For a negated
                  ' column, a stored True becomes False.
                  bUnique = DataShared.ToBooleanOrFalse(oRow(sIndexUnique))
                  '
                  ' negated column, reverse value
                  '
                  If (bUniqueNegate) Then
                    bUnique = Not bUnique
                  End If
                End If
                '
                ' by default primary key false
                '
                If (sPrimaryKey.Length = 0) Then
                  ' With no primary-key column configured, every index is reported as not a
                  ' primary key.
                  bPrimaryKey = False
                Else
                  bPrimaryKey = DataShared.ToBooleanOrFalse(oRow(sPrimaryKey))
                  If (bPrimaryKeyNegate) Then
                    bPrimaryKey = Not bPrimaryKey
                  End If
                End If
                '
                ' add index
                '
                nIndex += 1
                ReDim Preserve oRetVal(nIndex)
                oRetVal(nIndex) = New DataIndex(sIndex, bUnique, bPrimaryKey)
              End If
            End If
          End If
        End If
      Next
      ' Sorting happens after collection, so the result order is set by SortIndexes rather than by
      ' the row order the driver returns.
      SortIndexes(oRetVal)
      IndexesList = oRetVal
    Finally
      ' This runs on success and on exception alike. Both objects are released and their variables
      ' cleared.
      If (TableData IsNot Nothing) Then
        TableData.Dispose()
        TableData = Nothing
      End If
      If (Tablecmd IsNot Nothing) Then
        Tablecmd.Dispose()
        Tablecmd = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Fetches the full index list and compares names case-insensitively. Any exception from
  ''' IndexesList propagates.
  ''' </summary>
  Public Function IndexExist(ByVal TableName As String, ByVal IndexName As String) As Boolean
    Dim oIndexList() As DataIndex = IndexesList(TableName)
    For nI As Integer = 0 To (oIndexList.Length - 1)
      If (oIndexList(nI).Name.ToUpper() = IndexName.ToUpper()) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Returns the column names of one index, ordered by the driver's order column. The index name is
  ''' added to dSchema as a fourth named value so the query can filter on it.
  ''' </summary>
  Public Function IndexFieldsList(ByVal TableName As String, ByVal IndexName As String) As String()
    Dim Tablecmd As Command = Nothing
    Dim TableData As System.Data.DataTable = Nothing
    Dim bUseTableSchema As Boolean = _driver.SupportsSchemas
    Dim sCatalog As String = String.Empty
    Dim sShortName As String = String.Empty
    Dim sOwner As String = String.Empty
    Dim oRetVal() As String = New String() {}
    Dim oOrderRetVal() As Integer = New Integer() {}
    Dim sTableName As String = String.Empty
    Dim sTableSchema As String = String.Empty
    Dim sIndexName As String = String.Empty
    Dim sFieldOrder As String = String.Empty
    Dim sFieldName As String = String.Empty
    Dim nIndex As Integer = -1
    Dim sRowSchema As String = String.Empty
    IndexFieldsList = oRetVal
    Try
      Call ParseThreePartName(TableName, sCatalog, sOwner, sShortName)
      Dim dSchema As ListDictionary = New ListDictionary()
      dSchema.Add(StringTable.ReadPackedString(84272), sCatalog)
      dSchema.Add(StringTable.ReadPackedString(87820), sOwner)
      dSchema.Add(StringTable.ReadPackedString(84212), sShortName)
      dSchema.Add(StringTable.ReadPackedString(89347), IndexName)
      sTableName = _driver.IndexFieldsTableColumn
      sTableSchema = _driver.IndexFieldsSchemaColumn
      sIndexName = _driver.IndexFieldsIndexColumn
      sFieldOrder = _driver.IndexFieldsOrderColumn
      sFieldName = _driver.IndexFieldsNameColumn
      '
      ' SQLite specific
      '
      If (_driver.ProviderType = ProviderTypeEnum.SQLite) Then
        ' For SQLite, one fixed index name is answered from TableFieldsList instead of the query.
        ' It returns the primary-key fields in field-list order, and each order key equals its
        ' position. The early exit still runs the Finally block, which has nothing to dispose
        ' here.
        If (IndexName.ToUpper() = StringTable.ReadPackedString(30956)) Then
          For Each oField As Field In TableFieldsList(TableName, True, True)
            If (oField.PrimaryKey) Then
              nIndex += 1
              ReDim Preserve oRetVal(nIndex)
              ReDim Preserve oOrderRetVal(nIndex)
              oRetVal(nIndex) = oField.Name
              oOrderRetVal(nIndex) = nIndex
            End If
          Next
          IndexFieldsList = oRetVal
          Exit Function
        End If
      End If
      Dim sTableIndexes As String = _driver.IndexFieldsListQuery
      If (sTableIndexes.StartsWith(StringTable.ReadPackedString(83876))) Then
        Dim Temp() As String = Split(sTableIndexes.Substring(1), StringTable.ReadPackedString(86124))
        Dim args() As Object = New Object() {}
        Dim sSql As String = ReplaceNamedValues(Temp(1), dSchema)
        ParseRecord(sSql, args)
        TableData = OpenSchemaTable(Temp(0), args)
      Else
        sTableIndexes = ApplyParameterList(sTableIndexes, dSchema)
        Tablecmd = CreateCommand(sTableIndexes, True)
        TableData = Me.DataTable(Tablecmd)
      End If
      ' bLoadIndex is assigned on every path below before it is read.
      For Each oRow As DataRow In TableData.Rows
        Dim bLoadIndex As Boolean
        sRowSchema = String.Empty
        '
        ' if schema informations are used, read the schema of the row
        '
        If bUseTableSchema Then
          If (sTableSchema.Length > 0) Then
            sRowSchema = DataShared.ToStringOrEmpty(oRow(sTableSchema)).Trim()
          End If
        End If
        '
        ' row with a schema ?
        '
        If (sRowSchema.Length > 0) Then
          If (sOwner.Length > 0) Then
            '
            ' load it only if the schema is the owner or the current user
            '
            bLoadIndex = ((sOwner.ToUpper() = sRowSchema.ToUpper()) OrElse (_userName.ToUpper() = sRowSchema.ToUpper()))
          Else
            bLoadIndex = True
          End If
        Else
          bLoadIndex = True
        End If
        '
        ' add index row ?
        '
        If (bLoadIndex) Then
          '
          ' this table name ?
          '
          If (DataShared.ToStringOrEmpty(oRow(sTableName)).ToUpper() = sShortName.ToUpper()) Then
            '
            ' this index name ?
            '
            If (DataShared.ToStringOrEmpty(oRow(sIndexName)).ToUpper() = IndexName.ToUpper()) Then
              ' Matching rows accumulate in two parallel arrays. oOrderRetVal holds the order
              ' column converted by ToIntegerOrZero.
              nIndex += 1
              ReDim Preserve oRetVal(nIndex)
              ReDim Preserve oOrderRetVal(nIndex)
              oRetVal(nIndex) = DataShared.ToStringOrEmpty(oRow(sFieldName))
              oOrderRetVal(nIndex) = DataShared.ToIntegerOrZero(oRow(sFieldOrder))
            End If
          End If
        End If
      Next
      ' Names and keys are passed together, so the order-column values decide the final sequence.
      ' For example, rows read as (B, 2) then (A, 1) are ordered by the keys 2 and 1, not by
      ' arrival.
      SortNamesByKey(oRetVal, oOrderRetVal)
      IndexFieldsList = oRetVal
    Finally
      If (TableData IsNot Nothing) Then
        TableData.Dispose()
        TableData = Nothing
      End If
      If (Tablecmd IsNot Nothing) Then
        Tablecmd.Dispose()
        Tablecmd = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Returns Nothing when no index of that name exists. Each call re-runs the full IndexesList
  ''' query.
  ''' </summary>
  Public Function IndexInfo(ByVal TableName As String, ByVal IndexName As String) As DataIndex
    Dim oIndexList() As DataIndex = IndexesList(TableName)
    For nI As Integer = 0 To (oIndexList.Length - 1)
      If (oIndexList(nI).Name.ToUpper() = IndexName.ToUpper()) Then
        Return oIndexList(nI)
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Applies only to MSSQL with an open connection object. The server version string is split, and
  ''' Val reads the leading number of the first piece. A first piece "08" gives 8 and returns True,
  ''' while "10" gives 10 and returns False.
  ''' </summary>
  Private Function IsLegacySqlServer() As Boolean
    If (ProviderType = ProviderTypeEnum.MSSQL) Then
      If (GetDbConnection() IsNot Nothing) Then
        Dim arr As String() = Split(GetDbConnection().ServerVersion, StringTable.ReadPackedString(87845))
        If (arr IsNot Nothing) Then
          If (arr.Length > 0) Then
            Return (CInt(Val(arr(0))) <= 8)
          End If
        End If
      End If
    End If
    Return False
  End Function

  Private Function IsReservedWord(ByVal sTableName As String) As Boolean
    ' BinarySearch only works if DataShared.ReservedWords is sorted by the same culture-sensitive
    ' comparison String.CompareTo uses and holds lower-case entries, since the name is lowered
    ' before the search.
    IsReservedWord = (Array.BinarySearch(DataShared.ReservedWords, sTableName.ToLower()) > -1)
  End Function

  ''' <summary>
  ''' write to log file
  ''' </summary>
  Private Sub WriteLog(ByVal sProcedure As String, ByVal sMessage As String)
    ' When logging is off, nothing is built or written. Any failure while building or appending
    ' the entry, such as no write access next to the executing assembly, is swallowed and never
    ' reaches the caller.
    If _loggingEnabled Then
      Try
        Dim sLogFile As String = Path.Combine(Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location), StringTable.ReadPackedString(89996))
        Dim sMsg As String = String.Empty
        ' Each entry is framed by 87-character "=" lines. It holds a header with the timestamp,
        ' procedure, message and DatabaseName, then a labelled 40-dash separator, then the stack
        ' trace.
        sMsg &= New String("="c, 87) & StringTable.ReadPackedString(87130)
        sMsg &= Now.ToString(StringTable.ReadPackedString(90029)) & StringTable.ReadPackedString(90068) & sProcedure & StringTable.ReadPackedString(83846) & sMessage & StringTable.ReadPackedString(90075) & DatabaseName & StringTable.ReadPackedString(87130)
        sMsg &= New String("-"c, 40) & StringTable.ReadPackedString(90082) & New String("-"c, 40) & StringTable.ReadPackedString(87130)
        ' The trace is built inside WriteLog with file information requested. Frame 0 is therefore
        ' WriteLog itself, which FormatStackTrace skips.
        sMsg &= FormatStackTrace(New StackTrace(True)) & StringTable.ReadPackedString(87130)
        sMsg &= New String("="c, 87) & StringTable.ReadPackedString(87130)
        File.AppendAllText(sLogFile, sMsg)
      Catch ex As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Renders each frame from index 1 onward. Frames whose declaring type name contains any of three
  ''' fixed substrings are left out. Each kept frame becomes one line with a formatted prefix, the
  ''' declaring type's full name with "+" turned into ".", the method name, any generic arguments,
  ''' the parameter types and names, and the source location when known.
  ''' </summary>
  Private Function FormatStackTrace(ByVal st As StackTrace) As String
    Dim sRetVal As String = String.Empty
    Dim bFirstFrame As Boolean = True
    Dim bFirstParameter As Boolean = True
    Dim i As Integer = 0

    For X As Integer = 1 To (st.FrameCount - 1)
      Dim sf As StackFrame = st.GetFrame(X)
      ' Get the method information using the method info
      ' class.
      Dim mi As MethodBase = sf.GetMethod
      If (mi IsNot Nothing) Then
        Dim ti As Type = mi.DeclaringType
        ' A method can lack a declaring type. The empty name then passes all three filters.
        Dim sName As String = If(ti IsNot Nothing, ti.Name, String.Empty)
        If (Not (sName.Contains(StringTable.ReadPackedString(90097)))) Then
          If (Not (sName.Contains(StringTable.ReadPackedString(90144)))) Then
            If (Not (sName.Contains(StringTable.ReadPackedString(90201)))) Then
              Dim sMethod As String = String.Empty
              ' A newline goes before every frame except the first one kept, so the result has no
              ' trailing newline.
              If bFirstFrame Then
                bFirstFrame = False
              Else
                sMethod &= Environment.NewLine
              End If

              sMethod &= String.Format(CultureInfo.InvariantCulture, StringTable.ReadPackedString(90252), StringTable.ReadPackedString(90267))
              If (ti IsNot Nothing) Then
                sMethod &= ti.FullName.Replace("+"c, "."c)
                sMethod &= StringTable.ReadPackedString(87845)
              End If
              sMethod &= mi.Name
              If (TypeOf mi Is MethodInfo) Then
                If DirectCast(mi, MethodInfo).IsGenericMethod Then
                  Dim Types As Type() = DirectCast(mi, MethodInfo).GetGenericArguments()
                  sMethod &= StringTable.ReadPackedString(32722)
                  ' The same flag controls separators for generic arguments and is reset again
                  ' before the parameter list.
                  bFirstParameter = True
                  For i = 0 To (Types.Length - 1)
                    If (Not bFirstParameter) Then
                      sMethod &= StringTable.ReadPackedString(2381)
                    Else
                      bFirstParameter = False
                    End If
                    sMethod &= Types(i).Name
                  Next
                  sMethod &= StringTable.ReadPackedString(32725)
                End If
              End If
              sMethod &= StringTable.ReadPackedString(83846)

              ' Get the parameters for the method.
              Dim pi As ParameterInfo() = mi.GetParameters()
              bFirstParameter = True
              For i = 0 To (pi.Length - 1)
                If (Not bFirstParameter) Then
                  sMethod &= StringTable.ReadPackedString(89342)
                Else
                  bFirstParameter = False
                End If

                ' Fallback text is used when a parameter reports no type.
                Dim sParamType As String = StringTable.ReadPackedString(90272)
                If (pi(i).ParameterType IsNot Nothing) Then
                  sParamType = pi(i).ParameterType.Name
                End If

                sMethod &= sParamType &
                    StringTable.ReadPackedString(87661) &
                    pi(i).Name

              Next
              sMethod &= StringTable.ReadPackedString(1562)

              ' Source information is more information about where
              ' the method is defined.
              If (sf.GetILOffset <> StackFrame.OFFSET_UNKNOWN) Then
                Dim sFile As String = Nothing
                Try
                  sFile = sf.GetFileName()
                Catch ex As System.Security.SecurityException
                  ' If we are not allowed to get the filename then we
                  ' still have other information we can log.
                End Try

                If (Not String.IsNullOrEmpty(sFile)) Then
                  sMethod &= StringTable.ReadPackedString(87661)
                  ' The file, line and column are formatted with the invariant culture, so numbers
                  ' look the same on every machine.
                  sMethod &= String.Format(CultureInfo.InvariantCulture, StringTable.ReadPackedString(90299), sFile, sf.GetFileLineNumber(), sf.GetFileColumnNumber())
                End If
              End If

              sRetVal &= sMethod
            End If
          End If
        End If
      End If
    Next

    Return sRetVal
  End Function

End Class
End Namespace
