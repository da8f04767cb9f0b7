' Adds and drops table columns by filling statement templates that the connection's driver
' supplies and running each result through ExecuteSqlCommand. TableFieldAdd2 picks the driver's
' column-type template for the requested DataTypeEnum and substitutes the column size. From
' markers in that template it can derive extra non-null, default and foreign key statements, which
' run around the driver's FieldAddQueries. TableFieldDelete fills each FieldDeleteQueries template
' with the unformatted names. Both methods can call ExecuteConditionalStatements before issuing
' column statements, and both return False at the first statement that fails.
Imports System.Text
Imports About

Namespace Brarevia.NetData

Partial Public NotInheritable Class Connection
    Implements IDisposable

    ''' <summary>
    ''' Builds one column clause from the driver template for ColumnType and then runs the resulting
    ''' statements. It returns True only after every statement it issued has succeeded. An
    ''' unsupported type throws before any statement has been run against the database.
    ''' </summary>
    Private Function TableFieldAdd2(ByVal TableName As String, ByVal FieldName As String, ByVal ColumnType As NetData.DataTypeEnum, ByVal ColumnSize As Integer, ByVal FieldAllowDBNull As Boolean, ByVal AutoNumerable As Boolean, ByVal DefaultValue As Object) As Boolean
        Dim bResult As Boolean
        ' Each of these three holds statement text that is later passed to ExecuteSqlCommand. An
        ' empty value means that statement is skipped.
        Dim sDefaultConstrainName As String = String.Empty
        Dim sNonnullConstrainName As String = String.Empty
        Dim sForeignKeyConstrainName As String = String.Empty
        Dim bIsForeignKey As Boolean = False
        bResult = False
        ' Only the names used in the templates go through FormatSQL. ExecuteConditionalStatements
        ' below still receives the unformatted TableName and FieldName.
        Dim sTableName As String = FormatSQL(TableName, False)
        Dim sFieldName As String = FormatSQL(FieldName, False)
        ' These two keyed entries, one for the table and one for the field, are what
        ' ApplyParameterValues uses to fill the non-null and foreign key templates. The dictionary
        ' is cleared and refilled after the Select.
        Dim ListDictionary As New System.Collections.Specialized.ListDictionary
        ListDictionary.Add(StringTable.ReadPackedString(84212), sTableName)
        ListDictionary.Add(StringTable.ReadPackedString(89075), sFieldName)
        Dim sTemp As String = String.Empty
        Dim sSQL As New StringBuilder
        Dim sTempSQL() As String
        Select Case ColumnType
            Case NetData.DataTypeEnum.dtShort
                ' The string-table token in the driver's type template is replaced by ColumnSize.
                ' A leading marker flags the type as carrying the extra non-null and foreign key
                ' statements, and only the first character is removed to strip it.
                sTemp = _driver.FieldAddShortType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                If sTemp.StartsWith(StringTable.ReadPackedString(83876)) Then
                    sTemp = sTemp.Substring(1)
                    bIsForeignKey = True
                Else
                    bIsForeignKey = False
                End If
                ' The dtInteger and dtLong cases repeat this auto-number logic with their own
                ' driver templates, so a change here must be made in all three cases.
                If AutoNumerable Then
                    If _driver.AutoIncrementExistQuery.Length > 0 Then
                        If _driver.AutoIncrementDropQuery.Length > 0 Then
                            ' ExecuteConditionalStatements is called only when the driver defines
                            ' both the exist and the drop auto-increment queries. If it fails, the
                            ' method returns False before any column statement is issued.
                            If Not ExecuteConditionalStatements(TableName, FieldName) Then
                                bResult = False
                                Return bResult
                            End If
                        End If
                    End If
                    ' The non-null and foreign key statements are built only when the type
                    ' template carried the marker and the column is auto-numbered. On the non-auto
                    ' path they stay empty and are never run.
                    If bIsForeignKey Then
                        sNonnullConstrainName = ApplyParameterValues(_driver.FieldAddBeforeQuery, ListDictionary)
                        sForeignKeyConstrainName = ApplyParameterValues(_driver.FieldAddAfterQuery, ListDictionary)
                    End If
                    Dim sShortAutoParts() As String
                    ' The template is split on a separator read from the string table. With
                    ' exactly two parts, the second part decides the clause: after one marker it
                    ' replaces the type entirely; after another it becomes the default statement
                    ' and the first part is the type; otherwise both parts are joined with fixed
                    ' text between them. Example: T, then the separator, then the first marker,
                    ' then U gives prefix + U + suffix, and T is discarded. Any other part count
                    ' uses the whole template.
                    sShortAutoParts = Split(sTemp, StringTable.ReadPackedString(79))
                    If sShortAutoParts.Length = 2 Then
                        If sShortAutoParts(1).StartsWith(StringTable.ReadPackedString(83855)) Then
                            sSQL.Append(StringTable.ReadPackedString(87661) & sShortAutoParts(1).Substring(1) & StringTable.ReadPackedString(88283))
                        ElseIf sShortAutoParts(1).StartsWith(StringTable.ReadPackedString(83494)) Then
                            sDefaultConstrainName = sShortAutoParts(1).Substring(1)
                            sSQL.Append(StringTable.ReadPackedString(87661) & sShortAutoParts(0) & StringTable.ReadPackedString(88283))
                        Else
                            sSQL.Append(StringTable.ReadPackedString(87661) & sShortAutoParts(0) & StringTable.ReadPackedString(95330) & sShortAutoParts(1))
                        End If
                    Else
                        sSQL.Append(StringTable.ReadPackedString(87661) & sTemp & StringTable.ReadPackedString(88283))
                    End If
                Else
                    ' Without auto-numbering, only the text before the first separator is used. If
                    ' there is no separator, Split returns the whole template as that part.
                    ' FormatSqlValue then appends text derived from ColumnType, FieldAllowDBNull
                    ' and DefaultValue.
                    Dim sShortParts() As String
                    sShortParts = Split(sTemp, StringTable.ReadPackedString(79))
                    sSQL.Append(StringTable.ReadPackedString(87661) & sShortParts(0))
                    sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
                End If
            ' Same steps as dtShort, using the driver's integer type template.
            Case NetData.DataTypeEnum.dtInteger
                sTemp = _driver.FieldAddIntegerType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                If sTemp.StartsWith(StringTable.ReadPackedString(83876)) Then
                    sTemp = sTemp.Substring(1)
                    bIsForeignKey = True
                Else
                    bIsForeignKey = False
                End If
                If AutoNumerable Then
                    If _driver.AutoIncrementExistQuery.Length > 0 Then
                        If _driver.AutoIncrementDropQuery.Length > 0 Then
                            If Not ExecuteConditionalStatements(TableName, FieldName) Then
                                bResult = False
                                Return bResult
                            End If
                        End If
                    End If
                    If bIsForeignKey Then
                        sNonnullConstrainName = ApplyParameterValues(_driver.FieldAddBeforeQuery, ListDictionary)
                        sForeignKeyConstrainName = ApplyParameterValues(_driver.FieldAddAfterQuery, ListDictionary)
                    End If
                    Dim sIntegerAutoParts() As String
                    sIntegerAutoParts = Split(sTemp, StringTable.ReadPackedString(79))
                    If sIntegerAutoParts.Length = 2 Then
                        If sIntegerAutoParts(1).StartsWith(StringTable.ReadPackedString(83855)) Then
                            sSQL.Append(StringTable.ReadPackedString(87661) & sIntegerAutoParts(1).Substring(1) & StringTable.ReadPackedString(88283))
                        ElseIf sIntegerAutoParts(1).StartsWith(StringTable.ReadPackedString(83494)) Then
                            sDefaultConstrainName = sIntegerAutoParts(1).Substring(1)
                            sSQL.Append(StringTable.ReadPackedString(87661) & sIntegerAutoParts(0) & StringTable.ReadPackedString(88283))
                        Else
                            sSQL.Append(StringTable.ReadPackedString(87661) & sIntegerAutoParts(0) & StringTable.ReadPackedString(95330) & sIntegerAutoParts(1))
                        End If
                    Else
                        sSQL.Append(StringTable.ReadPackedString(87661) & sTemp & StringTable.ReadPackedString(88283))
                    End If
                Else
                    Dim sIntegerParts() As String
                    sIntegerParts = Split(sTemp, StringTable.ReadPackedString(79))
                    sSQL.Append(StringTable.ReadPackedString(87661) & sIntegerParts(0))
                    sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
                End If
            ' Same steps as dtShort, using the driver's long type template.
            Case NetData.DataTypeEnum.dtLong
                sTemp = _driver.FieldAddLongType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                If sTemp.StartsWith(StringTable.ReadPackedString(83876)) Then
                    sTemp = sTemp.Substring(1)
                    bIsForeignKey = True
                Else
                    bIsForeignKey = False
                End If
                If AutoNumerable Then
                    If _driver.AutoIncrementExistQuery.Length > 0 Then
                        If _driver.AutoIncrementDropQuery.Length > 0 Then
                            If Not ExecuteConditionalStatements(TableName, FieldName) Then
                                bResult = False
                                Return bResult
                            End If
                        End If
                    End If
                    If bIsForeignKey Then
                        sNonnullConstrainName = ApplyParameterValues(_driver.FieldAddBeforeQuery, ListDictionary)
                        sForeignKeyConstrainName = ApplyParameterValues(_driver.FieldAddAfterQuery, ListDictionary)
                    End If
                    Dim sLongAutoParts() As String
                    sLongAutoParts = Split(sTemp, StringTable.ReadPackedString(79))
                    If sLongAutoParts.Length = 2 Then
                        If sLongAutoParts(1).StartsWith(StringTable.ReadPackedString(83855)) Then
                            sSQL.Append(StringTable.ReadPackedString(87661) & sLongAutoParts(1).Substring(1) & StringTable.ReadPackedString(88283))
                        ElseIf sLongAutoParts(1).StartsWith(StringTable.ReadPackedString(83494)) Then
                            sDefaultConstrainName = sLongAutoParts(1).Substring(1)
                            sSQL.Append(StringTable.ReadPackedString(87661) & sLongAutoParts(0) & StringTable.ReadPackedString(88283))
                        Else
                            sSQL.Append(StringTable.ReadPackedString(87661) & sLongAutoParts(0) & StringTable.ReadPackedString(95330) & sLongAutoParts(1))
                        End If
                    Else
                        sSQL.Append(StringTable.ReadPackedString(87661) & sTemp & StringTable.ReadPackedString(88283))
                    End If
                Else
                    Dim sLongParts() As String
                    sLongParts = Split(sTemp, StringTable.ReadPackedString(79))
                    sSQL.Append(StringTable.ReadPackedString(87661) & sLongParts(0))
                    sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
                End If
            ' For the single, decimal, double, date, time, boolean and binary types, the
            ' size-substituted template is used whole. There is no separator split or marker
            ' check, and AutoNumerable has no effect.
            Case NetData.DataTypeEnum.dtSingle
                sTemp = _driver.FieldAddSingleType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtDecimal
                sTemp = _driver.FieldAddDecimalType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtDouble
                sTemp = _driver.FieldAddDoubleType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtDate
                sTemp = _driver.FieldAddDateType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtTime
                sTemp = _driver.FieldAddTimeType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtBoolean
                sTemp = _driver.FieldAddBooleanType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtText
                ' A size from 1 to 255 uses the text template. Zero, negative or larger sizes use
                ' the memo template, so a ColumnSize of 300 is added through FieldAddMemoType.
                If ColumnSize >= 1 AndAlso ColumnSize <= 255 Then
                    sTemp = _driver.FieldAddTextType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                Else
                    sTemp = _driver.FieldAddMemoType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                End If
                Dim sOutSQL() As String
                sOutSQL = Split(sTemp, StringTable.ReadPackedString(79))
                ' With a two-part template, the driver's UseUnicode flag selects the part after
                ' the separator; otherwise the part before it is used. A template without the
                ' separator is used as is, whatever UseUnicode says.
                If sOutSQL.Length = 2 Then
                    If _driver.UseUnicode Then
                        sSQL.Append(StringTable.ReadPackedString(87661) & sOutSQL(1))
                    Else
                        sSQL.Append(StringTable.ReadPackedString(87661) & sOutSQL(0))
                    End If
                Else 'sOutSQL.Length <> 2
                    sSQL.Append(StringTable.ReadPackedString(87661) & sOutSQL(0))
                End If
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            ' dtMemo always takes the memo template and makes the same two-part UseUnicode choice
            ' as dtText.
            Case NetData.DataTypeEnum.dtMemo
                sTemp = _driver.FieldAddMemoType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                Dim sOutSQL1() As String
                sOutSQL1 = Split(sTemp, StringTable.ReadPackedString(79))
                If sOutSQL1.Length = 2 Then
                    If _driver.UseUnicode Then
                        sSQL.Append(StringTable.ReadPackedString(87661) & sOutSQL1(1))
                    Else
                        sSQL.Append(StringTable.ReadPackedString(87661) & sOutSQL1(0))
                    End If
                Else 'sOutSQL1.Length <> 2
                    sSQL.Append(StringTable.ReadPackedString(87661) & sOutSQL1(0))
                End If
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtGuid
                ' The Guid template gets no size substitution, so ColumnSize is ignored for this
                ' type.
                sTemp = _driver.FieldAddGuidType
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case NetData.DataTypeEnum.dtBinary
                sTemp = _driver.FieldAddBinaryType.Replace(StringTable.ReadPackedString(95317), ColumnSize.ToString)
                sSQL.Append(StringTable.ReadPackedString(87661) & sTemp)
                sSQL.Append(FormatSqlValue(ColumnType, FieldAllowDBNull, DefaultValue))
            Case Else
                ' Any other type raises an exception whose message includes FieldName. No
                ' statement has been executed at this point.
                Throw New Exception(StringTable.ReadPackedString(95451) & FieldName & StringTable.ReadPackedString(1562))
        End Select
        ' The field entry is replaced by the field name followed by the column definition, so the
        ' templates in FieldAddQueries receive the complete column clause.
        ListDictionary.Clear()
        ListDictionary.Add(StringTable.ReadPackedString(84212), sTableName)
        ListDictionary.Add(StringTable.ReadPackedString(89075), sFieldName & sSQL.ToString)

        ' Execution order: the non-null statement, then the default statement, then each
        ' FieldAddQueries template, then the foreign key statement. A failure at any step stops
        ' everything after it.
        If sNonnullConstrainName.Length > 0 Then
            If Not ExecuteSqlCommand(sNonnullConstrainName, True) Then
                bResult = False
                Return bResult
            End If
        End If
        ' The default statement runs only when one was derived. If it fails, this whole block is
        ' skipped and bResult stays False, so neither the FieldAddQueries templates nor the
        ' foreign key statement run.
        If sDefaultConstrainName.Length <= 0 OrElse ExecuteSqlCommand(sDefaultConstrainName, True) Then
            sSQL.Length = 0
            sTempSQL = _driver.FieldAddQueries
            ' Each template is filled with ApplyParameters against the refilled dictionary. An
            ' empty result ends the loop and counts as success, so templates after it are never
            ' reached.
            For i As Integer = 0 To sTempSQL.Length - 1
                sSQL.Length = 0
                sSQL.Append(ApplyParameters(sTempSQL(i), ListDictionary))
                If sSQL.Length <= 0 Then
                    Exit For
                End If
                If Not ExecuteSqlCommand(sSQL.ToString, True) Then
                    bResult = False
                    Return bResult
                End If
            Next
            ' True results when no foreign key statement was built or when it succeeded.
            ' Statements already run before a failure here have been executed.
            If sForeignKeyConstrainName.Length > 0 AndAlso Not ExecuteSqlCommand(sForeignKeyConstrainName, True) Then
                bResult = False
            Else
                bResult = True
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Drops FieldName from TableName by running each statement template in the driver's
    ''' FieldDeleteQueries in order. The names are put into the templates as passed, without FormatSQL.
    ''' </summary>
    Public Function TableFieldDelete(ByVal TableName As String, ByVal FieldName As String) As Boolean
        ' RemoveTableFromCache is called before any statement runs, so it happens even when a
        ' later statement fails.
        Dim bReturn As Boolean = False
        RemoveTableFromCache(TableName)
        Dim ListDictionary As New System.Collections.Specialized.ListDictionary
        ListDictionary.Add(StringTable.ReadPackedString(84212), TableName)
        ListDictionary.Add(StringTable.ReadPackedString(89075), FieldName)
        Dim sTempSQL() As String
        sTempSQL = _driver.FieldDeleteQueries
        ' Templates run in array order and are filled with ApplyParameterList. An empty filled
        ' template stops the loop, and the method still returns True.
        For i As Integer = 0 To sTempSQL.Length - 1
            Dim sResult As String
            sResult = ApplyParameterList(sTempSQL(i), ListDictionary)
            If sResult.Length <= 0 Then
                Exit For
            Else
                ' Only a statement whose upper-cased text begins with the string-table prefix
                ' triggers ExecuteConditionalStatements, and only when the driver defines both
                ' auto-increment queries. If that call fails, False is returned before this
                ' statement runs, though earlier statements in the list have already executed.
                If sResult.ToUpper.StartsWith(StringTable.ReadPackedString(95556)) Then
                    If _driver.AutoIncrementExistQuery.Length > 0 Then
                        If _driver.AutoIncrementDropQuery.Length > 0 Then
                            If Not ExecuteConditionalStatements(TableName, FieldName) Then
                                bReturn = False
                                Return bReturn
                            End If
                        End If
                    End If
                End If
                If Not ExecuteSqlCommand(sResult, True) Then
                    bReturn = False
                    Return bReturn
                End If
            End If
        Next
        ' Reached when every statement succeeded or the loop ended on an empty template. An empty
        ' FieldDeleteQueries array also yields True.
        bReturn = True
        Return bReturn
    End Function

End Class

End Namespace
