' Builds the text of one SQL WHERE predicate for a column. It works from a typed value and an
' operator, and shapes the text for the connection's ProviderType: PostgreSQL, SQLite, MySQL, SQL
' Server or Access. SqlWhere first turns the value into a string, treating Nothing, DBNull and the
' text NULL alike. It then branches by provider and by field type, choosing null defaults, casts,
' rounding or IS NULL tests. Value literals come from SqlValue, except range comparisons on date
' fields and on non-Access time fields, which go through a DataShared formatter and then
' QuoteDateLiteral. The result is a fragment without the WHERE keyword.
Imports System.Data.OleDb
Imports ADODB
Imports ADOX

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable

#Region "Public Methods"
    ''' <summary>Generate SQL - Where Expression.</summary>
    ''' <param name="sExpression">Name of the field in the table or view (Expression).</param>
    ''' <param name="FieldType">Type of the field used to correct formatting</param>
    ''' <param name="FieldValue">Value used in the condition</param>
    ''' <param name="OperatorType">Type of operator used</param>
    ''' <param name="CheckNull">Check for Null values</param>
    ''' <param name="FullDateTime">Use the full date/time value to search in the Database.</param>
    ''' <returns>Clause for the SQL - Where statement.</returns>
    Public Function SqlWhere(ByVal sExpression As String, ByVal FieldType As DataTypeEnum, ByVal FieldValue As Object, _
                ByVal OperatorType As String, ByVal CheckNull As Boolean, ByVal FullDateTime As Boolean) As String
        ' sSql starts empty and stays empty when ProviderType matches none of the five cases,
        ' because the outer Select has no Case Else; callers then receive an empty string.
        Dim sSql As String = String.Empty
        ' sValue holds either the word NULL or the formatted value. Many branches below test it
        ' against "NULL" and against zero length to choose an IS NULL form, so an empty formatted
        ' value is handled like a null one.
        Dim sValue As String

        ' Evaluates if is a Null value.
        If FieldValue Is Nothing OrElse FieldValue Is DBNull.Value OrElse FieldValue.ToString.ToUpper = "NULL" Then
            ' Nothing, DBNull.Value and any value whose text is "null" in any letter case all
            ' become the uppercase word NULL, so later checks compare against "NULL" only. OrElse
            ' stops before ToString is called on Nothing.
            sValue = "NULL"
        Else
            ' Only non-null values reach the formatter; FullDateTime is passed to it as well as to
            ' the later SqlValue calls on date fields.
            sValue = DataShared.FormatFieldValue(FieldValue, FieldType, FullDateTime)
        End If

        ' FDS is the column expression returned by FormatSQL with its flag set to True. It is
        ' built once and inserted unchanged into every predicate form below, twice in the Access
        ' IS NULL guards.
        Dim FDS As String = FormatSQL(sExpression, True)

        ' The operator text is concatenated verbatim in every branch. Only =, <>, !=, >, >=, <,
        ' <=, !< and !> get special null and cast handling on date and time fields; any other
        ' operator, such as LIKE, falls to the plain form.
        Select Case ProviderType

