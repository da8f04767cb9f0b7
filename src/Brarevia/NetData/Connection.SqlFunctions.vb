' Builds database-specific SQL fragments for this connection. Most functions take a template from
' _driver and fill in its "$exp0", "$exp1" and "$exp2" placeholders in that order: expression
' arguments go through FormatSQL(…, True), and integer arguments go in as their ToString text.
' SQLParse upper- or lower-cases a whole statement while leaving quoted literals alone. SqlValue
' turns a value plus its DataTypeEnum into a literal quoted for the current ProviderType.
' FormatTableName checks _driver for Nothing, while most other members dereference it directly, so
' the driver must be set before they are called.
Option Explicit On

Namespace Brarevia.NetData
    Partial Public NotInheritable Class Connection
        Implements IDisposable

        Public Function SqlIif(ByVal sExpression As String, ByVal sExpressionTrue As String, ByVal sExpressionFalse As String) As String
            ' The three placeholders are filled in sequence, condition first, then the true
            ' branch, then the false branch, each formatted the same way.
            Return _driver.SqlIif.Replace("$exp0", FormatSQL(sExpression, True)).Replace("$exp1", FormatSQL(sExpressionTrue, True)).Replace("$exp2", FormatSQL(sExpressionFalse, True))
        End Function

        Public Function SqlInstr(ByVal sExpression As String, ByVal sFind As String) As String
            Return _driver.SqlInstr.Replace("$exp0", FormatSQL(sExpression, True)).Replace("$exp1", FormatSQL(sFind, True))
        End Function

        Public Function SqlLcase(ByVal sExpression As String) As String
            Return _driver.SqlLcase.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlLeft(ByVal sExpression As String, ByVal iLenght As Integer) As String
            ' The length goes in as plain integer text, so SqlLeft(x, 5) puts "5" where the
            ' template has "$exp1".
            Return _driver.SqlLeft.Replace("$exp0", FormatSQL(sExpression, True)).Replace("$exp1", iLenght.ToString)
        End Function

        Public Function SqlLen(ByVal sExpression As String) As String
            Return _driver.SqlLen.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlMid(ByVal sExpression As String, ByVal iStart As Integer, ByVal iLenght As Integer) As String
            ' iStart is passed through unchanged, with no shift between zero-based and one-based
            ' positions, so the caller must supply the start the target database expects.
            Return _driver.SqlMid.Replace("$exp0", FormatSQL(sExpression, True)).Replace("$exp1", iStart.ToString).Replace("$exp2", iLenght.ToString)
        End Function

        Public Function SqlMinute(ByVal sExpression As String) As String
            Return _driver.SqlMinute.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlMonth(ByVal sExpression As String) As String
            Return _driver.SqlMonth.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlTrim(ByVal sExpression As String) As String
            Return _driver.SqlTrim.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlTrimLeft(ByVal sExpression As String) As String
            Return _driver.SqlTrimLeft.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlTrimRight(ByVal sExpression As String) As String
            Return _driver.SqlTrimRight.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        ''' <summary>ritorna il nome della tabella che viene dichiarata come senza lock</summary>
        ''' <param name="sTableName">nome della tabella</param>
        Public Function SqlNoLock(ByVal sTableName As String) As String
            ' Unlike internal callers of FormatTableName, this public entry point always runs the
            ' name through FormatSQL before any suffix is added.
            Return FormatTableName(sTableName, True)
        End Function
        ''' <summary>ritorna il nome della tabella che viene dichiarata come senza lock</summary>
        ''' <param name="sTableName">nome della tabella</param>
        ''' <param name="bFormatSQL">indica se la funzione deve formattare la stringa sTableName</param>
        Friend Function FormatTableName(ByVal sTableName As String, ByVal bFormatSQL As Boolean) As String
            Dim sret As String
            ' With no driver, or an empty NoLockSuffix, the name comes back with no suffix.
            Dim sNoLock As String = If(_driver Is Nothing, String.Empty, _driver.NoLockSuffix)
            If Not String.IsNullOrEmpty(sNoLock) Then
                ' The suffix is joined with one space, so table T with suffix S yields "T S",
                ' where T is the formatted or raw name depending on bFormatSQL.
                sret = If(bFormatSQL, FormatSQL(sTableName), sTableName) & " " & sNoLock
            Else
                sret = If(bFormatSQL, FormatSQL(sTableName), sTableName)
            End If
            Return sret
        End Function

        ''' <summary>mette in forma una istruzione SQL per l'utilizzo in tutti i databases</summary>
        ''' <param name="SQL">istruzione SQL</param>
        Public Function SQLParse(ByVal SQL As String) As String
            Dim sret As String
            ' A leading "V" is a case-sensitive marker: it is stripped and the rest of the
            ' statement is returned with no case conversion at all, so "Vselect x" becomes "select
            ' x".
            If SQL.StartsWith("V") Then
                sret = SQL.Substring(1, SQL.Length - 1)
            Else
                ' Only Upper and Lower casing rewrite the text; any other NameCasing returns SQL
                ' exactly as given.
                Select Case _driver.NameCasing
                    Case ConvertCaseEnum.Upper, ConvertCaseEnum.Lower
                        Dim sResult As String = String.Empty
                        ' apice is True while outside a quoted literal, and each APEX toggles it.
                        ' Characters between a pair of APEX are therefore copied untouched, and a
                        ' doubled APEX toggles twice and stays inside the literal.
                        Dim apice As Boolean = True
                        Dim sChar As String = String.Empty
                        Dim iEnd As Integer = SQL.Length - 1
                        Dim sPrec As String = String.Empty
                        For i As Integer = 0 To iEnd
                            ' The statement is rebuilt one character at a time, so its length is
                            ' preserved: only letter case changes.
                            sChar = SQL.Substring(i, 1)
                            If sChar = APEX Then
                                apice = Not apice
                            Else
                                If apice Then
                                    Dim bConvertCase As Boolean = True
                                    ' The i < iEnd guard keeps the one-character lookahead
                                    ' SQL.Substring(i + 1, 1) inside the string, so a prefix
                                    ' character in the last position is always case-converted.
                                    If i < iEnd Then
                                        ' Each comparison is against a single character, so only a
                                        ' one-character UnicodeTextPrefix or EscapedTextPrefix can match
                                        ' here.
                                        If _driver.UseUnicode AndAlso (_driver.UnicodeTextPrefix.Length > 0 AndAlso _driver.UnicodeTextPrefix.Equals(sChar)) OrElse (_driver.EscapedTextPrefix.Length > 0 AndAlso _driver.EscapedTextPrefix.Equals(sChar)) Then
                                            ' AndAlso binds tighter than OrElse, so the test above
                                            ' is (UseUnicode and Unicode prefix match) or
                                            ' escaped-prefix match, and the escaped prefix is
                                            ' honoured even when UseUnicode is False. A prefix is
                                            ' kept as written only if it follows a space, comma,
                                            ' "(", "?", "=", "<" or ">" and an APEX comes next. At
                                            ' i = 0 sPrec is still empty, so a prefix there is
                                            ' converted.
                                            If (sPrec.Equals(" ") OrElse (sPrec.Equals(",") OrElse (sPrec.Equals("(") OrElse (sPrec.Equals("?") OrElse (sPrec.Equals("=") OrElse (sPrec.Equals("<") OrElse sPrec.Equals(">"))))))) Then
                                                If SQL.Substring(i + 1, 1) = APEX Then bConvertCase = False
                                            End If
                                        End If
                                    End If
                                    ' In this single-line If, the Else belongs to the NameCasing
                                    ' test, so nothing happens when bConvertCase is False.
                                    If bConvertCase Then If _driver.NameCasing = ConvertCaseEnum.Upper Then sChar = sChar.ToUpper Else sChar = sChar.ToLower
                                End If
                            End If
                            sResult = sResult & sChar
                            ' sPrec keeps the character as it was appended, after any conversion,
                            ' so the prefix check above looks at output text.
                            sPrec = sChar
                        Next
                        sret = sResult
                    Case Else
                        sret = SQL
                End Select
            End If
            Return sret
        End Function

        Public Function SqlReplace(ByVal sExpression As String, ByVal OldValue As String, ByVal NewValue As String) As String
            ' OldValue and NewValue are inserted raw, without FormatSQL or quoting, so they must
            ' already be valid SQL, for example literals built with SqlValue.
            Return _driver.SqlReplace.Replace("$exp0", FormatSQL(sExpression, True)).Replace("$exp1", OldValue).Replace("$exp2", NewValue)
        End Function

        Public Function SqlRight(ByVal sExpression As String, ByVal iLenght As Integer) As String
            Return _driver.SqlRight.Replace("$exp0", FormatSQL(sExpression, True)).Replace("$exp1", iLenght.ToString)
        End Function

        Public Function SqlSecond(ByVal sExpression As String) As String
            Return _driver.SqlSecond.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlUcase(ByVal sExpression As String) As String
            Return _driver.SqlUcase.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        Public Function SqlValue(ByVal FieldValue As Object, ByVal FieldType As DataTypeEnum) As String
            ' FullDateTime defaults to False, so date values get the date-only formats.
            Return SqlValue(FieldValue, FieldType, False)
        End Function
        ''' <summary>restituisce la value correttamente formattata ai fini di una query</summary>
        ''' <param name="FieldValue">value del field</param>
        ''' <param name="FieldType">tipo di dato del field</param>
        ''' <param name="FullDateTime">indica se deve fare ritornare anche l'orario</param>
        Public Function SqlValue(ByVal FieldValue As Object, ByVal FieldType As DataTypeEnum, ByVal FullDateTime As Boolean) As String
            ' Every branch starts from DataShared.FormatFieldValue's text. Empty text and NULLS,
            ' compared upper-cased, are then replaced with a type-specific default.
            Dim sret As String = DataShared.FormatFieldValue(FieldValue, FieldType, FullDateTime)
            Select Case FieldType
                ' For integer types a missing value becomes the literal 0 rather than NULL.
                Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtLong
                    If sret.Length = 0 OrElse sret.ToUpper = NULLS Then sret = "0"
                Case DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal
                    If sret.Length = 0 OrElse sret.ToUpper = NULLS Then sret = "0"
                    ' A number beginning with HASH gets a leading "0" in front of it.
                    If sret.StartsWith(HASH) Then sret = "0" & sret
                Case DataTypeEnum.dtBoolean
                    If sret.Length = 0 OrElse sret.ToUpper = NULLS Then
                        sret = "0"
                    Else
                        ' Non-empty booleans are rewritten by SqlCast, while empty or NULLS ones
                        ' become "0".
                        sret = SqlCast(sret, DataTypeEnum.dtBoolean)
                    End If
                Case DataTypeEnum.dtDate
                    If sret.Length = 0 OrElse sret.ToUpper = NULLS Then
                        ' Dates and times, unlike numbers, keep NULLS for a missing value.
                        sret = NULLS
                    Else
                        If FullDateTime Then
                            ' CDate parses sret using the current culture, but the result is
                            ' written with InvariantCulture using the driver's format for this
                            ' provider.
                            Select Case ProviderType
                                Case ProviderTypeEnum.Access
                                    sret = HASH & CDate(sret).ToString(_driver.format_date_sql, System.Globalization.CultureInfo.InvariantCulture) & HASH
                                Case ProviderTypeEnum.MSSQL
                                    sret = QUOTATION & CDate(sret).ToString(_driver.format_ts_sql, System.Globalization.CultureInfo.InvariantCulture) & QUOTATION
                                Case ProviderTypeEnum.PostgreSql
                                    ' PostgreSql closes with APEX_TYPE_DATE instead of APEX, and
                                    ' SQLite, which has no case of its own here, falls into Case
                                    ' Else with format_ts_sql.
                                    sret = APEX & CDate(sret).ToString(_driver.format_date_sql, System.Globalization.CultureInfo.InvariantCulture) & APEX_TYPE_DATE
                                Case Else 'oracle, db2, firebird, mysql, sqlite
                                    ' Only in this branch is NOW_QC wrapped in APEX as is.
                                    ' Assigning to SqlValue and exiting returns it without passing
                                    ' it through CDate.
                                    If sret = NOW_QC Then
                                        SqlValue = APEX & sret & APEX
                                        Exit Function
                                    End If
                                    sret = APEX & CDate(sret).ToString(_driver.format_ts_sql, System.Globalization.CultureInfo.InvariantCulture) & APEX
                            End Select

                        Else
                            Select Case ProviderType
                                Case ProviderTypeEnum.Access
                                    ' Without FullDateTime, Access uses format_dt rather than a
                                    ' *_sql format.
                                    sret = HASH & CDate(sret).ToString(_driver.format_dt, System.Globalization.CultureInfo.InvariantCulture) & HASH
                                Case ProviderTypeEnum.MSSQL
                                    sret = QUOTATION & CDate(sret).ToString(_driver.format_dt_sql, System.Globalization.CultureInfo.InvariantCulture) & QUOTATION
                                Case ProviderTypeEnum.SQLite
                                    ' SQLite gets its own date-only case, quoted with a literal
                                    ' "'" and format_date_sql.
                                    sret = "'" & CDate(sret).ToString(_driver.format_date_sql, System.Globalization.CultureInfo.InvariantCulture) & "'"
                                Case ProviderTypeEnum.PostgreSql
                                    ' The PostgreSql date-only literal is closed with "'::date".
                                    sret = APEX & CDate(sret).ToString(_driver.format_date_sql, System.Globalization.CultureInfo.InvariantCulture) & "'::date"
                                Case Else 'oracle, db2, firebird, mysql
                                    If sret = NOW_QC Then
                                        SqlValue = APEX & sret & APEX
                                        Exit Function
                                    End If
                                    sret = APEX & CDate(sret).ToString(_driver.format_dt_sql, System.Globalization.CultureInfo.InvariantCulture) & APEX
                            End Select
                        End If
                    End If
                Case DataTypeEnum.dtTime
                    If sret.Length = 0 OrElse sret.ToUpper = NULLS Then
                        sret = NULLS
                    Else
                        Select Case ProviderType
                            Case ProviderTypeEnum.Access
                                sret = HASH & DataShared.FormatTimeValue(sret) & HASH
                            Case ProviderTypeEnum.MSSQL
                                ' MSSQL times are not reformatted: ".000" is appended to
                                ' FormatFieldValue's text inside QUOTATION.
                                sret = QUOTATION & sret & ".000" & QUOTATION
                            Case Else 'oracle, db2, firebird, mysql, sqlite, postgresql
                                ' Every provider other than Access and MSSQL gets
                                ' FormatTimeValue's text wrapped in APEX.
                                sret = APEX & DataShared.FormatTimeValue(sret) & APEX
                        End Select
                    End If
                Case DataTypeEnum.dtText, DataTypeEnum.dtMemo, DataTypeEnum.dtGuid
                    ' For text, memo and guid types a NULLS value becomes an empty quoted literal,
                    ' not NULL, and empty text is not special-cased.
                    If sret.ToUpper = NULLS Then sret = String.Empty
                    Dim bDoubled As Boolean = False
                    ' Only complete CRLF pairs are removed, and lone CR or LF characters stay.
                    ' Each APEX becomes two Chr(39) characters.
                    sret = sret.Replace(vbCrLf, String.Empty).Replace(APEX, New String(Chr(39), 2))
                    If _driver.TextEscapeChars.Length > 0 Then
                        ' Every character listed in TextEscapeChars that occurs in the value is
                        ' doubled, and bDoubled records that at least one was.
                        For i As Integer = 0 To _driver.TextEscapeChars.Length - 1
                            ' The escape characters are checked one at a time, after APEX has been
                            ' doubled.
                            Dim value As String = _driver.TextEscapeChars.Substring(i, 1)
                            If sret.Contains(value) Then
                                bDoubled = True
                                ' For example, with TextEscapeChars "\" the value a\b becomes
                                ' a\\b.
                                sret = sret.Replace(value, New String(CChar(value), 2))
                            End If
                        Next
                    End If
                    ' A UnicodeTextPrefix prefix takes precedence, and Exit Select skips the plain
                    ' quoting at the end, so EscapedTextPrefix is never applied as well.
                    If _driver.UseUnicode Then
                        If _driver.UnicodeTextPrefix.Length > 0 Then
                            sret = _driver.UnicodeTextPrefix & APEX & sret & APEX
                            Exit Select
                        End If
                    End If
                    ' EscapedTextPrefix is prefixed only when a TextEscapeChars character was actually
                    ' doubled.
                    If bDoubled Then
                        If _driver.EscapedTextPrefix.Length > 0 Then
                            sret = _driver.EscapedTextPrefix & APEX & sret & APEX
                            Exit Select
                        End If
                    End If
                    ' Text reaches this plain APEX quoting when neither a Unicode prefix nor an
                    ' escaped prefix was applied.
                    sret = APEX & sret & APEX
            End Select
            ' Types not matched by any Case return FormatFieldValue's text unchanged.
            Return sret
        End Function

        Public Function SqlWeek(ByVal sExpression As String) As String
            ' Only "$exp0" is filled here, with the formatted expression.
            Return _driver.SqlWeek.Replace("$exp0", FormatSQL(sExpression, True))
        End Function

        ''' <summary>
        ''' Defaults to the "=" operator, CheckNull True and False for the final flag of the
        ''' six-argument overload.
        ''' </summary>
        Public Function SqlWhere(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object) As String
            'prepara la condizione where di una query
            Return SqlWhere(sExpression, FieldType, FieldValue, "=", True, False)
        End Function

        ''' <summary>
        ''' Keeps the caller's operator but still defaults CheckNull to True.
        ''' </summary>
        Public Function SqlWhere(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object, ByVal OperatorType As String) As String
            'prepara la condizione where di una query
            Return SqlWhere(sExpression, FieldType, FieldValue, OperatorType, True, False)
        End Function

        ''' <summary>
        ''' Only the last argument, False, is supplied here before delegating to the six-argument
        ''' overload.
        ''' </summary>
        Public Function SqlWhere(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object, ByVal OperatorType As String, ByVal CheckNull As Boolean) As String
            'prepara la condizione where di una query
            Return SqlWhere(sExpression, FieldType, FieldValue, OperatorType, CheckNull, False)
        End Function

    End Class
End Namespace
