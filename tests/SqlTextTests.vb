''' <summary>
''' Checks the text helpers of a Firebird connection. FormatSQL and SQLParse upper-case names and
''' keywords, and SqlValue turns a value and a data type into a SQL literal, including each type's
''' null form.
''' </summary>
Public Class SqlTextTests

    <Fact>
    Public Sub FormatSQLAndSQLParseUpperCaseNamesForFirebird()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Equal("ORDERS", oConnection.FormatSQL("orders"))
            ' Quoted text such as 'Smith' keeps its case, while everything outside the quotes is
            ' upper-cased.
            Assert.Equal("SELECT ID FROM ORDERS WHERE NAME = 'Smith'", oConnection.SQLParse("select id from orders where name = 'Smith'"))
        End Using
    End Sub

    <Fact>
    Public Sub SQLParseKeepsQuotedTextAndVerbatimStatements()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            ' A doubled quote stays inside its literal, and an unclosed quote keeps the rest of
            ' the text exactly as written.
            Assert.Equal("SELECT 'it''s' AS X, 'rest as is", oConnection.SQLParse("select 'it''s' as x, 'rest as is"))
            ' A leading V marks the statement as verbatim: the V is removed and nothing is
            ' upper-cased.
            Assert.Equal("select id", oConnection.SQLParse("Vselect id"))
        End Using
    End Sub

    <Fact>
    Public Sub SqlValueQuotesTextWithQuotesDoubled()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Equal("'O''Brien'", oConnection.SqlValue("O'Brien", DataTypeEnum.dtText))
        End Using
    End Sub

    <Fact>
    Public Sub SqlValueFormatsEachTypeAndItsNull()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Equal("42", oConnection.SqlValue("42", DataTypeEnum.dtInteger))
            ' Line breaks are removed from memo text before it is quoted.
            Assert.Equal("'ab'", oConnection.SqlValue("a" & vbCrLf & "b", DataTypeEnum.dtMemo))
            ' Dates are written as quoted year-month-day text.
            Assert.Equal("'2024-01-02'", oConnection.SqlValue(New Date(2024, 1, 2), DataTypeEnum.dtDate))
            ' Nothing becomes 0 for numbers and booleans, DBNull becomes an empty literal for
            ' text, and Nothing becomes NULL for dates and times.
            Assert.Equal("0", oConnection.SqlValue(Nothing, DataTypeEnum.dtLong))
            Assert.Equal("0", oConnection.SqlValue(Nothing, DataTypeEnum.dtBoolean))
            Assert.Equal("''", oConnection.SqlValue(DBNull.Value, DataTypeEnum.dtText))
            Assert.Equal("NULL", oConnection.SqlValue(Nothing, DataTypeEnum.dtDate))
            Assert.Equal("NULL", oConnection.SqlValue(Nothing, DataTypeEnum.dtTime))
        End Using
    End Sub

    <Fact>
    Public Sub SqlWhereTakesAGuidValue()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            ' Only checks that SqlWhere accepts a Guid value without throwing; the returned text
            ' is not examined.
            Assert.Null(Record.Exception(Function() oConnection.SqlWhere("ID", DataTypeEnum.dtGuid, Guid.NewGuid())))
        End Using
    End Sub

End Class