#Region "PostgreSql"
            ' PostgreSQL: integers can default null to zero with COALESCE, floating and decimal
            ' values are rounded, text is trimmed, and date and time ranges use CAST.
            Case ProviderTypeEnum.PostgreSql

                Select Case FieldType
                    Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtLong
                        ' With CheckNull a null column counts as 0. For example, OperatorType "<"
                        ' with value 10 also selects rows whose column is null, since COALESCE
                        ' yields 0 and 0 < 10. No space is placed between the closing parenthesis
                        ' and the operator.
                        If CheckNull Then
                            sSql = "COALESCE(" & FDS & ",0)" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If
                    Case DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal

                        ' CheckNull is not consulted for these types. The column is cast to
                        ' NUMERIC and rounded to two places first, so a stored 3.14159 is compared
                        ' as 3.14 and an "=" test against 3.14 matches it.
                        sSql = "ROUND(CAST(" & FDS & " AS NUMERIC),2)" & OperatorType & " " & SqlValue(sValue, FieldType)

                    Case DataTypeEnum.dtGuid, DataTypeEnum.dtText, DataTypeEnum.dtMemo
                        If CheckNull Then
                            ' COALESCE turns a null column into an empty string after trimming.
                            ' The value side is upper-cased in .NET before SqlValue, while the
                            ' column side is only trimmed. "NULL".ToUpper is still "NULL", so the
                            ' null marker passes through unchanged.
                            sSql = "COALESCE(TRIM(" & FDS & "),'')" & OperatorType & " " & SqlValue(sValue.ToUpper, FieldType)
                        Else
                            ' Without CheckNull the trim still applies, so leading and trailing
                            ' blanks in the column do not take part in the comparison.
                            sSql = "TRIM(" & FDS & ")" & OperatorType & " " & SqlValue(sValue.ToUpper, FieldType)
                        End If

                    ' Date fields split first on FullDateTime, then on the operator. The two
                    ' halves differ in the cast target (TIMESTAMP or DATE), in the DataShared
                    ' formatter used for range literals, and in the flag handed to SqlValue.
                    Case DataTypeEnum.dtDate

                        If FullDateTime Then

                            If OperatorType = "=" Then
                                ' Equality with a null or empty value becomes FDS IS NULL rather
                                ' than "= NULL", so missing dates can be searched for with the
                                ' ordinary "=" operator.
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                ' Both spellings of not-equal with no value turn into IS NOT NULL.
                                ' With a real value, the spelling the caller chose is emitted as
                                ' given.
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                        OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                        OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                ' For range operators a null value is not turned into an IS test;
                                ' the text ends in the bare NULL keyword after the operator.
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "CAST(" & FDS & " AS TIMESTAMP) " & OperatorType & " NULL"
                                Else
                                    ' Range literals skip SqlValue. sValue is formatted again by
                                    ' FormatDateTimeValue and quoted by QuoteDateLiteral, and the
                                    ' column is cast to TIMESTAMP, so ">=" reads CAST(column AS
                                    ' TIMESTAMP) >= followed by the quoted text.
                                    sSql = "CAST(" & FDS & " AS TIMESTAMP) " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateTimeValue(sValue))
                                End If
                            Else
                                ' Operators outside the recognised set bypass null handling and
                                ' casting and use SqlValue with the FullDateTime flag.
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                            End If
                        Else
                            ' The date-only path mirrors the full branch above. It differs in its
                            ' DATE casts, its FormatDateValue range literals and the False flag
                            ' passed to SqlValue.
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "CAST(" & FDS & " AS DATE) " & OperatorType & " NULL"
                                Else
                                    ' Casting the column to DATE leaves its time of day out of the
                                    ' range comparison.
                                    sSql = "CAST(" & FDS & " AS DATE) " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                            End If
                        End If

                    ' Time fields ignore FullDateTime and CheckNull. They follow the same operator
                    ' split as dates, with TIME casts and FormatTimeValue literals for ranges.
                    Case DataTypeEnum.dtTime

                        If OperatorType = "=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NOT NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                    OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                    OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then

                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = "CAST(" & FDS & " AS TIME) " & OperatorType & " NULL"
                            Else
                                ' The literal is built as for dates, but with FormatTimeValue, so
                                ' only the time text is compared with the column cast to TIME.
                                sSql = "CAST(" & FDS & " AS TIME) " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatTimeValue(sValue))
                            End If
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If
                    Case Else
                        ' Any field type not listed above gets the plain column, operator, value
                        ' form, with no null default or cast.
                        sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                End Select

#End Region

