' Builds and runs provider-specific SQL for security groups and indexes, filling placeholders in
' query templates taken from the `_driver` object. It also caches table field lists by upper-cased
' table name. Group names come either from an ADOX catalog on Access or from a driver query
' elsewhere; existence checks and deletes build on that list. Index creation and deletion pick a
' primary, unique or plain template from the flags or the looked-up index info. Statements are run
' through `ExecuteSqlCommand`, and each public method returns its Boolean result.
Option Strict On
Option Explicit On

Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports ADODB
Imports ADOX
Imports About

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
  Implements IDisposable

  ''' <summary>
  ''' When True, `GetTableFields` serves and fills `_tableFieldsCache`; the dictionary must then be
  ''' non-Nothing.
  ''' </summary>
  Private _cacheEnabled As Boolean
  ''' <summary>
  ''' Keyed by upper-cased table name, so lookups ignore case; each entry holds cloned fields that
  ''' no caller receives directly.
  ''' </summary>
  Private _tableFieldsCache As Dictionary(Of String, Fields)

  ''' <summary>
  ''' Names in the first list are replaced verbatim with no formatting; any other name is looked up
  ''' once, and its neighbours decide the formatting for every occurrence.
  ''' </summary>
  Private Function ReplaceToken(sqlText As String, ParamName As String, ParamValue As String,
                                bIsExpression As Boolean) As String
    Select Case ParamName
      Case StringTable.ReadPackedString(84235), StringTable.ReadPackedString(84372),
           StringTable.ReadPackedString(88551), StringTable.ReadPackedString(88568),
           StringTable.ReadPackedString(88597), StringTable.ReadPackedString(87624),
           StringTable.ReadPackedString(88636), StringTable.ReadPackedString(88663),
           StringTable.ReadPackedString(85876), StringTable.ReadPackedString(87589),
           StringTable.ReadPackedString(84343)
        Return sqlText.Replace(ParamName, ParamValue)
    End Select

    Dim iPos As Integer = -1
    Dim iTerm As Integer = -1
    Dim iVal As Integer = -1


    ' Only the first occurrence is inspected, but `Replace` below rewrites all occurrences the
    ' same way.
    iPos = sqlText.IndexOf(ParamName)
    If iPos <> -1 Then
      ' Checks the character just before the name; a name at index 0 gives `iVal` of -1, which
      ' counts as no delimiter.
      iVal = iPos - 1

      If iVal > -1 Then
        If Not sqlText.Substring(iVal, 1) = StringTable.ReadPackedString(78539) Then
          iVal = -1
        End If
      Else
        iVal = -1
      End If

      ' Checks the character just after the name; if the name ends the text, `iTerm` equals
      ' `Length` and is set to -1.
      iTerm = iPos + ParamName.Length
      If iTerm < sqlText.Length Then
        If Not sqlText.Substring(iTerm, 1) = StringTable.ReadPackedString(78539) Then
          iTerm = -1
        End If
      Else
        iTerm = -1
      End If

      ' Example: with the name at position 0, `iVal` is -1, so the value goes through `FormatSQL`;
      ' only when both neighbours match the delimiter is `ApplyCase` used instead.
      If iVal = -1 OrElse iTerm = -1 Then
        'qua sembra non esista spazio prima e dopo del termine cercato 
        'non esiste spazio prima e dopo la ?.
        Return sqlText.Replace(ParamName, FormatSQL(ParamValue, bIsExpression))
      Else
        Return sqlText.Replace(ParamName, ApplyCase(ParamValue))
      End If
    Else
      'non ho trovato parametri
      Return sqlText
    End If
  End Function

  ''' <summary>
  ''' Empty SQL is an error here, unlike `ApplyOptionalParameters`, which returns it unchanged.
  ''' </summary>
  Private Function ApplyParameters(sqlText As String, Params As ListDictionary) As String
    Dim result As String = sqlText
    If result.Length = 0 Then Throw New Exception(StringTable.ReadPackedString(88690) & Me.DriverName & StringTable.ReadPackedString(1562))

    If Params IsNot Nothing Then
      Dim iEnumerator As IDictionaryEnumerator = Params.GetEnumerator

      Dim iEntry As DictionaryEntry
      ' Keys are replaced in dictionary insertion order, so a key that is a prefix of a later key
      ' would be replaced first and change what the later key matches.
      While iEnumerator.MoveNext
        iEntry = CType(iEnumerator.Current, DictionaryEntry)
        result = result.Replace(iEntry.Key.ToString, iEntry.Value.ToString)
      End While
    End If
    Return result
  End Function

  ''' <summary>
  ''' Same substitution as `ApplyParameters`, but an empty template is returned as is instead of
  ''' raising.
  ''' </summary>
  Private Function ApplyOptionalParameters(sqlText As String, Params As ListDictionary) As String
    Dim result As String = sqlText
    If result.Length > 0 Then

      If Params IsNot Nothing Then
        Dim iEnumerator As IDictionaryEnumerator = Params.GetEnumerator

        Dim iEntry As DictionaryEntry
        While iEnumerator.MoveNext
          iEntry = CType(iEnumerator.Current, DictionaryEntry)
          result = result.Replace(iEntry.Key.ToString, iEntry.Value.ToString)
        End While
      End If

    End If
    Return result
  End Function

  ''' <summary>
  ''' Returns a freshly built list from `TableFieldsList` on a miss, or a clone of the cached list
  ''' on a hit. Either way, the caller can modify what it gets without touching the cache.
  ''' </summary>
  Friend Function GetTableFields(TableName As String) As Fields
    Dim mTableKey As String = TableName.ToUpper

    If _cacheEnabled Then
      If _tableFieldsCache.ContainsKey(mTableKey) Then
        Dim source As Fields = _tableFieldsCache.Item(mTableKey)
        ' Each field is cloned, so a caller editing the returned list or its fields leaves the
        ' cached entry intact.
        Dim copy As New Fields()

        For I As Integer = 0 To source.Count - 1
          copy.Add(source(I).Clone())
        Next

        Return copy
      End If
    End If
    Dim result As Fields = TableFieldsList(TableName, False, False, True)
    ' Empty or Nothing results are not cached, so such tables are queried again on every call.
    If _cacheEnabled AndAlso result IsNot Nothing AndAlso result.Count > 0 Then

      Dim copy As New Fields()

      For I As Integer = 0 To result.Count - 1
        copy.Add(result(I).Clone())
      Next

      ' The key cannot already exist here, since a cached key would have returned above, so `Add`
      ' does not collide.
      _tableFieldsCache.Add(TableName.ToUpper, copy)
    End If

    Return result
  End Function

  ''' <summary>
  ''' Raises when the provider has no group support; otherwise the result is whatever
  ''' `ExecuteSqlCommand` reports.
  ''' </summary>
  Public Function GroupAdd(GName As String) As Boolean
    Dim iRit As Boolean = False
    If Not Supports(SupportsEnum.Groups) Then Throw New Exception(StringTable.ReadPackedString(88777))
    Dim sP As ListDictionary = New ListDictionary
    sP.Add(StringTable.ReadPackedString(88864), GName)
    Dim sSQL As String = ApplyParameterList(_driver.GroupAddQuery, sP)
    iRit = ExecuteSqlCommand(sSQL, True)
    Return iRit
  End Function

  Public Function GroupDelete(GName As String) As Boolean
    Dim iRit As Boolean = False
    If Not Supports(SupportsEnum.Groups) Then Throw New Exception(StringTable.ReadPackedString(88887))
    ' Deleting a missing group counts as success, so repeated calls return True.
    If Not GroupExist(GName) Then
      iRit = True 'se non esiste restituisco SUCCESS
    Else
      Dim sP As ListDictionary = New ListDictionary
      sP.Add(StringTable.ReadPackedString(88864), GName)
      Dim sSQL As String = ApplyParameterList(_driver.GroupDeleteQuery, sP)
      iRit = ExecuteSqlCommand(sSQL, True)
    End If
    Return iRit
  End Function

  Public Function GroupExist(GroupName As String) As Boolean
    ' The comparison ignores case, and groups hidden by the driver's exclude list are never found.
    Return (DataShared.IndexOfIgnoreCase(GroupsList(), GroupName) <> -1)
  End Function

  Public Function GroupsList() As String()
    Dim tb As System.Data.DataTable = Nothing
    Dim cmd As Command = Nothing
    Dim iCatalog As ADOX.Catalog = Nothing
    Dim cnn As ADODB.Connection = Nothing
    Dim iGroups As ADOX.Groups = Nothing
    Dim iGroup As ADOX.Group = Nothing
    Dim sSQL As String = String.Empty
    Dim NameCol As String = String.Empty
    Dim hiddenGroups As String() = New String() {}
    Dim UtilCount As Integer = -1
    Dim Rit() As String = New String() {}

    ' Without group support, an empty array is returned rather than an exception.
    If Not Supports(SupportsEnum.Groups) Then Return Rit

    Try
      ' Names in this exclude list are dropped from the result, compared without case.
      hiddenGroups = Split(_driver.GroupsListExcludes, StringTable.ReadPackedString(2381))

      If ProviderType = ProviderTypeEnum.Access Then
        iCatalog = New ADOX.Catalog

        If ProviderType = ProviderTypeEnum.Access Then
          iCatalog.ActiveConnection = GetAdodbConnection()
        Else
          cnn = New ADODB.Connection
          cnn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
          cnn.Open(BuildDriverConnectionString(_databaseName,
                                               _systemDatabaseName,
                                               _databasePassword, False))
          iCatalog.ActiveConnection = cnn
        End If

        iGroups = iCatalog.Groups
        ' Each kept name grows `Rit` by one. `UtilCount` starts at -1, so two kept names leave it
        ' at 1 and the array at length 2.
        For I As Integer = 0 To iGroups.Count - 1
          iGroup = iGroups.Item(I)
          Dim G As String = iGroup.Name
          If DataShared.IndexOfIgnoreCase(hiddenGroups, G) = -1 Then
            UtilCount += 1
            ReDim Preserve Rit(UtilCount)
            Rit(UtilCount) = G
          End If

          If iGroup IsNot Nothing Then
            ' Each group is released and cleared inside the loop, so the `Finally` block releases
            ' one only if an exception interrupts an iteration.
            Marshal.FinalReleaseComObject(iGroup)
            iGroup = Nothing
          End If
        Next

        ' Both branches sort the result with the default string comparer before returning.
        Array.Sort(Rit)
        Return Rit
      Else
        sSQL = _driver.GroupsListQuery
        If sSQL.Length > 0 Then
          NameCol = _driver.GroupsNameColumn
          cmd = CreateCommand(sSQL, True)
          tb = DataTable(cmd)


          For Each iRow As DataRow In tb.Rows
            Dim G As String = DataShared.ToStringOrEmpty(iRow.Item(NameCol))
            If DataShared.IndexOfIgnoreCase(hiddenGroups, G) = -1 Then
              UtilCount += 1
              ReDim Preserve Rit(UtilCount)
              Rit(UtilCount) = G
            End If
          Next

          Array.Sort(Rit)
          Return Rit
        Else
          ' A provider that supports groups but defines no list query is treated as an error.
          Throw New Exception(StringTable.ReadPackedString(88980))
        End If
      End If
    Finally
      ' Closes the connection before releasing its COM reference; the remaining objects are
      ' released or disposed whether or not the body threw.
      If cnn IsNot Nothing Then cnn.Close()

      If iGroup IsNot Nothing Then

        Marshal.FinalReleaseComObject(iGroup)
        iGroup = Nothing
      End If


      If iGroups IsNot Nothing Then

        Marshal.FinalReleaseComObject(iGroups)
        iGroups = Nothing
      End If


      If cnn IsNot Nothing Then

        Marshal.FinalReleaseComObject(cnn)
        cnn = Nothing
      End If


      If iCatalog IsNot Nothing Then

        Marshal.FinalReleaseComObject(iCatalog)
        iCatalog = Nothing
      End If


      If tb IsNot Nothing Then
        tb.Dispose()
        tb = Nothing
      End If


      If cmd IsNot Nothing Then
        cmd.Dispose()
        cmd = Nothing
      End If
    End Try
  End Function


  ''' <summary>
  ''' An empty name never needs quoting. The first character is tested against one set with a linear
  ''' search, and every character against a second set.
  ''' </summary>
  Private Function NeedsQuoting(FieldName As String) As Boolean
    'funzione che ricava se il Field ha Bad caractes
    'in alcuni provider Field e' parola chiave.
    Dim iArr As Char() = FieldName.ToCharArray

    If iArr.Length > 0 Then

      If Array.IndexOf(DataShared.QuoteFirstChars, iArr(0)) > -1 Then
        Return True
      End If

      For Each ch As Char In iArr
        ' BinarySearch is only correct while QuoteAnyChars stays sorted by char value.
        If Array.BinarySearch(DataShared.QuoteAnyChars, ch) > -1 Then
          Return True
        End If
      Next
    End If
    Return False
  End Function

  Private Function HasInvalidChars(FieldName As String) As Boolean
    ' True when any character of the name appears in `DataShared.InvalidNameChars`.
    Return (FieldName.IndexOfAny(DataShared.InvalidNameChars) > -1)
  End Function

  ''' <summary>
  ''' Substitutes the table and index names into the driver's existence query and returns True when
  ''' the scalar result is neither Nothing nor DBNull. An empty query template always yields False.
  ''' </summary>
  Private Function RecordExists(TableName As String, IndexName As String) As Boolean
    'funzione che verifica l'esistenza di un indice sulla propria tabella
    Dim iRit As Boolean = False

    Dim sSQL As String = _driver.AutoIncrementExistQuery

    If sSQL.Length > 0 Then

      Dim cmd As Command = Nothing

      Try
        sSQL = sSQL.Replace(StringTable.ReadPackedString(84212), FormatSQL(TableName, True))
        sSQL = sSQL.Replace(StringTable.ReadPackedString(89075), FormatSQL(IndexName, True))

        cmd = CreateCommand(sSQL, True)

        Dim oValue As Object = cmd.ExecuteScalar()

        If oValue IsNot Nothing AndAlso Not IsDBNull(oValue) Then iRit = True

      Finally
        If cmd IsNot Nothing Then

          cmd.Dispose()
          cmd = Nothing
        End If
      End Try
    End If

    Return iRit
  End Function

  ''' <summary>
  ''' Returns True when nothing exists to drop or when every required drop statement succeeds. It
  ''' returns False when the object exists but the driver has no drop query, or when a required
  ''' statement fails.
  ''' </summary>
  Private Function ExecuteConditionalStatements(TableName As String, IndexName As String) As Boolean
    If RecordExists(TableName, IndexName) Then
      If _driver.AutoIncrementDropQuery.Length > 0 Then
        ' The drop query may hold several statements joined by a separator; they run in order.
        Dim iFlds() As String = Split(_driver.AutoIncrementDropQuery, StringTable.ReadPackedString(79))
        For I As Integer = 0 To iFlds.Length - 1
          Dim FDDL As String = iFlds(I)
          FDDL = FDDL.Replace(StringTable.ReadPackedString(84212), FormatSQL(TableName, True))
          FDDL = FDDL.Replace(StringTable.ReadPackedString(89075), FormatSQL(IndexName, True))

          ' A statement with this leading marker runs without its first character, and its failure
          ' is ignored. Unmarked statements stop the sequence on failure.
          If FDDL.StartsWith(StringTable.ReadPackedString(83876)) Then
            ExecuteSqlCommand(FDDL.Substring(1), True)
          Else
            If Not ExecuteSqlCommand(FDDL, True) Then Return False
          End If
        Next
        Return True
      Else
        Return False
      End If
    Else
      Return True
    End If
  End Function


  Public Function IndexCreate(TableName As String, IndexName As String, IndexPrimary As Boolean, IndexUnique As Boolean,
                              IndexFields As String()) As Boolean
    Dim iRit As Boolean = False

    If ProviderType = ProviderTypeEnum.SQLite Then
      ' SQLite rejects primary-key creation and one reserved index name before any SQL is built.
      If IndexPrimary OrElse IndexName.ToUpper = StringTable.ReadPackedString(30956) Then Throw New Exception(StringTable.ReadPackedString(89098))
    End If

    Dim mIndexName As String = String.Empty
    ' This special name is swapped for a generated one: a prefix plus the table name with one
    ' character replaced, then formatted.
    If IndexName.ToUpper = StringTable.ReadPackedString(89320) Then
      mIndexName = FormatSQL(StringTable.ReadPackedString(89335) & TableName.Replace(StringTable.ReadPackedString(87661),
                                                                                     StringTable.ReadPackedString(81420)), False)
    Else
      mIndexName = FormatSQL(IndexName, False)
    End If
    Dim mFields As String = String.Empty
    For I As Integer = 0 To IndexFields.Length - 1
      mFields &= FormatSQL(IndexFields(I), False) & StringTable.ReadPackedString(89342)
    Next
    ' Cuts the last two characters after the separator was appended to each field. `IndexFields`
    ' must hold at least one name; with none, `Substring` gets a negative length and throws.
    mFields = mFields.Substring(0, mFields.Length - 2)

    Dim sP As ListDictionary = New ListDictionary
    sP.Add(StringTable.ReadPackedString(84212), TableName)
    sP.Add(StringTable.ReadPackedString(89347), mIndexName)
    sP.Add(StringTable.ReadPackedString(88551), mFields)

    Dim sSQL As String = String.Empty

    ' Primary takes precedence over unique, so passing both flags builds a primary-key statement.
    If (IndexPrimary) Then
      sSQL = ApplyParameterList(_driver.IndexCreatePrimaryQuery, sP)
    ElseIf IndexUnique Then
      sSQL = ApplyParameterList(_driver.IndexCreateUniqueQuery, sP)
    Else
      sSQL = ApplyParameterList(_driver.IndexCreateQuery, sP)
    End If

    iRit = ExecuteSqlCommand(sSQL, True)

    Return iRit
  End Function

  Public Function IndexDelete(TableName As String, IndexName As String) As Boolean
    Dim iRit As Boolean = False

    If ProviderType = ProviderTypeEnum.SQLite Then
      If IndexName.ToUpper = StringTable.ReadPackedString(30956) Then Throw New Exception(StringTable.ReadPackedString(89370))
    End If

    ' The existing index's flags, not the caller's, decide which delete template is used; a
    ' missing index raises an error naming both the index and the table.
    Dim iInfo As DataIndex = IndexInfo(TableName, IndexName)

    If iInfo IsNot Nothing Then
      Dim sSQL As String = String.Empty
      Dim sP As ListDictionary

      sP = New ListDictionary
      sP.Add(StringTable.ReadPackedString(84212), TableName)
      sP.Add(StringTable.ReadPackedString(89347), IndexName)

      If iInfo.Primaty = True Then
        sSQL = ApplyParameterList(_driver.IndexDeletePrimaryQuery, sP)
      ElseIf iInfo.Unique Then
        ' Uses `ApplyParameterValues` for the unique template and falls back to the plain delete
        ' query when that yields empty text.
        sSQL = ApplyParameterValues(_driver.IndexDeleteUniqueQuery, sP)
        If sSQL.Length = 0 Then
          sSQL = ApplyParameterList(_driver.IndexDeleteQuery, sP)
        End If
      Else
        sSQL = ApplyParameterList(_driver.IndexDeleteQuery, sP)
      End If
      iRit = ExecuteSqlCommand(sSQL, True)

    Else
      Throw New Exception(StringTable.ReadPackedString(89566) & IndexName & StringTable.ReadPackedString(82789) & TableName & StringTable.ReadPackedString(1562))
    End If
    Return iRit
  End Function

End Class
End Namespace
