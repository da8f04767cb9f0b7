' Builds and runs the statements that create a table from a Fields list, using SQL templates held
' by the connection's driver. Each column becomes its formatted name followed by a type clause
' taken from the driver template for its data type. The [Length], [Table] and [Column]
' placeholders are filled, and most types get a suffix from FormatSqlValue. Auto-increment integer
' columns can produce extra commands: a constraint-name command and a counter command run before
' the create script, and a constraint-column command runs after it. On SQLite, primary keys are
' written inline or as one table-level clause.
Imports System.Text

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable

    ''' <summary>
    ''' Throws for an empty column list or an unrecognised data type. Returns False as soon as a
    ''' conditional statement or SQL command reports failure, leaving commands already executed in
    ''' place, and returns True only after every step succeeded.
    ''' </summary>
    Private Function TryCreateTable(ByVal sTableName As String, ByVal oColumns As Fields) As Boolean
        Dim bRet As Boolean = False
        If oColumns.Count = 0 Then Throw New Exception("poveckazvate 0 koloni pri kreiranje na tabelata (" & sTableName & ")")

        ' Reused for each column and later for the table script. It is cleared before each refill
        ' because ListDictionary.Add throws on a key that is already present.
        Dim dicParams As New Specialized.ListDictionary
        Dim eProviderType As ProviderTypeEnum = Me.ProviderType
        ' These three strings outlive the loop and hold only the values from the last column that
        ' assigned them, since each assignment replaces the previous one.
        Dim sCounterCommand As String = String.Empty
        Dim sIndexName As String = String.Empty
        Dim sIndexColumns As String = String.Empty
        ' Comma-separated SQLite key columns that are not auto-increment, emitted after the loop
        ' as a single table-level clause.
        Dim sPrimaryKeyColumns As String = String.Empty
        ' Set per integer-type column, according to whether its driver template begins with '('.
        Dim bIsConstraint As Boolean = False
        Dim sFieldClause As String = String.Empty
        ' Accumulates the full column list, such as 'Id <type>, Name <type><suffix>', which
        ' becomes the [Columns] value of the create script.
        Dim sbFields As New StringBuilder
        Dim sTable As String = Me.FormatSQL(sTableName, False)
        For nIndex As Integer = 0 To oColumns.Count - 1
            Dim oColumn As Field = oColumns(nIndex)
            Dim sColumn As String = Me.FormatSQL(oColumn.Name, False)

            dicParams.Clear()
            dicParams.Add("[Table]", sTable)
            dicParams.Add("[Column]", sColumn)
            ' The formatted name goes in first, and each Case below appends its type clause after
            ' a space.
            sbFields.Append(sColumn)

            Select Case oColumn.DataType
                Case Brarevia.NetData.DataTypeEnum.dtBoolean
                    ' Every typed template gets the same three substitutions; [Length] takes
                    ' DefinedSize, so a size of 10 turns '[Length]' into '10'.
                    sFieldClause = _driver.DBH_CreateBooleanColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    ' FormatSqlValue builds the remainder of the definition from the column's
                    ' type, AllowDBNull and DefaultValue.
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtShort
                    sFieldClause = _driver.DBH_CreateShortColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    ' A leading '(' in the template marks a constraint-style definition. The
                    ' bracket is dropped, and the flag makes the auto-increment path below build
                    ' constraint-name and constraint-column commands.
                    If sFieldClause.StartsWith("(") Then
                        sFieldClause = sFieldClause.Substring(1)
                        bIsConstraint = True
                    Else
                        bIsConstraint = False
                    End If
                    ' Auto-increment is handled here only off SQLite; on SQLite a short
                    ' auto-increment column falls through to the plain branch below.
                    If oColumn.AutoIncrement AndAlso eProviderType <> Brarevia.NetData.ProviderTypeEnum.SQLite Then
                        ' The conditional statements run only when the driver defines both index
                        ' templates. Their failure aborts creation before the create script has
                        ' run.
                        If _driver.DBH_BeginCreateIndex.Length > 0 AndAlso _driver.DBH_EndCreateIndex.Length > 0 Then
                            If Not Me.ExecuteConditionalStatements(sTableName, oColumn.Name) Then
                                Return False
                            End If
                        End If
                        If bIsConstraint Then
                            ' Both commands are built from the driver templates and the current
                            ' [Table]/[Column] pair, then executed after the loop.
                            sIndexName = Me.ApplyParameterValues(_driver.DBH_ConstraintName, dicParams)
                            sIndexColumns = Me.ApplyParameterValues(_driver.DBH_ConstraintColumns, dicParams)
                        End If
                        ' The clause is split on spaces. With exactly two tokens, the second
                        ' decides the form: an IDENTITY token is written into the column, a
                        ' COUNTER token is held back as a separate command and only the first
                        ' token is kept, and any other pair, such as 'A B', is appended unchanged
                        ' as ' A B'.
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        If asColumn.Length = 2 Then
                            If asColumn(1).StartsWith("IDENTITY") Then
                                sbFields.Append(" " & asColumn(1).Substring(1) & ")")
                            ElseIf asColumn(1).StartsWith("COUNTER") Then
                                sCounterCommand = asColumn(1).Substring(1)
                                sbFields.Append(" " & asColumn(0) & ")")
                            Else
                                sbFields.Append(" " & asColumn(0) & " " & asColumn(1))
                            End If
                        Else
                            ' With any other token count, the whole clause is written and closed
                            ' with ')'.
                            sbFields.Append(" " & sFieldClause & ")")
                        End If

                    Else
                        ' Non-auto-increment columns keep only the first template token, so the
                        ' second token of a two-token template is dropped before the
                        ' FormatSqlValue suffix is added.
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        sbFields.Append(" " & asColumn(0))
                        sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                    End If

                ' Same handling as dtShort, using the integer template.
                Case Brarevia.NetData.DataTypeEnum.dtInteger
                    sFieldClause = _driver.DBH_CreateIntegerColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    If sFieldClause.StartsWith("(") Then
                        sFieldClause = sFieldClause.Substring(1)
                        bIsConstraint = True
                    Else
                        bIsConstraint = False
                    End If
                    If oColumn.AutoIncrement AndAlso eProviderType <> Brarevia.NetData.ProviderTypeEnum.SQLite Then
                        If _driver.DBH_BeginCreateIndex.Length > 0 AndAlso _driver.DBH_EndCreateIndex.Length > 0 Then
                            If Not Me.ExecuteConditionalStatements(sTableName, oColumn.Name) Then
                                Return False
                            End If
                        End If
                        If bIsConstraint Then
                            sIndexName = Me.ApplyParameterValues(_driver.DBH_ConstraintName, dicParams)
                            sIndexColumns = Me.ApplyParameterValues(_driver.DBH_ConstraintColumns, dicParams)
                        End If
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        If asColumn.Length = 2 Then
                            If asColumn(1).StartsWith("IDENTITY") Then
                                sbFields.Append(" " & asColumn(1).Substring(1) & ")")
                            ElseIf asColumn(1).StartsWith("COUNTER") Then
                                sCounterCommand = asColumn(1).Substring(1)
                                sbFields.Append(" " & asColumn(0) & ")")
                            Else
                                sbFields.Append(" " & asColumn(0) & " " & asColumn(1))
                            End If
                        Else
                            sbFields.Append(" " & sFieldClause & ")")
                        End If

                    Else
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        sbFields.Append(" " & asColumn(0))
                        sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                    End If

                ' Like dtShort, except that SQLite also has an auto-increment path when the column
                ' is a primary key.
                Case Brarevia.NetData.DataTypeEnum.dtLong
                    sFieldClause = _driver.DBH_CreateLongColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    If sFieldClause.StartsWith("(") Then
                        sFieldClause = sFieldClause.Substring(1)
                        bIsConstraint = True
                    Else
                        bIsConstraint = False
                    End If
                    ' True for any auto-increment column off SQLite, and on SQLite only for an
                    ' auto-increment primary key. An SQLite auto-increment column that is not a
                    ' key takes the plain branch.
                    If (eProviderType <> Brarevia.NetData.ProviderTypeEnum.SQLite AndAlso oColumn.AutoIncrement) OrElse (eProviderType = Brarevia.NetData.ProviderTypeEnum.SQLite AndAlso oColumn.AutoIncrement AndAlso oColumn.PrimaryKey) Then
                        If eProviderType = Brarevia.NetData.ProviderTypeEnum.SQLite AndAlso oColumn.AutoIncrement AndAlso oColumn.PrimaryKey Then
                            Dim asColumn() As String = Split(sFieldClause, " ")
                            ' SQLite gets the first template token followed by an inline key
                            ' clause, with no FormatSqlValue suffix. The check after the Select
                            ' also keeps this column out of sPrimaryKeyColumns.
                            sbFields.Append(" " & asColumn(0) & " PRIMARY KEY AUTOINCREMENT")

                        Else
                            If _driver.DBH_BeginCreateIndex.Length > 0 AndAlso _driver.DBH_EndCreateIndex.Length > 0 Then
                                If Not Me.ExecuteConditionalStatements(sTableName, oColumn.Name) Then
                                    Return False
                                End If
                            End If
                            If bIsConstraint Then
                                sIndexName = Me.ApplyParameterValues(_driver.DBH_ConstraintName, dicParams)
                                sIndexColumns = Me.ApplyParameterValues(_driver.DBH_ConstraintColumns, dicParams)
                            End If
                            Dim asColumn() As String = Split(sFieldClause, " ")
                            If asColumn.Length = 2 Then
                                If asColumn(1).StartsWith("IDENTITY") Then
                                    sbFields.Append(" " & asColumn(1).Substring(1) & ")")
                                ElseIf asColumn(1).StartsWith("COUNTER") Then
                                    sCounterCommand = asColumn(1).Substring(1)
                                    sbFields.Append(" " & asColumn(0) & ")")
                                Else
                                    sbFields.Append(" " & asColumn(0) & " " & asColumn(1))
                                End If
                            Else
                                sbFields.Append(" " & sFieldClause & ")")
                            End If
                        End If

                    Else
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        sbFields.Append(" " & asColumn(0))
                        sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                    End If

                ' Single, decimal, double, date, time and binary columns append the filled
                ' template whole, followed by the suffix.
                Case Brarevia.NetData.DataTypeEnum.dtSingle
                    sFieldClause = _driver.DBH_CreateSingleColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtDecimal
                    sFieldClause = _driver.DBH_CreateDecimalColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtDouble
                    sFieldClause = _driver.DBH_CreateDoubleColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtDate
                    sFieldClause = _driver.DBH_CreateDateColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtTime
                    sFieldClause = _driver.DBH_CreateTimeColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtText
                    ' Sizes 1 to 255 use the text template; anything else, including 0 or 300,
                    ' falls to the memo template.
                    If oColumn.DefinedSize >= 1 AndAlso oColumn.DefinedSize <= 255 Then
                        sFieldClause = _driver.DBH_CreateTextColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                        sFieldClause = sFieldClause.Replace("[Table]", sTable)
                        sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                        ' For a two-token template, MS Access takes the second token and other
                        ' drivers take the first; a one-token template always uses its single
                        ' token.
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        If asColumn.Length = 2 Then
                            If _driver.IsMsAccess = True Then
                                sbFields.Append(" " & asColumn(1))
                            Else
                                sbFields.Append(" " & asColumn(0))
                            End If
                        Else
                            sbFields.Append(" " & asColumn(0))
                        End If

                    Else
                        sFieldClause = _driver.DBH_CreateMemoColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                        sFieldClause = sFieldClause.Replace("[Table]", sTable)
                        sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                        Dim asColumn() As String = Split(sFieldClause, " ")
                        If asColumn.Length = 2 Then
                            If _driver.IsMsAccess = True Then
                                sbFields.Append(" " & asColumn(1))
                            Else
                                sbFields.Append(" " & asColumn(0))
                            End If
                        Else
                            sbFields.Append(" " & asColumn(0))
                        End If

                    End If
                    ' Both size branches share the one suffix appended here.
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                ' Same token choice as dtText, without the size test.
                Case Brarevia.NetData.DataTypeEnum.dtMemo
                    sFieldClause = _driver.DBH_CreateMemoColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    Dim asColumn() As String = Split(sFieldClause, " ")
                    If asColumn.Length = 2 Then
                        If _driver.IsMsAccess = True Then
                            sbFields.Append(" " & asColumn(1))
                        Else
                            sbFields.Append(" " & asColumn(0))
                        End If
                    Else
                        sbFields.Append(" " & asColumn(0))
                    End If

                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtGuid
                    ' The GUID template gets no [Length] substitution, so DefinedSize plays no
                    ' part here.
                    sFieldClause = _driver.DBH_CreateGuidColumn
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Brarevia.NetData.DataTypeEnum.dtBinary
                    sFieldClause = _driver.DBH_CreateBinaryColumn.Replace("[Length]", oColumn.DefinedSize.ToString)
                    sFieldClause = sFieldClause.Replace("[Table]", sTable)
                    sFieldClause = sFieldClause.Replace("[Column]", sColumn)
                    sbFields.Append(" " & sFieldClause)
                    sbFields.Append(Me.FormatSqlValue(oColumn.DataType, oColumn.AllowDBNull, oColumn.DefaultValue))

                Case Else
                    ' Any data type not listed above stops table creation with an exception that
                    ' names the column.
                    Throw New Exception("DataType - ot neprepoznavlivo isklucitelno za kolonata (" & oColumn.Name & ")")

            End Select
            ' Separators go between columns only, so the last column has no trailing comma.
            If nIndex < oColumns.Count - 1 Then
                sbFields.Append(", ")
            End If

            ' Checked after the separator is written, which is why the table-level key clause
            ' below starts with its own ', '.
            If Me.ProviderType = ProviderTypeEnum.SQLite AndAlso Not oColumn.AutoIncrement AndAlso oColumn.PrimaryKey Then
                If sPrimaryKeyColumns.Length > 0 Then
                    sPrimaryKeyColumns &= ", "
                End If
                sPrimaryKeyColumns &= sColumn

            End If

        Next
        ' For example, SQLite columns Code and Region, both keyed and not auto-increment, end the
        ' list with ', PRIMARY KEY (Code, Region)', using the names as formatted by FormatSQL.
        If Me.ProviderType = ProviderTypeEnum.SQLite AndAlso sPrimaryKeyColumns.Length > 0 Then
            sbFields.Append(", PRIMARY KEY (" & sPrimaryKeyColumns & ")")
        End If
        ' The constraint-name and counter commands run before the create script. A failure here
        ' returns False before the table is created.
        If sIndexName.Length > 0 Then
            If Not Me.ExecuteSqlCommand(sIndexName, True) Then
                Return False
            End If
        End If
        If sCounterCommand.Length > 0 Then
            If Not Me.ExecuteSqlCommand(sCounterCommand, True) Then
                Return False
            End If
        End If

        dicParams.Clear()
        dicParams.Add("[Table]", sTable)
        ' The create templates receive the finished column list, the driver index name, the user
        ' name, and the password under the [ExtraOptions] key.
        dicParams.Add("[Columns]", sbFields.ToString)
        dicParams.Add("[IndexName]", _driver.DBH_IndexName)
        dicParams.Add("[UserName]", _userName)
        dicParams.Add("[ExtraOptions]", _userPassword)
        ' DBH_CreateTable holds several scripts, which run in order. The first one that comes out
        ' empty after substitution ends the sequence, so any scripts after it are skipped.
        Dim asScripts() As String = _driver.DBH_CreateTable
        For n As Integer = 0 To asScripts.Length - 1
            Dim sScript As String = Me.ApplyParameterList(asScripts(n), dicParams)
            If sScript.Length > 0 Then
                If Not Me.ExecuteSqlCommand(sScript, True) Then
                    Return False
                End If
            Else
                Exit For
            End If
        Next

        ' The constraint-column command runs only after every create script has succeeded.
        If sIndexColumns.Length > 0 Then
            If Not Me.ExecuteSqlCommand(sIndexColumns, True) Then
                Return False
            End If
        End If
        Return True

    End Function

End Class
End Namespace