#Region "SQLite"
            ' SQLite: all numeric types, floating and decimal included, share one IFNULL form
            ' without rounding; date and time ranges use the DATETIME, DATE and TIME functions.
            Case ProviderTypeEnum.SQLite
                Select Case FieldType
                    Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, _
                            DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, _
                            DataTypeEnum.dtDecimal, DataTypeEnum.dtLong

                        If CheckNull Then
                            ' IFNULL(column,0) makes a null column count as zero, the same effect
                            ' COALESCE has in the PostgreSQL branch; again no space precedes the
                            ' operator.
                            sSql = "IFNULL(" & FDS & ",0)" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case DataTypeEnum.dtGuid, DataTypeEnum.dtText, DataTypeEnum.dtMemo
                        If CheckNull Then
                            ' With CheckNull this branch wraps the column in Upper rather than
                            ' substituting a default, so both sides are upper-cased and a null
                            ' column stays null.
                            sSql = "Upper(" & FDS & ")" & OperatorType & " " & SqlValue(sValue.ToUpper, FieldType)
                        Else
                            ' Without CheckNull only the value is upper-cased; the column is
                            ' compared as stored.
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue.ToUpper, FieldType)
                        End If

                    ' Same FullDateTime and operator split as the other providers, with SQLite's
                    ' date functions in place of casts.
                    Case DataTypeEnum.dtDate

                        If FullDateTime Then
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                        OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                        OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then

                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "DATETIME(" & FDS & ") " & OperatorType & " NULL"
                                Else
                                    ' SQLite's DATETIME() turns the column into its 'YYYY-MM-DD
                                    ' HH:MM:SS' text, so the range test is a text comparison
                                    ' against the quoted literal.
                                    sSql = "DATETIME(" & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateTimeValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                            End If
                        Else
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "DATE(" & FDS & ") " & OperatorType & " NULL"
                                Else
                                    ' SQLite's DATE() reduces the column to its 'YYYY-MM-DD' text
                                    ' before comparing it with the FormatDateValue literal.
                                    sSql = "DATE(" & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                            End If
                        End If

                    Case DataTypeEnum.dtTime
                        If OperatorType = "=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NOT NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                    OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                    OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = "TIME(" & FDS & ") " & OperatorType & " NULL"
                            Else
                                ' SQLite's TIME() reduces the column to its 'HH:MM:SS' text before
                                ' comparing it with the FormatTimeValue literal.
                                sSql = "TIME(" & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatTimeValue(sValue))
                            End If
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If
                    Case Else
                        sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                End Select
#End Region

#Region "MySQL"
            ' MySQL: integers use IFNULL, floating and decimal values are rounded with no null
            ' handling, and text gets an empty-string default without case conversion.
            Case ProviderTypeEnum.MySQL
                Select Case FieldType
                    Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtLong
                        If CheckNull Then
                            sSql = "IFNULL(" & FDS & ",0)" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal
                        ' ROUND(column,2) gives the same two-place rounding as the PostgreSQL
                        ' branch, without a NUMERIC cast; CheckNull is not used.
                        sSql = "ROUND(" & FDS & ",2)" & OperatorType & " " & SqlValue(sValue, FieldType)

                    Case DataTypeEnum.dtGuid, DataTypeEnum.dtText, DataTypeEnum.dtMemo
                        If CheckNull Then
                            ' With CheckNull a null text column becomes '', so a comparison
                            ' against an empty string also matches null rows. sValue is not
                            ' upper-cased for MySQL.
                            sSql = "IFNULL(" & FDS & ",'')" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If
                    Case DataTypeEnum.dtDate

                        If FullDateTime Then
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                        OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                        OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "CAST(" & FDS & " AS DATETIME) " & OperatorType & " NULL"
                                Else
                                    ' The column is cast to DATETIME. The literal goes through
                                    ' QuoteDateLiteral, which for this provider also doubles
                                    ' backslashes.
                                    sSql = "CAST(" & FDS & " AS DATETIME) " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateTimeValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                            End If
                        Else
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "CAST(" & FDS & " AS DATE) " & OperatorType & " NULL"
                                Else
                                    ' CAST to DATE leaves the column's time part out of the range
                                    ' comparison.
                                    sSql = "CAST(" & FDS & " AS DATE) " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                            End If
                        End If

                    Case DataTypeEnum.dtTime
                        If OperatorType = "=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NOT NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                    OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                    OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = "CAST(" & FDS & " AS TIME) " & OperatorType & " NULL"
                            Else
                                ' CAST to TIME, with the FormatTimeValue literal quoted the MySQL
                                ' way.
                                sSql = "CAST(" & FDS & " AS TIME) " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatTimeValue(sValue))
                            End If
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case Else
                        sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                End Select
