''' <summary>
''' Checks what DriverInit loads for the Firebird driver and what the connection then reports. This
''' covers the provider and its assembly, the default user, the parameter and quote characters,
''' upper-case conversion, the capability flags and the SQL fragments the builder methods write. It
''' also covers hiding drivers through the DriverListFilter event, a failed initialisation with an
''' unknown name, and the error raised by a commit when no transaction is pending.
''' </summary>
Public Class FirebirdConnectionTests

    <Fact>
    Public Sub DriverListFilterLeavesOutHiddenDrivers()
        Using oConnection As New Connection()
            ' The handler gets each driver with a ByRef Visible flag; setting the flag to False
            ' for every driver leaves the list empty.
            AddHandler oConnection.DriverListFilter, Sub(oDriver As DataDriver, ByRef Visible As Boolean) Visible = False
            Assert.Empty(oConnection.DriversList())
        End Using
    End Sub

    <Fact>
    Public Sub DriverInitLoadsFirebirdSettings()
        Using oConnection As New Connection()
            ' The driver name is matched regardless of case: lowercase firebird still sets up the
            ' Firebird driver.
            Assert.True(oConnection.DriverInit("firebird", True))
            Assert.Equal("FirebirdSql.Data.FirebirdClient", oConnection.ProviderName)
            Assert.Equal("FirebirdSql.Data.FirebirdClient", oConnection.DriverAssembly.GetName().Name)
            Assert.True(oConnection.Unicode)
            Assert.Equal("SYSDBA", oConnection.UserName)
            Assert.Equal("@", oConnection.ParameterChar)
            ' Both quote characters are a double quote, so joining them gives a pair of double
            ' quotes.
            Assert.Equal("""""", oConnection.QuoteIdentifierLeft & oConnection.QuoteIdentifierRight)
            Assert.Equal(ConvertCaseEnum.Upper, oConnection.ConvertStringCase)
            ' With ConvertStringCase set to Upper, the database name is stored upper-cased, so
            ' employee.fdb becomes EMPLOYEE.FDB.
            oConnection.DatabaseName = "employee.fdb"
            Assert.Equal("EMPLOYEE.FDB", oConnection.DatabaseName)
            ' An unknown driver name throws and leaves DriverName empty, so the failed call also
            ' drops the Firebird driver set up earlier.
            Assert.ThrowsAny(Of Exception)(Function() oConnection.DriverInit("NoSuchDriver"))
            Assert.Equal(String.Empty, oConnection.DriverName)
        End Using
    End Sub

    <Fact>
    Public Sub FirebirdCapabilities()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.True(oConnection.Supports(SupportsEnum.Authentication))
            Assert.True(oConnection.Supports(SupportsEnum.Views))
            Assert.False(oConnection.Supports(SupportsEnum.Schemas))
            Assert.False(oConnection.Supports(SupportsEnum.DatabasePassword))
            Assert.False(oConnection.Supports(SupportsEnum.OpenMode))
            Assert.True(oConnection.Require(RequireEnum.ServerDNS))
            Assert.True(oConnection.Require(RequireEnum.DatabaseName))
            Assert.False(oConnection.Require(RequireEnum.SystemDatabase))
        End Using
    End Sub

    <Fact>
    Public Sub TransCommitWithoutTransactionThrows()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            oConnection.DatabaseName = "employee.fdb"
            ' A rollback with no transaction open does not throw and leaves TransactionPending
            ' False, whereas a commit throws TransactionNotActivated, which carries the
            ' upper-cased database name.
            oConnection.TransRollback()
            Assert.False(oConnection.TransactionPending)
            Dim oError = Assert.Throws(Of TransactionNotActivated)(Sub() oConnection.TransCommit())
            Assert.Equal("EMPLOYEE.FDB", oError.DatabaseName)
        End Using
    End Sub

    <Fact>
    Public Sub SupportClearPoolsForPooledDriversOnly()
        ' Shared method that needs no connection; an unknown driver name gives False rather than
        ' throwing.
        Assert.True(Connection.SupportClearPools("Firebird"))
        Assert.False(Connection.SupportClearPools("NoSuchDriver"))
    End Sub

    <Fact>
    Public Sub SqlBuildersWriteFirebirdSql()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Equal("ABS(PRICE)", oConnection.SqlAbs("PRICE"))
            ' dtDecimal is cast to DECIMAL(18,4).
            Assert.Equal("CAST(PRICE AS DECIMAL(18,4))", oConnection.SqlCast("PRICE", DataTypeEnum.dtDecimal))
            Assert.Equal("TITLE || ISBN || CODE", oConnection.SqlConcatenate("TITLE", "ISBN", "CODE"))
            ' The COALESCE fallback depends on the data type: 0 for an integer, an empty string
            ' literal for a Guid, or the third argument when one is given.
            Assert.Equal("COALESCE(PRICE, 0)", oConnection.SqlIfNull("PRICE", DataTypeEnum.dtInteger))
            Assert.Equal("COALESCE(CODE, '')", oConnection.SqlIfNull("CODE", DataTypeEnum.dtGuid))
            Assert.Equal("COALESCE(PRICE, COST)", oConnection.SqlIfNull("PRICE", DataTypeEnum.dtDouble, "COST"))
            ' SqlInstr takes the searched text first and the sought text second, and POSITION
            ' writes them the other way round.
            Assert.Equal("POSITION(ISBN IN TITLE)", oConnection.SqlInstr("TITLE", "ISBN"))
            Assert.Equal("SUBSTRING(TITLE FROM 2 FOR 3)", oConnection.SqlMid("TITLE", 2, 3))
            Assert.Equal("TRIM(TRAILING FROM TITLE)", oConnection.SqlTrimRight("TITLE"))
            Assert.Equal("EXTRACT(YEAR FROM BORN)", oConnection.SqlYear("BORN"))
            ' SqlNoLock returns the table name unchanged for this driver.
            Assert.Equal("ORDERS", oConnection.SqlNoLock("ORDERS"))
        End Using
    End Sub

End Class
