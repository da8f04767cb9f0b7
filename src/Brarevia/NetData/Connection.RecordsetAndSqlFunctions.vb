Namespace Brarevia.NetData


Partial Public NotInheritable Class Connection : Implements IDisposable

#Region "Private Members"



#End Region

#Region "Public Methods"

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="sOrderBySQL">order</param>
	''' <param name="NoLock">using nolock</param>
	''' <returns>value field</returns>
	Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As String

		' Without a DefaultValue, a DBNull field comes back as String.Empty.
		Return QueryFieldString(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, String.Empty, NoLock)

	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="sOrderBySQL">order</param>
	''' <param name="DefaultValue">default return</param>
	''' <param name="NoLock">using nolock</param>
	''' <returns>value field</returns>
	Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As String, ByVal NoLock As Boolean) As String

		Dim v As Object = ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
		' Only DBNull falls back to DefaultValue. Any other value is passed to CType, which
		' converts numbers and similar values to text.
		If Not IsDBNull(v) Then
			Return CType(v, String)
		Else
			Return DefaultValue
		End If

	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <returns>default value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String) As TimeSpan
		' New TimeSpan is zero, so the overloads that take no DefaultValue return a zero TimeSpan
		' for a DBNull field. Those without a NoLock argument pass False.
		Return QueryFieldTime(sTable, sFieldSQL, String.Empty, String.Empty, New TimeSpan, False)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <returns>default value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As TimeSpan
		Return QueryFieldTime(sTable, sFieldSQL, sWhereSQL, String.Empty, New TimeSpan, False)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="sOrderBySQL">order</param>
	''' <returns>default value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As TimeSpan
		Return QueryFieldTime(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, New TimeSpan, False)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="sOrderBySQL">order</param>
	''' <param name="DefaultValue">default value use to return</param>
	''' <returns>value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As TimeSpan) As TimeSpan
		Return QueryFieldTime(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="NoLock">using nolock</param>
	''' <returns>value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As TimeSpan
		Return QueryFieldTime(sTable, sFieldSQL, String.Empty, String.Empty, New TimeSpan, NoLock)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="NoLock">using nolock</param>
	''' <returns>value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal NoLock As Boolean) As TimeSpan
		Return QueryFieldTime(sTable, sFieldSQL, sWhereSQL, String.Empty, New TimeSpan, NoLock)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="sOrderBySQL">order</param>
	''' <param name="NoLock">using nolock</param>
	''' <returns>value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As TimeSpan
		Return QueryFieldTime(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, New TimeSpan, NoLock)
	End Function

	''' <summary>
	''' return specifity field value
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">condition</param>
	''' <param name="sOrderBySQL">order</param>
	''' <param name="DefaultValue">value default</param>
	''' <param name="NoLock">using nolock</param>
	''' <returns>value field</returns>
	Public Function QueryFieldTime(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As TimeSpan, ByVal NoLock As Boolean) As TimeSpan

		Dim v As Object = ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
		If Not IsDBNull(v) Then
			' v must already hold a TimeSpan. This cast unboxes and does not convert, so a
			' DateTime or string value from the provider throws InvalidCastException here.
			Return CType(v, TimeSpan)
		Else
			Return DefaultValue
		End If

	End Function

	''' <summary>
	''' Create sql query 
	''' </summary>
	''' <param name="sTable">name table</param>
	''' <param name="sFieldSQL">field name</param>
	''' <param name="sWhereSQL">where condition</param>
	''' <param name="sOrderBySQL">order by condition</param>
	''' <param name="NoLock">using nolock</param>
	'''  <returns> sql string</returns>
	Private Function BuildFieldSql(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As String

		Dim sSQL As String = String.Empty

		' The field list, table, filter and order text go into the statement exactly as given. For
		' example, with NoLock False, "Users", "Name", "Id=1" and "Name" give "SELECT Name FROM
		' Users WHERE Id=1 ORDER BY Name".
		sSQL = "SELECT " + sFieldSQL + " FROM " + If(NoLock, SqlNoLock(sTable), sTable)
		' sWhereSQL must not be Nothing, because Trim is called on it directly. Trimming before
		' the prefix test keeps leading spaces from hiding an existing WHERE.
		sWhereSQL = sWhereSQL.Trim()
		If sWhereSQL.Length > 0 Then
			' Only a leading "WHERE " with its trailing space counts as already prefixed, in any
			' letter case. Any other text, including one that starts "WHERE(", gets a " WHERE "
			' keyword put in front of it.
			If sWhereSQL.ToUpper.StartsWith("WHERE ") Then
				sSQL += " " + sWhereSQL
			Else
				sSQL += " WHERE " + sWhereSQL
			End If
		End If

		sOrderBySQL = sOrderBySQL.Trim()
		If sOrderBySQL.Length > 0 Then
			' As with WHERE, the test needs "ORDER BY " with its trailing space. sOrderBySQL must
			' not be Nothing either.
			If sOrderBySQL.ToUpper.StartsWith("ORDER BY ") Then
				sSQL += " " + sOrderBySQL
			Else
				sSQL += " ORDER BY " + sOrderBySQL
			End If
		End If

		Return sSQL

	End Function

	''' <summary>
	''' genere new instance class Recordset
	''' </summary>
	''' <param name="oDataTable">datatable</param>
	''' <returns>Recordset</returns>
	Public Function Recordset(ByVal oDataTable As DataTable) As Recordset
		' The Recordset is built from the DataTable alone; this connection is not passed to it.
		Return New Recordset(oDataTable)
	End Function

	''' <summary>
	''' genere new instance class Recordset
	''' </summary>
	''' <param name="sSource">select query</param>
	''' <returns>Recordset</returns>
	Public Function Recordset(ByVal sSource As String) As Recordset
		' This overload uses client cursors, passes 0 for the record limit and the initial fetch
		' size, and turns off async fetch and fetch progress.
		Return New Recordset(Me, sSource, True, 0, False, 0, False)
	End Function

	''' <summary>
	''' genere new instance class Recordset
	''' </summary>
	''' <param name="sSource">select query</param>
	''' <param name="bClientCursors">client cursors</param>
	''' <returns>Recordset</returns>
	Public Function Recordset(ByVal sSource As String, ByVal bClientCursors As Boolean) As Recordset
		' The record limit and initial fetch size are passed as 0, and async fetch and fetch
		' progress are off.
		Return New Recordset(Me, sSource, bClientCursors, 0, False, 0, False)
	End Function

	''' <summary>
	''' genere new instance class Recordset
	''' </summary>
	''' <param name="sSource">select query</param>
	''' <param name="bClientCursors">client cursors</param>
	''' <param name="iMaxRecords">RecordSet.PageSize </param>
	''' <returns>Recordset</returns>
	Public Function Recordset(ByVal sSource As String, ByVal bClientCursors As Boolean, ByVal iMaxRecords As Integer) As Recordset
		Return New Recordset(Me, sSource, bClientCursors, iMaxRecords, False, 0, False)
	End Function

	''' <summary>
	''' genere new instance class Recordset
	''' </summary>
	''' <param name="sSource">select query</param>
	''' <param name="bClientCursors">client cursors</param>
	''' <param name="iMaxRecords">RecordSet.PageSize</param>
	''' <returns>Recordset</returns>
	Public Function Recordset(ByVal sSource As String, ByVal bClientCursors As Boolean, ByVal iMaxRecords As Integer, ByVal bAsyncFetch As Boolean, ByVal iInitialFetchSize As Integer) As Recordset
		Return New Recordset(Me, sSource, bClientCursors, iMaxRecords, bAsyncFetch, iInitialFetchSize, False)
	End Function

	''' <summary>
	''' genere new instance class Recordset
	''' </summary>
	''' <param name="sSource">select query</param>
	''' <param name="bClientCursors">client cursors</param>
	''' <param name="iMaxRecords">RecordSet.PageSize</param>
	''' <returns>Recordset</returns>
	Public Function Recordset(ByVal sSource As String, ByVal bClientCursors As Boolean, ByVal iMaxRecords As Integer, ByVal bAsyncFetch As Boolean, ByVal iInitialFetchSize As Integer, ByVal bFetchProgress As Boolean) As Recordset
		Return New Recordset(Me, sSource, bClientCursors, iMaxRecords, bAsyncFetch, iInitialFetchSize, bFetchProgress)
	End Function

	''' <summary>
	''' determine if database support feature
	''' </summary>
	''' <param name="eRequire">feature</param>
	''' <returns>TRUE or FALSE</returns>
	Public Function Require(ByVal eRequire As RequireEnum) As Boolean

		' Each feature reads one driver flag. Enum members not listed here return False rather
		' than throwing.
		Select Case eRequire
			Case RequireEnum.ServerDNS
				Return _driver.RequiresServer
			Case RequireEnum.DatabaseName
				Return _driver.RequiresDatabaseName
			Case RequireEnum.SystemDatabase
				Return _driver.RequiresSystemDatabase
			Case Else
				Return False
		End Select

	End Function

	''' <summary>
	''' Set database option
	''' </summary>
	''' <param name="Value">value option</param>
	''' <returns>value function execute query</returns>
	Public Function SetDatabaseOption(ByVal Value As String) As Boolean
		Dim bRet As Boolean = False

		' Only the MSSQL provider is accepted. Any other provider throws ArgumentException instead
		' of returning False.
		If Me.ProviderType = ProviderTypeEnum.MSSQL Then
			Select Case Value
				' Value is matched as a whole string against this list, so a name followed by a
				' setting, such as "NOCOUNT ON", does not match and throws. Because everything
				' else throws, a False result comes only from ExecuteSqlCommand.
				Case "ANSI_DEFAULTS", _
					"ANSI_NULLS", _
					"ANSI_NULL_DFLT_OFF", _
					"ANSI_NULL_DFLT_ON", _
					"ANSI_PADDING", _
					"ANSI_WARNINGS", _
					"ARITHABORT", _
					"ARITHIGNORE", _
					"CONCAT_NULL_YIELDS_NULL", _
					"CURSOR_CLOSE_ON_COMMIT", _
					"DATEFIRST", _
					"DATEFORMAT", _
					"FMTONLY", _
					"FORCEPLAN", _
					"IDENTITY_INSERT", _
					"IMPLICIT_TRANSACTIONS", _
					"LANGUAGE", _
					"LOCK_TIMEOUT", _
					"NOCOUNT", _
					"NOEXEC", _
					"NUMERIC_ROUNDABORT", _
					"OFFSETS", _
					"PARSEONLY", _
					"QUERY_GOVERNOR_COST_LIMIT", _
					"QUOTED_IDENTIFIER", _
					"ROWCOUNT", _
					"SHOWPLAN_ALL", _
					"SHOWPLAN_TEXT", _
					"STATISTICS", _
					"TEXTSIZE", _
					"XACT_ABORT"

					bRet = ExecuteSqlCommand("SET " + Value, True)

				Case Else
					Throw New ArgumentException
			End Select
		Else
			Throw New ArgumentException
		End If

		Return bRet
	End Function

