' Lists a table's foreign keys from driver-supplied schema queries, quotes and cases identifiers
' for SQL text, substitutes named parameters into SQL strings, and reads schema tables, the
' connection string and the server time. The driver object (_driver) supplies the query text,
' result column names, name casing and default schema name. ForeignKeysList and GetColumnValues
' share one catalog filter: a row's catalog must match the requested catalog or the current user
' name. Names from any other non-default catalog get that catalog as a prefix. The parameter
' helpers apply each ListDictionary entry in turn through ReplaceToken or a plain text replace,
' and differ mainly in whether empty SQL throws.
Imports ADODB
Imports System.Collections.Specialized
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Imports DataRow = System.Data.DataRow
Imports DataTable = System.Data.DataTable

Imports About

Imports Brarevia.NetData.DataShared

Namespace Brarevia.NetData

Partial Public NotInheritable Class Connection
	Implements IDisposable

	''' <summary>
	''' Throws when the driver has no foreign-key query. Otherwise it splits TableName into schema,
	''' catalog and simple name and passes those as the three named parameters. It reads the result
	''' rows and keeps those whose table column matches the simple name, ignoring case, and that
	''' pass the catalog filter. It returns one DataForeignKey per distinct key name.
	''' </summary>
	Public Function ForeignKeysList(ByVal TableName As String) As DataForeignKey()

		Dim Schema As String = String.Empty
		Dim Catalog As String = String.Empty
		Dim TableSimpleName As String = String.Empty

		Dim sSQL As String = String.Empty
		Dim sMainColumn As String = String.Empty
		Dim sTableCatalogColumn As String = String.Empty
		Dim sTableName As String = String.Empty
		Dim sKeyColumn As String = String.Empty

		' The catalog column is read only when _driver.SupportsSchemas is true. Otherwise every row
		' gets an empty catalog and passes the catalog filter below.
		Dim bUseCatalog As Boolean = _driver.SupportsSchemas
		' Referenced tables whose catalog equals this default name, or the user name, are returned
		' without a catalog prefix.
		Dim sCatalogName As String = _driver.DefaultSchemaName

		Dim cmdSchema As Command = Nothing
		Dim dtForeignKeys As DataTable = Nothing

		' Keyed by the upper-cased key name, so a key listed on several rows is kept once and the
		' returned array comes out sorted by that upper-cased name.
		Dim dictForeignKeys As New SortedList(Of String, DataForeignKey)
		Dim arrFK As DataForeignKey() = {}
		Dim sKeyName As String = String.Empty
		Dim sReferencedTable As String = String.Empty
		Dim sTableCatalogFKey As String = String.Empty
		Dim index As Integer = -1
		Dim bFound As Boolean = False

		Try
			sSQL = _driver.ForeignKeysListQuery

			If sSQL.Length > 0 Then

				ParseThreePartName(TableName, Schema, Catalog, TableSimpleName)

				Dim params As New ListDictionary
				params.Add(StringTable.ReadPackedString(84272), Schema)
				params.Add(StringTable.ReadPackedString(87820), Catalog)
				params.Add(StringTable.ReadPackedString(84212), TableSimpleName)

				sMainColumn = _driver.ForeignKeysTableColumn
				sTableName = _driver.ForeignKeysReferenceColumn
				sKeyColumn = _driver.ForeignKeysNameColumn
				sTableCatalogColumn = _driver.ForeignKeysCatalogColumn

				' A query starting with the marker is not SQL: it names a schema method and its
				' arguments, which OpenSchemaTable resolves instead of running a command.
				If sSQL.StartsWith(StringTable.ReadPackedString(83876)) Then
					' Text after the leading marker must hold a method name and a parameter list
					' split by the separator. With no separator, parts(1) throws
					' IndexOutOfRangeException.
					Dim parts As String() = Split(sSQL.Substring(1), StringTable.ReadPackedString(86124))

					Dim rparams As Object() = {}
					Dim sMethodName As String = parts(0)
					' Placeholders in the argument text are replaced with case-adjusted values
					' before ParseRecord splits the text into the rparams array.
					Dim sParams As String = ReplaceNamedValues(parts(1), params)
					ParseRecord(sParams, rparams)

					dtForeignKeys = OpenSchemaTable(sMethodName, rparams)
				Else
					' Placeholders in plain SQL go through ReplaceToken and the text then runs as
					' a schema command.
					sSQL = ApplyParameterList(sSQL, params)

					cmdSchema = CreateCommand(sSQL, True)

					dtForeignKeys = DataTable(cmdSchema)
				End If

				For Each dtrow As DataRow In dtForeignKeys.Rows
					' Reset for each row so that only the catalog check below can reject it.
					bFound = True

					If bUseCatalog Then
						If sTableCatalogColumn.Length > 0 Then
							sTableCatalogFKey = ToStringOrEmpty(dtrow(sTableCatalogColumn)).Trim
						Else
							sTableCatalogFKey = String.Empty
						End If
					Else
						sTableCatalogFKey = String.Empty
					End If

					' A row is rejected only when both it and the request carry a catalog that
					' differ and the row's catalog is not the user name. For example, a request
					' for SALES keeps rows from sales, but drops rows from HR unless the user is
					' HR.
					If sTableCatalogFKey.Length > 0 Then
						If Catalog.Length > 0 Then
							If Catalog.ToUpper = sTableCatalogFKey.ToUpper OrElse _userName.ToUpper = sTableCatalogFKey.ToUpper Then
								bFound = True
							Else
								bFound = False
							End If
						End If
					End If

					If bFound Then
						If ToStringOrEmpty(dtrow(sMainColumn)).ToUpper = TableSimpleName.ToUpper Then
							sKeyName = ToStringOrEmpty(dtrow(sKeyColumn))

							' The first row seen for a key name wins; later rows with the same
							' name, in any casing, are skipped.
							If dictForeignKeys.ContainsKey(sKeyName.ToUpper) = False Then
								sReferencedTable = ToStringOrEmpty(dtrow(sTableName))

								If bUseCatalog Then
									If sTableCatalogColumn.Length > 0 Then
										' Example: the row catalog is HR, the default is DBO and
										' the user is APP, so the referenced table ORDERS is
										' returned as HR, then the separator, then ORDERS.
										If sTableCatalogFKey.Length > 0 AndAlso sTableCatalogFKey.ToUpper <> sCatalogName.ToUpper AndAlso sTableCatalogFKey.ToUpper <> _userName.ToUpper Then
											sReferencedTable = sTableCatalogFKey & StringTable.ReadPackedString(87845) & sReferencedTable
										End If
									End If
								End If

								index += 1
								dictForeignKeys.Add(sKeyName.ToUpper, New DataForeignKey(sKeyName, sReferencedTable))

							End If

						End If
					End If

				Next

				' With no matching keys, the count is 0 and ReDim to -1 yields an empty array
				' rather than Nothing.
				ReDim arrFK(dictForeignKeys.Count - 1)
				dictForeignKeys.Values.CopyTo(arrFK, 0)
				Return arrFK
			End If

			' Reached only when the driver's foreign-key query is empty.
			Throw New Exception(StringTable.ReadPackedString(87848))
		Finally

			' Runs on success and on failure. The returned array holds DataForeignKey objects
			' built from strings, not the rows, so disposing the table afterwards leaves it
			' intact.
			If dtForeignKeys IsNot Nothing Then
				dtForeignKeys.Dispose()
				dtForeignKeys = Nothing
			End If

			If cmdSchema IsNot Nothing Then
				cmdSchema.Dispose()
				cmdSchema = Nothing
			End If

		End Try

	End Function

	''' <summary>
	''' Treats the input as a whole expression, so casing is applied only to parts that get quoted.
	''' </summary>
	Public Function FormatSQL(ByVal StringValue As String) As String
		Return FormatSQL(StringValue, True)
	End Function

	''' <summary>
	''' Форматира стойност или израз като част от SQL израз.</summary>
	''' <param name="StringValue">Изразът или стойността за форматиране</param>
	''' <param name="bIsExpression">Флаг дали StringValue е цял SQL израз или само стойност</param>
	Public Function FormatSQL(ByVal StringValue As String, ByVal bIsExpression As Boolean) As String

		' Decides whether the text can stay as it is. If not, it normalises the alternate
		' separator, splits on the part separator, and quotes each part, case-adjusted when the
		' driver sets a casing. It then rejoins the parts with the separator.
		Dim result As String = StringValue

		Dim bIsSingleValue As Boolean
		Dim bReserved As Boolean
		Dim bInvalidChars As Boolean

		' Expression mode: unless the text equals one fixed word or contains either of two fixed
		' substrings, NeedsQuoting's result is stored as bIsSingleValue. A True value leaves the
		' text unquoted.
		If bIsExpression Then
			If result.ToLower <> StringTable.ReadPackedString(87959) AndAlso result.IndexOf(StringTable.ReadPackedString(87968), StringComparison.OrdinalIgnoreCase) < 0 AndAlso result.IndexOf(StringTable.ReadPackedString(87985), StringComparison.OrdinalIgnoreCase) < 0 Then
				bIsSingleValue = NeedsQuoting(result)
			Else
				bIsSingleValue = True
			End If
		Else
			' Value mode: the text stays as it is only when it is neither a reserved word nor
			' contains invalid characters.
			bReserved = IsReservedWord(result)
			bInvalidChars = HasInvalidChars(result)
			bIsSingleValue = Not bReserved AndAlso Not bInvalidChars
		End If

		If bIsSingleValue = False Then
			' Turns the alternate separator into the standard one so both spellings split the same
			' way below.
			result = result.Replace(StringTable.ReadPackedString(83867), StringTable.ReadPackedString(87845))

			If result.Contains(StringTable.ReadPackedString(87845)) Then
				Dim arr As String() = Split(result, StringTable.ReadPackedString(87845))
				Dim i As Integer = arr.Length - 1

				result = String.Empty

				For k As Integer = 0 To i
					Dim bPartReserved As Boolean = True
					Dim bPartInvalidChars As Boolean = True

					' In value mode every part reuses the flags computed for the whole string. In
					' expression mode each part is checked on its own, so only a reserved part is
					' passed a True reserved flag.
					If bIsExpression = False Then
						bPartReserved = bReserved
						bPartInvalidChars = bInvalidChars
					Else
						bPartReserved = IsReservedWord(arr(k))
						bPartInvalidChars = HasInvalidChars(arr(k))
					End If

					If _driver.NameCasing <> ConvertCaseEnum.None Then
						result = result & QuoteIdentifier(ApplyCase(arr(k)), bPartReserved, bPartInvalidChars)
					Else
						result = result & QuoteIdentifier(arr(k), bPartReserved, bPartInvalidChars)
					End If

					' Puts the separator back between parts but not after the last, so a
					' three-part name keeps exactly two separators.
					If k <> i Then
						result = result & StringTable.ReadPackedString(87845)
					End If
				Next

			Else
				' Flags for a one-part expression are computed only here, because expression mode
				' skipped them above.
				If bIsExpression Then
					bReserved = IsReservedWord(result)
					bInvalidChars = HasInvalidChars(result)
				End If

				If _driver.NameCasing <> ConvertCaseEnum.None Then
					result = QuoteIdentifier(ApplyCase(result), bReserved, bInvalidChars)
				Else
					result = QuoteIdentifier(result, bReserved, bInvalidChars)
				End If
			End If

		Else
			' An unquoted value still gets driver casing; an unquoted expression is returned
			' exactly as given.
			If _driver.NameCasing <> ConvertCaseEnum.None AndAlso bIsExpression = False Then
				result = ApplyCase(result)
			End If
		End If

		Return result

	End Function

	''' <summary>
	''' Entries are applied in dictionary order through ReplaceParameter, so a later entry sees text
	''' already changed by earlier ones. A Nothing value throws NullReferenceException from
	''' ToString.
	''' </summary>
	Private Function ApplyFormattedParameters(ByVal SQL As String, ByVal Params As ListDictionary) As String

		Dim result As String = SQL
		Dim dict As DictionaryEntry

		' An empty SQL string throws with the driver name. ApplyOptionalFormattedParameters returns the
		' empty text unchanged instead.
		If result.Length = 0 Then
			Throw New Exception(StringTable.ReadPackedString(88010) & DriverName & StringTable.ReadPackedString(1562))
		End If

		If Params IsNot Nothing Then
			For Each dict In Params
				result = ReplaceParameter(result, dict.Key.ToString, dict.Value.ToString)
			Next
		End If

		Return result

	End Function

	''' <summary>
	''' Unlike ApplyFormattedParameters, empty SQL or a Nothing list returns the input unchanged
	''' instead of throwing.
	''' </summary>
	Private Function ApplyOptionalFormattedParameters(ByVal SQL As String, ByVal Params As ListDictionary) As String

		Dim result As String = SQL
		Dim dict As DictionaryEntry

		If result.Length > 0 AndAlso Params IsNot Nothing Then
			For Each dict In Params
				result = ReplaceParameter(result, dict.Key.ToString, dict.Value.ToString)
			Next
		End If

		Return result

	End Function

	'''<summary>
	'''Replace parameters in SQL Expression
	'''</summary>
	'''<param name="SQL">SQL Expression for edit</param>
	'''<param name="Params">List of params for replace</param>
	'''<remarks>
	''' Key of ListDictionary must be string for parameter name. Example ListDictionary("@field1", "TableName"). 
	''' Replace "@field1" with "TableName"
	'''</remarks>
	Private Function ReplaceNamedValues(ByVal SQL As String, ByVal Params As ListDictionary) As String

		' Uses plain substring replacement, not ReplaceToken, so a key such as @field1 also
		' replaces the start of @field10. Each value passes through ApplyCase first.
		Dim result As String = SQL
		Dim dict As DictionaryEntry

		If result.Length = 0 Then
			Throw New Exception(StringTable.ReadPackedString(88097) & DriverName & StringTable.ReadPackedString(1562))
		End If

		If Params IsNot Nothing Then
			For Each dict In Params
				result = result.Replace(dict.Key.ToString, ApplyCase(dict.Value.ToString))
			Next
		End If

		Return result

	End Function

	''' <summary>
	''' Copies the table's rows into an array and applies the row-array overload. An empty table
	''' gives Rows.Count - 1 = -1 and so a zero-length array.
	''' </summary>
	Private Function GetColumnValues(ByVal dtSchema As DataTable, ByVal TableCatalog As String, ByVal ColumnsNameColumn As String, ByVal TableCatalogColumn As String, ByVal ExcludeColumns As String()) As String()
		Dim rows(dtSchema.Rows.Count - 1) As DataRow
		dtSchema.Rows.CopyTo(rows, 0)

		Dim result() As String = GetColumnValues(rows, TableCatalog, ColumnsNameColumn, TableCatalogColumn, ExcludeColumns)

		rows = Nothing

		Return result

	End Function

	''' <summary>
	''' Returns the trimmed names from ColumnsNameColumn for rows that pass the catalog filter and
	''' are not listed in ExcludeColumns. Names from a non-default, non-user catalog get the catalog
	''' as a prefix, and the result is sorted.
	''' </summary>
	Private Function GetColumnValues(ByVal rows() As DataRow, ByVal TableCatalog As String, ByVal ColumnsNameColumn As String, ByVal TableCatalogColumn As String, ByVal ExcludeColumns As String()) As String()

		Dim columns() As String = {}

		' Uses Supports(SupportsEnum.Schemas) here, whereas ForeignKeysList reads
		' _driver.SupportsSchemas.
		Dim bUseCatalog As Boolean = Supports(SupportsEnum.Schemas)
		Dim tableCatalogRow As String = String.Empty
		Dim defaultCatalog As String = _driver.DefaultSchemaName

		Dim bFind As Boolean = False
		Dim bFind2 As Boolean
		Dim index As Integer

		For Each row As DataRow In rows
			If bUseCatalog Then
				If TableCatalogColumn.Length > 0 Then
					tableCatalogRow = ToStringOrEmpty(row(TableCatalogColumn)).Trim
				Else
					tableCatalogRow = String.Empty
				End If
			Else
				tableCatalogRow = String.Empty
			End If

			' Same rule as ForeignKeysList: a row is kept when either side has no catalog, or the
			' catalogs match ignoring case, or the row catalog is the user name.
			If tableCatalogRow.Length > 0 Then
				If TableCatalog.Length > 0 Then
					If TableCatalog.ToUpper = tableCatalogRow.ToUpper OrElse _userName.ToUpper = tableCatalogRow.ToUpper Then
						bFind = True
					Else
						bFind = False
					End If
				Else
					bFind = True
				End If
			Else
				bFind = True
			End If

			If bFind Then
				bFind2 = True

				If ExcludeColumns IsNot Nothing Then
					If ExcludeColumns.Length > 0 Then
						' IndexOfLike returning -1 means the name is not in the exclude list; a
						' Nothing or empty list excludes nothing.
						bFind2 = (IndexOfLike(ExcludeColumns, ToStringOrEmpty(row(ColumnsNameColumn)).Trim) = -1)
					End If
				End If

				If bFind2 Then
					' The array grows by one element for each kept column.
					index = columns.Length
					ReDim Preserve columns(index)
					columns(index) = ToStringOrEmpty(row(ColumnsNameColumn)).Trim

					If bUseCatalog Then
						If TableCatalogColumn.Length > 0 Then
							If tableCatalogRow.Length > 0 Then
								If defaultCatalog.ToUpper <> tableCatalogRow.ToUpper Then

									If _userName.ToUpper <> tableCatalogRow.ToUpper Then
										columns(index) = tableCatalogRow & StringTable.ReadPackedString(87845) & columns(index)
									End If
								End If
							End If
						End If
					End If

				End If
			End If

		Next

		' Sorting happens after prefixing, so names from another catalog sort by that catalog
		' first.
		Array.Sort(columns)
		Return columns

	End Function

	''' <summary>
	''' Returns the underlying connection object untyped; callers cast it to the provider's own
	''' type.
	''' </summary>
	Public Function GetDBConnection() As Object
		Return _activeConnection
	End Function

	''' <summary>
	''' Access connections are read through the ADODB wrapper and all others through the native
	''' connection. Nothing is returned when no connection is active.
	''' </summary>
	Public Function GetDBConnectionString() As String

		If _activeConnection IsNot Nothing Then
			If ProviderType = ProviderTypeEnum.Access Then
				Return GetAdodbConnection().ConnectionString
			Else
				Return GetNativeDbConnection().ConnectionString
			End If
		End If

		Return Nothing

	End Function

	''' <summary>За Access извиква ADODB OpenSchema, в противен случай извиква метода sMethodName на връзката и връща резултата</summary>
	Private Function OpenSchemaTable(ByVal sMethodName As String, ByVal Method_Params As Object()) As DataTable

		' Access ignores sMethodName. Method_Params(0) names the schema, mapped to an ADODB
		' SchemaEnum index, and Method_Params(1) is the restriction argument. Other providers call
		' sMethodName late-bound on the connection, and a non-DataTable result throws
		' InvalidCastException.
		Dim dtSchemas As DataTable = Nothing

		Dim oledbrs As ADODB.Recordset = Nothing
		Dim oleDBadapter As OleDb.OleDbDataAdapter = Nothing
		Dim dtTable As DataTable = Nothing
		Dim result As Integer
		Dim schema As Integer

		Try
			If ProviderType = ProviderTypeEnum.Access Then

				schema = SchemaNameToIndex(Method_Params(0).ToString())

				oledbrs = GetAdodbConnection().OpenSchema(CType(schema, SchemaEnum), Method_Params(1))

				oleDBadapter = New OleDb.OleDbDataAdapter()
				dtTable = New DataTable()
				' OleDbDataAdapter.Fill accepts an ADODB Recordset and copies its rows into
				' dtTable.
				result = oleDBadapter.Fill(dtTable, oledbrs)

			Else
				dtTable = DirectCast(CallByName(_activeConnection, sMethodName, CallType.Method, Method_Params), DataTable)

			End If

			dtSchemas = dtTable

		Finally

			' Closes the recordset and releases its COM wrapper even when OpenSchema or Fill
			' throws.
			If oledbrs IsNot Nothing Then
				oledbrs.Close()
				result = Marshal.FinalReleaseComObject(oledbrs)
				oledbrs = Nothing
			End If

			If oleDBadapter IsNot Nothing Then
				oleDBadapter.Dispose()
				oleDBadapter = Nothing
			End If

		End Try

		Return dtSchemas

	End Function

	Public Function GetServerDateTime() As Date

		' Runs a query made of a fixed prefix and the driver's date-time expression. If the scalar
		' result is not a date, the local clock is returned instead.
		Dim result As Object = ExecuteScalarInternal(StringTable.ReadPackedString(83549) & _driver.ServerDateTimeExpression, True, True)

		If IsDate(result) Then
			Return CDate(result)
		End If

		Return Now
	End Function

	Private Function ApplyParameterList(ByVal SQL As String, ByVal Params As ListDictionary) As String
		Return ApplyParameterList(SQL, Params, False)
	End Function

	''' <summary>Замества параметри в SQL израз.</summary>
	''' <param name="SQL">SQL изразът</param>
	''' <param name="Params">ListDictionary с параметрите. Key of ListDictionary е String с име на параметъра, 
	''' Value е стойността. Example ListDictionary("@field1", "TableName").</param>
	Private Function ApplyParameterList(ByVal SQL As String, ByVal Params As ListDictionary, ByVal bIsExpression As Boolean) As String

		' Throws with the driver name on empty SQL. bIsExpression is passed through to
		' ReplaceToken for every entry.
		Dim result As String = SQL
		Dim dict As DictionaryEntry

		If result.Length = 0 Then
			Throw New Exception(StringTable.ReadPackedString(88200) & DriverName & StringTable.ReadPackedString(1562))
		End If

		If Params IsNot Nothing Then
			For Each dict In Params
				result = ReplaceToken(result, dict.Key.ToString, dict.Value.ToString, bIsExpression)
			Next
		End If

		Return result

	End Function

	''' <summary>
	''' Builds one SQL value fragment. When bIsEmpty is False, it starts from a fixed prefix. A
	''' non-null value follows that prefix for Access, MSSQL, PostgreSql and MySQL, and precedes it
	''' for SQLite and Firebird. Any other provider throws ArgumentException.
	''' </summary>
	Private Function FormatSqlValue(ByVal DataType As DataTypeEnum, ByVal bIsEmpty As Boolean, ByVal Value As Object) As String

		Dim result As String = String.Empty

		If bIsEmpty = False Then
			result = StringTable.ReadPackedString(88283)
		End If

		' Only DBNull takes the null branch; a Nothing Value still goes to SqlValue.
		If Value IsNot DBNull.Value Then

			Select Case ProviderType

				Case ProviderTypeEnum.Access, ProviderTypeEnum.MSSQL, ProviderTypeEnum.PostgreSql, ProviderTypeEnum.MySQL
					result = result & StringTable.ReadPackedString(88302) & SqlValue(Value, DataType)

				Case ProviderTypeEnum.SQLite, ProviderTypeEnum.Firebird
					result = StringTable.ReadPackedString(88302) & SqlValue(Value, DataType) & result

				Case Else
					Throw New ArgumentException(StringTable.ReadPackedString(88321))
			End Select

		Else
			' For DBNull, only SQLite appends a type-specific default. Every other provider keeps
			' just the prefix.
			If bIsEmpty = False Then
				Select Case ProviderType
					Case ProviderTypeEnum.SQLite
						Select Case DataType
							Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtBoolean, DataTypeEnum.dtLong
								result = result & StringTable.ReadPackedString(88400)
							Case DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal
								result = result & StringTable.ReadPackedString(88421)
							Case DataTypeEnum.dtDate, DataTypeEnum.dtTime
								result = result & StringTable.ReadPackedString(88446)
							Case DataTypeEnum.dtGuid
								result = result & StringTable.ReadPackedString(88507) & Guid.Empty.ToString & StringTable.ReadPackedString(78539)
							Case DataTypeEnum.dtText, DataTypeEnum.dtMemo
								result = result & StringTable.ReadPackedString(88528)
							Case DataTypeEnum.dtBinary
								' A SQLite binary column with a DBNull value yields an empty
								' fragment, dropping the prefix too.
								result = String.Empty
						End Select
				End Select

			End If

		End If

		Return result

	End Function

	''' <summary>
	''' Same behaviour as ApplyOptionalFormattedParameters: no throw on empty SQL or a Nothing list.
	''' </summary>
	Private Function ApplyParameterValues(ByVal SQL As String, ByVal Params As ListDictionary) As String

		Dim result As String = SQL
		Dim dict As DictionaryEntry

		If result.Length > 0 AndAlso Params IsNot Nothing Then
			For Each dict In Params
				result = ReplaceParameter(result, dict.Key.ToString, dict.Value.ToString)
			Next
		End If

		Return result

	End Function

	''' <summary>
	''' Always passes False as the expression flag to ReplaceToken.
	''' </summary>
	Private Function ReplaceParameter(ByVal SQL As String, ByVal ParamName As String, ByVal ParamValue As String) As String
		Return ReplaceToken(SQL, ParamName, ParamValue, False)
	End Function

End Class

End Namespace
