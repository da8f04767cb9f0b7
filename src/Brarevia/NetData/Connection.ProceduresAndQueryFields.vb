' Builds driver-specific SQL for stored procedures and for single-value table lookups on the
' Connection, then runs it. Creating, deleting and listing procedures each fill a ListDictionary
' of named values and substitute them into templates read from _driver. The result is then either
' executed or read as a table of names. Creating and deleting throw when
' Supports(SupportsEnum.Procedures) is false, and listing throws when the driver's listing
' template is empty; ProcedureExist calls ProceduresList, so it can throw the same way. The
' QueryField overloads fill in empty WHERE and ORDER BY text, a per-type default and a NoLock
' flag, then hand off to a six-argument form. That form builds the query with BuildFieldSql, runs
' it through ExecuteSQLScalar and converts the scalar, replacing DBNull with the default.
Imports System.Collections.Specialized
Imports About

Namespace Brarevia.NetData

	Partial Public NotInheritable Class Connection
		Implements IDisposable

#Region " SQL helper methods "


#Region " Procedures "

    ''' <summary>
    ''' Builds a procedure-creation statement in three template passes and runs it with
    ''' ExecuteSqlCommand(cSQL, True), returning that call's Boolean. The header comes from
    ''' ProcedureCreateQuery, an optional block from ProcedureCreateParameters and the body from
    ''' ProcedureCreateBody, and each later part is joined on with one space. When procedures are
    ''' unsupported, the method throws instead of returning False.
    ''' </summary>
    Public Function ProcedureCreate(ByVal ProcName As String, ByVal ProcParameters As String, ByVal SQLText As String) As Boolean
      'if procedures are supported
      If Supports(SupportsEnum.Procedures) Then

        'build list of params
        Dim lstFields As New ListDictionary
        ' ListDictionary.Add throws ArgumentException on a key that is already present, so each
        ' name is added once. The same list object goes to all three template calls, so what it
        ' holds at each call decides what that template can use.
        lstFields.Add("PROCEDURENAME", ProcName)
        lstFields.Add("PROCEDUREPARAMS", ProcParameters)

        'build statement
        Dim cSQL As String = ApplyParameterList(_driver.ProcedureCreateQuery, lstFields)

        ' This result may be empty; the block below appends it only when it has text.
        Dim cSchema As String = ApplyOptionalParameters(_driver.ProcedureCreateParameters, lstFields)

        If cSchema.Length > 0 Then
          ' Wraps the block unless it already starts with BEGIN or ends with a space and END, and
          ' both checks are case-sensitive. Example: 'DECLARE @x INT' becomes ' BEGIN DECLARE @x
          ' INT END', while 'BEGIN SET @x = 1 END' is appended after one space. A block that only
          ' starts with BEGIN, or only ends with ' END', is also left unwrapped.
          If Not (cSchema.StartsWith("BEGIN") Or cSchema.EndsWith(" END")) Then
            cSQL &= " BEGIN " & cSchema & " END"
          Else
            cSQL &= " " & cSchema
          End If
        End If

        'Remove sqlserver special combination
        Dim cTempSQL As String = SQLText
        ' Flattens the body onto one line by turning each tab, line feed and carriage return into
        ' one space. A CR LF pair therefore leaves two spaces: 'SELECT 1' CR LF 'FROM t' becomes
        ' 'SELECT 1  FROM t'. Other whitespace and the text itself pass through unchanged.
        cTempSQL = cTempSQL.Replace(Chr(9), " "c)
        cTempSQL = cTempSQL.Replace(vbTab, " ")
        cTempSQL = cTempSQL.Replace(ControlChars.Lf, " "c)
        cTempSQL = cTempSQL.Replace(ControlChars.Cr, " "c)

        ' PAS_SQLTEXT is added only after the ProcedureCreateQuery and ProcedureCreateParameters templates have been
        ' applied, so only the ProcedureCreateBody template receives the procedure body. Moving this Add
        ' above those calls would hand the body to the earlier templates as well.
        lstFields.Add("PAS_SQLTEXT", cTempSQL)

        ' The body template sees PAS_SQLTEXT together with PROCEDURENAME and PROCEDUREPARAMS,
        ' which are still in the list.
        cSQL &= " " & ApplyParameters(_driver.ProcedureCreateBody, lstFields)

        'execute statement
        Return ExecuteSqlCommand(cSQL, True)

      Else
        ' A missing feature surfaces as a plain Exception, not a False return, so callers must be
        ' ready to catch it.
        Throw New Exception("This connection does not support procedures")
      End If
    End Function

    ''' <summary>
    ''' Drops ProcName through the ProcedureDeleteQuery template. Only PROCEDURENAME is available to that
    ''' template.
    ''' </summary>
    Public Function ProcedureDelete(ByVal ProcName As String) As Boolean
      'if procedures supported
      If Supports(SupportsEnum.Procedures) Then

        'build list of params
        Dim lstFields As New ListDictionary
        lstFields.Add("PROCEDURENAME", ProcName)

        'build statement
        Dim cSQL As String = ApplyParameterList(_driver.ProcedureDeleteQuery, lstFields)

        'execute statement
        Return ExecuteSqlCommand(cSQL, True)

      Else
        ' As in ProcedureCreate, a missing feature raises an exception, so a False return only
        ' ever comes from ExecuteSqlCommand.
        Throw New Exception("This connection does not support procedures")
      End If
    End Function

    ''' <summary>
    ''' True when IndexOfIgnoreCase returns any index other than -1 for the name in
    ''' ProceduresList(). Each call runs a fresh listing, and because ProceduresList throws when the
    ''' driver has no listing template, this can throw rather than return False.
    ''' </summary>
    Public Function ProcedureExist(ByVal ProcedureName As String) As Boolean
      Return Not (DataShared.IndexOfIgnoreCase(Me.ProceduresList(), ProcedureName) = -1)
    End Function

    ''' <summary>
    ''' Same test scoped by SchemaName, which ProceduresList splits into database and owner values
    ''' before building the listing.
    ''' </summary>
    Public Function ProcedureExist(ByVal ProcedureName As String, ByVal SchemaName As String) As Boolean
      Return Not (DataShared.IndexOfIgnoreCase(Me.ProceduresList(SchemaName), ProcedureName) = -1)
    End Function

    ''' <summary>
    ''' Lists with no schema qualifier by passing String.Empty as SchemaName.
    ''' </summary>
    Public Function ProceduresList() As String()
      Return Me.ProceduresList(String.Empty)
    End Function

    ''' <summary>
    ''' Lists procedure names through the ProceduresListQuery template. An empty template means listing is
    ''' unsupported, and the method throws instead of returning an empty array.
    ''' </summary>
    Public Function ProceduresList(ByVal SchemaName As String) As String()
      ' Declared outside the Try so the Finally block can dispose whichever of them was created,
      ' even when a later step throws.
      Dim cmdProcedures As Command = Nothing
      Dim dbProcedures As System.Data.DataTable = Nothing

      Dim cDatabase As String = String.Empty
      Dim cOwner As String = String.Empty
      ' Starts as an empty array; on both listing paths GetColumnValues replaces it before it is
      ' returned.
      Dim aReturn As String() = {}

      Dim cNameColumn As String = String.Empty
      Dim cCatalogColumn As String = String.Empty
      Dim cSQL As String = String.Empty

      Try
        cSQL = _driver.ProceduresListQuery

        If cSQL.Length > 0 Then

          'there are parameters
          '-------------------------------------------------------------------------
          'Splits a database qualified object name into database and owner
          '-------------------------------------------------------------------------
          ParseTwoPartName(SchemaName, cDatabase, cOwner)

          'build list of params
          Dim lstFields As New ListDictionary

          ' These two values are the only named values the listing template or the schema
          ' parameter text can use.
          lstFields.Add("PROCEDUREDATABASE", cDatabase)
          lstFields.Add("PROCEDUREOWNER", cOwner)

          ' ProceduresNameColumn and ProceduresCatalogColumn are read only after the template check. They go with cOwner
          ' to GetColumnValues on both paths.
          cNameColumn = _driver.ProceduresNameColumn
          cCatalogColumn = _driver.ProceduresCatalogColumn

          ' A leading # selects a schema-collection lookup through OpenSchemaTable instead of a
          ' SQL query run through CreateCommand.
          If cSQL.StartsWith("#") Then


            ' The text after # must hold two parts separated by ||. Example: '#X||Y' gives
            ' Substring(1) = 'X||Y', and Split gives {'X', 'Y'}. Without a ||, the split has one
            ' element, and reading arSplitSQL(1) below throws IndexOutOfRangeException.
            Dim arSplitSQL() As String = Split(cSQL.Substring(1), "||")

            ' Starts as an empty Object array. It is passed to ParseRecord and then, as it stands
            ' after that call, to OpenSchemaTable together with the part before ||.
            Dim oValues(-1) As Object

            ' The part after || is filled in with ReplaceNamedValues, while the SQL path below
            ' uses ApplyParameterList, so the two template forms are expanded by different
            ' helpers.
            Dim cSQLParams As String = ReplaceNamedValues(arSplitSQL(1), lstFields)
            ParseRecord(cSQLParams, oValues)


            dbProcedures = OpenSchemaTable(arSplitSQL(0), oValues)

            ' Both paths end in the same GetColumnValues call with cOwner and the driver's name
            ' and catalog columns, so a change to these arguments has to be made in both places.
            aReturn = GetColumnValues(dbProcedures, cOwner, cNameColumn, cCatalogColumn, Nothing)
          Else
            'build statement
            cSQL = ApplyParameterList(cSQL, lstFields)


            'execute command
            cmdProcedures = CreateCommand(cSQL, True)

            'fill table
            dbProcedures = Me.DataTable(cmdProcedures)

            aReturn = GetColumnValues(dbProcedures, cOwner, cNameColumn, cCatalogColumn, Nothing)
          End If

          'return values
          Return aReturn
        Else
          ' The message speaks of schema, but it is raised whenever ProceduresListQuery is empty.
          Throw New Exception("This connection does not support schema")
        End If

      Finally
        ' For a normal return, this runs after aReturn has been computed, so the names are already
        ' extracted before the table is disposed. It also runs when any step throws, and it
        ' releases the table before the command.
        If Not dbProcedures Is Nothing Then
          dbProcedures.Dispose()
          dbProcedures = Nothing
        End If

        If Not cmdProcedures Is Nothing Then
          cmdProcedures.Dispose()
          cmdProcedures = Nothing
        End If
      End Try

    End Function

#End Region

#Region " Querying table for record "

		''' <summary>
		''' The Boolean overloads pass String.Empty for omitted WHERE and ORDER BY text, False as
		''' the default and False for NoLock. Unlike the Date and numeric families, the
		''' five-argument form here takes only DefaultValue. So QueryFieldBoolean(t, f, w, o, True)
		''' sets DefaultValue to True and leaves NoLock False, and using NoLock with ORDER BY text
		''' needs the six-argument form.
		''' </summary>
		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String) As Boolean
			Return Me.QueryFieldBoolean(sTable, sFieldSQL, String.Empty, String.Empty, False, False)
		End Function

		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Boolean
			Return Me.QueryFieldBoolean(sTable, sFieldSQL, sWhereSQL, String.Empty, False, False)
		End Function

		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Boolean
			Return Me.QueryFieldBoolean(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, False, False)
		End Function

		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																			ByVal sOrderBySQL As String, ByVal DefaultValue As Boolean) As Boolean
			Return Me.QueryFieldBoolean(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Boolean
			Return Me.QueryFieldBoolean(sTable, sFieldSQL, String.Empty, String.Empty, False, NoLock)
		End Function

		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String,
																												ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Boolean
			Return Me.QueryFieldBoolean(sTable, sFieldSQL, sWhereSQL, String.Empty, False, NoLock)
		End Function

		''' <summary>
		''' Only a DBNull result selects DefaultValue. IsDBNull is False for Nothing, so a Nothing
		''' result goes on to CBool, which yields False. CBool treats 0 as False and any other
		''' number, such as 5, as True, accepts 'True' or 'False' text, and throws
		''' InvalidCastException for text it cannot read.
		''' </summary>
		Public Function QueryFieldBoolean(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												ByVal sOrderBySQL As String, ByVal DefaultValue As Boolean, ByVal NoLock As Boolean) As Boolean
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CBool(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' Omitted defaults are Date.MinValue. Both a five-argument DefaultValue form and a
		''' five-argument NoLock form exist, chosen by whether the last argument is a Date or a
		''' Boolean.
		''' </summary>
		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, String.Empty, String.Empty, Date.MinValue, False)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, sWhereSQL, String.Empty, Date.MinValue, False)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Date.MinValue, False)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																			ByVal sOrderBySQL As String, ByVal DefaultValue As Date) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, String.Empty, String.Empty, Date.MinValue, NoLock)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String,
																												 ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, sWhereSQL, String.Empty, Date.MinValue, NoLock)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												 ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Date
			Return Me.QueryFieldDate(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Date.MinValue, NoLock)
		End Function

		Public Function QueryFieldDate(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String,
																		ByVal DefaultValue As Date, ByVal NoLock As Boolean) As Date
			' CDate returns a Date scalar unchanged and parses text with the current culture, so
			' the same string can give different dates on differently configured machines.
			' Unreadable text throws InvalidCastException, and only DBNull selects DefaultValue.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CDate(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' Omitted defaults are Decimal.Zero; a Boolean last argument selects NoLock, while a
		''' Decimal selects DefaultValue.
		''' </summary>
		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, String.Empty, String.Empty, Decimal.Zero, False)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, sWhereSQL, String.Empty, Decimal.Zero, False)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String,
																ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Decimal.Zero, False)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																											ByVal sOrderBySQL As String, ByVal DefaultValue As Decimal) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, String.Empty, String.Empty, Decimal.Zero, NoLock)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, sWhereSQL, String.Empty, Decimal.Zero, NoLock)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																											ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Decimal
			Return Me.QueryFieldDecimal(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Decimal.Zero, NoLock)
		End Function

		Public Function QueryFieldDecimal(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																											ByVal sOrderBySQL As String, ByVal DefaultValue As Decimal, ByVal NoLock As Boolean) As Decimal
			' CDec converts integer and floating scalars and parses text with the current culture.
			' A Double outside Decimal's range throws OverflowException.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CDec(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' Omitted defaults are 0.0#; the overload shapes match the Decimal family.
		''' </summary>
		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, String.Empty, String.Empty, 0.0#, False)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, sWhereSQL, String.Empty, 0.0#, False)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0.0#, False)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String,
																			ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As Double) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, String.Empty, String.Empty, 0.0#, NoLock)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, sWhereSQL, String.Empty, 0.0#, NoLock)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Double
			Return Me.QueryFieldDouble(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0.0#, NoLock)
		End Function

		Public Function QueryFieldDouble(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												ByVal sOrderBySQL As String, ByVal DefaultValue As Double, ByVal NoLock As Boolean) As Double
			' CDbl turns a Decimal scalar into the nearest Double, so a stored 0.1 comes back as a
			' binary approximation rather than an exact value.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CDbl(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' Only five Guid overloads appear here, and only the six-argument form takes NoLock. The
		''' others pass False for it and Guid.Empty as the default.
		''' </summary>
		Public Function QueryFieldGuid(ByVal sTable As String, ByVal sFieldSQL As String) As Guid
			Return Me.QueryFieldGuid(sTable, sFieldSQL, String.Empty, String.Empty, Guid.Empty, False)
		End Function

		Public Function QueryFieldGuid(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Guid
			Return Me.QueryFieldGuid(sTable, sFieldSQL, sWhereSQL, String.Empty, Guid.Empty, False)
		End Function

		Public Function QueryFieldGuid(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																		 ByVal sOrderBySQL As String) As Guid
			Return Me.QueryFieldGuid(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Guid.Empty, False)
		End Function

		Public Function QueryFieldGuid(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																		 ByVal sOrderBySQL As String, ByVal DefaultValue As Guid) As Guid
			Return Me.QueryFieldGuid(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldGuid(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																		 ByVal sOrderBySQL As String, ByVal DefaultValue As Guid, ByVal NoLock As Boolean) As Guid
			' Accepts three scalar shapes. A Guid is returned as is, and a String is parsed by the
			' Guid constructor, which throws FormatException on bad text. A Byte() must hold
			' exactly 16 bytes, or the constructor throws ArgumentException; that constructor also
			' reads the first three groups little-endian, so the text form is not the bytes read
			' left to right. Any other type, such as an Integer, raises InvalidCastException with
			' the value in its message.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				If TypeOf oReturn Is System.Guid Then
					Return CType(oReturn, System.Guid)
				ElseIf TypeOf oReturn Is String Then
					Return New Guid(CStr(oReturn))
				ElseIf TypeOf oReturn Is System.Byte() Then
					Return New Guid(CType(oReturn, Byte()))
				Else
					Throw New InvalidCastException("Only string and Byte() are supported " & oReturn.ToString)
				End If
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' Omitted defaults are 0; a Boolean last argument selects NoLock, while an Int32 selects
		''' DefaultValue.
		''' </summary>
		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, String.Empty, String.Empty, 0, False)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String,
																			ByVal sWhereSQL As String) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, sWhereSQL, String.Empty, 0, False)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String,
																			ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0, False)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String,
																			ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As Int32) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, String.Empty, String.Empty, 0, NoLock)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String,
																												ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, sWhereSQL, String.Empty, 0, NoLock)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Integer
			Return Me.QueryFieldInteger(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0, NoLock)
		End Function

		Public Function QueryFieldInteger(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												ByVal sOrderBySQL As String, ByVal DefaultValue As Int32, ByVal NoLock As Boolean) As Integer
			' CInt rounds .5 fractions to the even neighbour, so 2.5 gives 2 and 3.5 gives 4. A
			' value outside Int32, such as a bigint of 3000000000, throws OverflowException;
			' QueryFieldLong takes such values.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CInt(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' Omitted defaults are 0L; the overload shapes match the Integer family.
		''' </summary>
		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, String.Empty, String.Empty, 0L, False)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, sWhereSQL, String.Empty, 0L, False)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String,
																	 ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0L, False)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												ByVal sOrderBySQL As String, ByVal DefaultValue As Int64) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, String.Empty, String.Empty, 0L, NoLock)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String,
																												 ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, sWhereSQL, String.Empty, 0L, NoLock)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												 ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Long
			Return Me.QueryFieldLong(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0L, NoLock)
		End Function

		Public Function QueryFieldLong(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												 ByVal sOrderBySQL As String, ByVal DefaultValue As Int64, ByVal NoLock As Boolean) As Long
			' CLng rounds half to even like CInt but covers the Int64 range, so 3000000000
			' converts without overflow.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CLng(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' With the default left as Nothing, a DBNull result comes back as Nothing.
		''' </summary>
		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, String.Empty, String.Empty, Nothing, False)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, sWhereSQL, String.Empty, Nothing, False)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String,
																		 ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Nothing, False)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String,
																		ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As Object) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, String.Empty, String.Empty, Nothing, NoLock)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, sWhereSQL, String.Empty, Nothing, NoLock)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																		 ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Object
			Return Me.QueryFieldObject(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, Nothing, NoLock)
		End Function

		Public Function QueryFieldObject(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																		 ByVal sOrderBySQL As String, ByVal DefaultValue As Object, ByVal NoLock As Boolean) As Object

			' Returns the scalar with whatever type ExecuteSQLScalar produced; the only
			' substitution is DefaultValue for DBNull.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return oReturn
			Else
				Return DefaultValue
			End If

		End Function


		''' <summary>
		''' Omitted defaults are 0S; a Boolean last argument selects NoLock, while an Int16 selects
		''' DefaultValue.
		''' </summary>
		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, String.Empty, String.Empty, 0S, False)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, sWhereSQL, String.Empty, 0S, False)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String,
																		ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0S, False)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String,
																		ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal DefaultValue As Int16) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, String.Empty, String.Empty, 0S, NoLock)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String,
																											ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, sWhereSQL, String.Empty, 0S, NoLock)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String,
																											ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Short
			Return Me.QueryFieldShort(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0S, NoLock)
		End Function

		Public Function QueryFieldShort(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																											ByVal sOrderBySQL As String, ByVal DefaultValue As Int16, ByVal NoLock As Boolean) As Short
			' CShort rounds half to even and throws OverflowException outside -32768 to 32767, so
			' a stored 40000 fails.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CShort(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' This overload and the next one reach the six-argument form through the four-argument
		''' overload, which then supplies 0.0F and NoLock False.
		''' </summary>
		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, String.Empty, String.Empty)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String,
																		 ByVal sWhereSQL As String) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, sWhereSQL, String.Empty)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String,
																			ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0.0F, False)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																																								ByVal sOrderBySQL As String, ByVal DefaultValue As Single) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, String.Empty, String.Empty, 0.0F, NoLock)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String,
																												 ByVal sWhereSQL As String, ByVal NoLock As Boolean) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, sWhereSQL, String.Empty, 0.0F, NoLock)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String,
																												 ByVal sWhereSQL As String, ByVal sOrderBySQL As String, ByVal NoLock As Boolean) As Single
			Return Me.QueryFieldSingle(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, 0.0F, NoLock)
		End Function

		Public Function QueryFieldSingle(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																												 ByVal sOrderBySQL As String, ByVal DefaultValue As Single, ByVal NoLock As Boolean) As Single
			' CSng keeps about seven significant digits, so a stored 123456789 comes back as
			' 123456792.
			Dim oReturn As Object = Me.ExecuteSQLScalar(BuildFieldSql(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, NoLock))
			If Not IsDBNull(oReturn) Then
				Return CSng(oReturn)
			Else
				Return DefaultValue
			End If
		End Function


		''' <summary>
		''' The String overloads pass String.Empty as the default and for omitted WHERE or ORDER BY
		''' text, and False for NoLock unless it is given.
		''' </summary>
		Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String) As String
			Return Me.QueryFieldString(sTable, sFieldSQL, String.Empty, String.Empty, String.Empty, False)
		End Function

		Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String,
																														ByVal sWhereSQL As String) As String
			Return Me.QueryFieldString(sTable, sFieldSQL, sWhereSQL, String.Empty, String.Empty, False)
		End Function

		Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String,
																		 ByVal sWhereSQL As String, ByVal sOrderBySQL As String) As String
			Return Me.QueryFieldString(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, String.Empty, False)
		End Function

		Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String, ByVal sWhereSQL As String,
																																								ByVal sOrderBySQL As String, ByVal DefaultValue As String) As String
			Return Me.QueryFieldString(sTable, sFieldSQL, sWhereSQL, sOrderBySQL, DefaultValue, False)
		End Function

		''' <summary>
		''' Same as the two-argument form except that NoLock is passed through.
		''' </summary>
		Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String, ByVal NoLock As Boolean) As String
			Return Me.QueryFieldString(sTable, sFieldSQL, String.Empty, String.Empty, String.Empty, NoLock)
		End Function

		Public Function QueryFieldString(ByVal sTable As String, ByVal sFieldSQL As String,
																												ByVal sWhereSQL As String, ByVal NoLock As Boolean) As String
			Return Me.QueryFieldString(sTable, sFieldSQL, sWhereSQL, String.Empty, String.Empty, NoLock)
		End Function


#End Region

#End Region

  End Class

End Namespace