#Region "SQL"
	''' <summary>
	''' Create sql abs function
	''' </summary>
	''' <param name="sExpression">value</param>
	''' <returns>sql string</returns>
	Public Function SqlAbs(ByVal sExpression As String) As String

		' Every SQL helper below takes a template string from _driver and replaces the TemplatePlaceholder("%1")
		' placeholder with the formatted expression. The template sets the provider syntax, and a
		' template without the placeholder is returned unchanged.
		Return _driver.SqlAbs.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))

	End Function

	''' <summary>
	''' Create sql cast function
	''' </summary>
	''' <param name="sExpression">value</param>
	''' <param name="FieldType">field type</param>
	''' <returns>sql string</returns>
	Public Function SqlCast(ByVal sExpression As String, ByVal FieldType As DataTypeEnum) As String
		Dim sRet As String
		' dtText and dtMemo share one template. Every type not listed here uses the last template.
		Select Case FieldType

			Case DataTypeEnum.dtBoolean
				sRet = _driver.SqlCastBoolean.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtDate
				sRet = _driver.SqlCastDate.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtDecimal
				sRet = _driver.SqlCastDecimal.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtDouble
				sRet = _driver.SqlCastDouble.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtInteger
				sRet = _driver.SqlCastInteger.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtLong
				sRet = _driver.SqlCastLong.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtShort
				sRet = _driver.SqlCastShort.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtSingle
				sRet = _driver.SqlCastSingle.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtTime
				sRet = _driver.SqlCastTime.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtGuid
				sRet = _driver.SqlCastGuid.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case DataTypeEnum.dtText, DataTypeEnum.dtMemo
				sRet = _driver.SqlCastText.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
			Case Else
				sRet = _driver.SqlCastOther.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))
		End Select
		Return sRet
	End Function

	''' <summary>
	''' Create sql concatenate function
	''' </summary>
	''' <param name="ExpressionA">first value</param>
	''' <param name="ExpressionB">second value</param>
	''' <returns>sql string</returns>
	Public Function SqlConcatenate(ByVal ExpressionA As String, ByVal ExpressionB As String) As String

		Return SqlConcatenate(ExpressionA, ExpressionB, String.Empty)

	End Function

	''' <summary>
	''' Create sql concatenate function
	''' </summary>
	''' <param name="ExpressionA">first value</param>
	''' <param name="ExpressionB">second value</param>
	''' <param name="ExpressionC">third value</param>
	''' <returns>sql string</returns>
	Public Function SqlConcatenate(ByVal ExpressionA As String, ByVal ExpressionB As String, ByVal ExpressionC As String) As String

		Dim sSQL As String = String.Empty
		' An empty ExpressionC selects the two-argument template. ExpressionC must not be Nothing,
		' since its Length is read.
		If ExpressionC.Length > 0 Then
			' Placeholders are replaced in order, so text already inserted for %1 is searched
			' again when %2 and %3 are replaced.
			sSQL = _driver.SqlConcatenate3.Replace(TemplatePlaceholder("%1"), FormatSQL(ExpressionA, True))
			sSQL = sSQL.Replace(TemplatePlaceholder("%2"), FormatSQL(ExpressionB, True))
			sSQL = sSQL.Replace(TemplatePlaceholder("%3"), FormatSQL(ExpressionC, True))
		Else
			sSQL = _driver.SqlConcatenate2.Replace(TemplatePlaceholder("%1"), FormatSQL(ExpressionA, True))
			sSQL = sSQL.Replace(TemplatePlaceholder("%2"), FormatSQL(ExpressionB, True))
		End If
		Return sSQL

	End Function

	''' <summary>
	''' Create sql day function
	''' </summary>
	''' <param name="sExpression">value</param>
	''' <returns>sql string</returns>
	Public Function SqlDay(ByVal sExpression As String) As String

		Return _driver.SqlDay.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))

	End Function

	''' <summary>
	''' Create sql hour function
	''' </summary>
	''' <param name="sExpression">value</param>
	''' <returns>sql string</returns>
	Public Function SqlHour(ByVal sExpression As String) As String

		Return _driver.SqlHour.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))

	End Function

	''' <summary>
	''' Create sql isnull function
	''' </summary>
	''' <param name="sExpression">value</param>
	''' <param name="iType">value return type</param>
	''' <returns>sql string</returns>
	Public Function SqlIfNull(ByVal sExpression As String, ByVal iType As DataTypeEnum) As String

		Return SqlIfNull(sExpression, iType, String.Empty)

	End Function

	''' <summary>
	''' Create sql isnull function
	''' </summary>
	''' <param name="sExpression">value</param>
	''' <param name="iType">value return type</param>
	''' <param name="sReturnValue">replacement value</param>
	''' <returns>sql string</returns>
	Public Function SqlIfNull(ByVal sExpression As String, ByVal iType As DataTypeEnum, ByVal sReturnValue As String) As String

		' sReturnValue must not be Nothing, because its Length is read below.
		Dim sSQL As String = _driver.SqlIfNull
		sSQL = sSQL.Replace(TemplatePlaceholder("%1"), FormatSQL(sExpression, True))

		' A non-empty replacement value always wins. Otherwise the second slot is filled according
		' to iType.
		If sReturnValue.Length > 0 Then
			sSQL = sSQL.Replace(TemplatePlaceholder("%2"), FormatSQL(sReturnValue, True))
		Else
			Select Case iType
				Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal, DataTypeEnum.dtLong
					' Numeric types get 0, text types and dtGuid get two single quotes. Every
					' other type gets an empty string, which leaves the second slot blank.
					sSQL = sSQL.Replace(TemplatePlaceholder("%2"), "0")
				Case DataTypeEnum.dtText, DataTypeEnum.dtMemo
					sSQL = sSQL.Replace(TemplatePlaceholder("%2"), "''")
				Case DataTypeEnum.dtGuid
					sSQL = sSQL.Replace(TemplatePlaceholder("%2"), "''")
				Case Else
					sSQL = sSQL.Replace(TemplatePlaceholder("%2"), "")
			End Select
		End If

		Return sSQL

	End Function

#End Region
#End Region

End Class

End Namespace