#End Region

#Region "SqlServer"
            ' SQL Server: ISNULL covers all numeric types and text, and CONVERT drives date and
            ' time ranges; no rounding or upper-casing is applied.
            Case ProviderTypeEnum.MSSQL
                Select Case FieldType
                    Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, _
                            DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, _
                            DataTypeEnum.dtDecimal, DataTypeEnum.dtLong
                        If CheckNull Then
                            ' ISNULL(column,0) replaces a null column with zero before the
                            ' comparison, so a null row behaves like a stored 0.
                            sSql = "ISNULL(" & FDS & ",0)" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case DataTypeEnum.dtGuid, DataTypeEnum.dtText, DataTypeEnum.dtMemo
                        If CheckNull Then
                            ' A null text column compares as an empty string; the value is passed
                            ' to SqlValue as formatted, with no upper-casing.
                            sSql = "ISNULL(" & FDS & ",'')" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If
                    Case DataTypeEnum.dtDate

                        If FullDateTime Then
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                        OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                        OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "CONVERT(DATETIME," & FDS & ") " & OperatorType & " NULL"
                                Else
                                    ' CONVERT(DATETIME, column) sets the column's type for the
                                    ' range test against the FormatDateTimeValue literal.
                                    sSql = "CONVERT(DATETIME," & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateTimeValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                            End If
                        Else
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = "CONVERT(DATE," & FDS & ") " & OperatorType & " NULL"
                                Else
                                    ' CONVERT(DATE, column) leaves the column's time of day out
                                    ' before it is compared with the FormatDateValue literal.
                                    sSql = "CONVERT(DATE," & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                            End If
                        End If

                    Case DataTypeEnum.dtTime
                        If OperatorType = "=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NOT NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                    OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                    OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = "CONVERT(TIME," & FDS & ") " & OperatorType & " NULL"
                            Else
                                ' CONVERT(TIME, column) compares only the time portion with the
                                ' FormatTimeValue literal.
                                sSql = "CONVERT(TIME," & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatTimeValue(sValue))
                            End If
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case Else
                        sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                End Select
#End Region

#Region "Access"
            ' Access: the Nz, UCase, DateValue and TimeValue functions are used, and date and time
            ' ranges carry explicit IS NOT NULL guards.
            Case ProviderTypeEnum.Access
                Select Case FieldType
                    Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtLong
                        If CheckNull Then
                            ' Nz is called with the column alone, so the text supplies no
                            ' replacement value; as elsewhere, no space precedes the operator.
                            sSql = "Nz(" & FDS & ")" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal
                        If CheckNull Then
                            ' For floating and decimal types, CheckNull turns on the
                            ' operator-based null handling the other providers reserve for dates;
                            ' without CheckNull the plain form is used.
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                        OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                        OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                ' Null rows are included explicitly: the text is (column IS NULL)
                                ' OR (column) followed by the operator and value. It has no outer
                                ' parentheses, so the precedence of the surrounding AND/OR applies
                                ' to each half. A null value yields a comparison against the bare
                                ' NULL keyword.
                                sSql = "(" & FDS & " IS NULL) OR (" & FDS & ")" & OperatorType & " " & SqlValue(sValue, FieldType)
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If
                    Case DataTypeEnum.dtGuid, DataTypeEnum.dtText, DataTypeEnum.dtMemo
                        If CheckNull Then
                            ' UCase upper-cases the column, while sValue is passed without ToUpper
                            ' in this provider.
                            sSql = "UCase(" & FDS & ")" & OperatorType & " " & SqlValue(sValue, FieldType)
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case DataTypeEnum.dtDate
                        If FullDateTime Then
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                        OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                        OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    ' The IS NOT NULL guard excludes null columns before the
                                    ' comparison. In this full date-time null case the bare
                                    ' column, not DateValue, is compared with the NULL keyword.
                                    sSql = "(" & FDS & " IS NOT NULL) AND (" & FDS & ") " & OperatorType & " NULL"
                                Else
                                    ' DateValue is applied to the column, while the literal comes
                                    ' from FormatDateTimeValue through QuoteDateLiteral; the
                                    ' column reference appears twice in the text.
                                    sSql = "(" & FDS & " IS NOT NULL) AND DateValue(" & FDS & ") " & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateTimeValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, FullDateTime)
                            End If
                        Else
                            If OperatorType = "=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    sSql = String.Concat(FDS, " IS NOT NULL")
                                Else
                                    sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                                End If
                            ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                                If sValue.Length = 0 OrElse sValue = "NULL" Then
                                    ' Unlike the full-date branch, the null case here also wraps
                                    ' the column in DateValue, and no space precedes the operator.
                                    sSql = "(" & FDS & " IS NOT NULL) AND DateValue(" & FDS & ")" & OperatorType & " NULL"
                                Else
                                    ' FormatDateValue supplies the literal, quoted by
                                    ' QuoteDateLiteral, for the DateValue comparison.
                                    sSql = "(" & FDS & " IS NOT NULL) AND DateValue(" & FDS & ")" & OperatorType & " " & QuoteDateLiteral(DataShared.FormatDateValue(sValue))
                                End If
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType, False)
                            End If
                        End If

                    Case DataTypeEnum.dtTime
                        If OperatorType = "=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = "<>" OrElse OperatorType = "!=" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                sSql = String.Concat(FDS, " IS NOT NULL")
                            Else
                                sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        ElseIf OperatorType = ">" OrElse OperatorType = ">=" _
                                    OrElse OperatorType = "<" OrElse OperatorType = "<=" _
                                    OrElse OperatorType = "!<" OrElse OperatorType = "!>" Then
                            If sValue.Length = 0 OrElse sValue = "NULL" Then
                                ' The guard plus TimeValue compares only the time part of non-null
                                ' columns.
                                sSql = "(" & FDS & " IS NOT NULL) AND (TimeValue(" & FDS & "))" & OperatorType & " NULL"
                            Else
                                ' Access time ranges take their literal from SqlValue, not from
                                ' FormatTimeValue and QuoteDateLiteral as the other providers do.
                                sSql = "(" & FDS & " IS NOT NULL) AND (TimeValue(" & FDS & "))" & OperatorType & " " & SqlValue(sValue, FieldType)
                            End If
                        Else
                            sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                        End If

                    Case Else
                        sSql = FDS & " " & OperatorType & " " & SqlValue(sValue, FieldType)
                End Select
#End Region

        End Select

        ' Single exit: sSql holds the text of the branch taken, or the initial empty string.
        Return sSql
    End Function

    ''' <summary>
    ''' Wraps formatted date or time text in single quotes for SqlWhere's range comparisons. Single
    ''' quotes are doubled for every provider; for MySQL, backslashes are doubled first, since MySQL
    ''' treats backslash as an escape in string literals by default. Example: a'b\c becomes 'a''b\c'
    ''' on other providers and 'a''b\\c' on MySQL.
    ''' </summary>
    Private Function QuoteDateLiteral(ByVal value As String) As String
        ' A Nothing input becomes an empty string, so Replace is never called on Nothing and the
        ' result is then ''.
        Dim sText As String = If(value, String.Empty)
        If ProviderType = ProviderTypeEnum.MySQL Then
            ' The backslash doubling depends on the connection's ProviderType, so the same input
            ' text can quote differently per provider.
            sText = sText.Replace("\", "\\")
        End If
        ' Doubling each embedded quote keeps it from closing the literal early: O'Hare becomes
        ' 'O''Hare'.
        Return "'" & sText.Replace("'", "''") & "'"
    End Function

#End Region


End Class
End Namespace
