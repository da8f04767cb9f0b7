''' <summary>
''' Checks that a Firebird connection with no database answers its table and database jobs in set
''' ways. IsAccessLinkedTable gives False, and TableCreate fails with a message naming the table in
''' parentheses. DatabasesList, DatabaseChangePassword and SetDatabaseOption throw, and the
''' DatabasesList message says the driver does not define it.
''' </summary>
Public Class DatabaseObjectTests

    <Fact>
    Public Sub TableJobsAnsweredWithoutTheDatabase()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.False(oConnection.IsAccessLinkedTable("BOOKS"))
            Dim oError = Assert.Throws(Of Exception)(Function() oConnection.TableCreate("BOOKS", New Fields()))
            Assert.Contains("(BOOKS)", oError.Message)
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseJobsFirebirdDoesNotOffer()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Contains("not defined by Driver", Assert.Throws(Of Exception)(Function() oConnection.DatabasesList()).Message)
            Assert.Throws(Of Exception)(Function() oConnection.DatabaseChangePassword("secret"))
            Assert.Throws(Of ArgumentException)(Function() oConnection.SetDatabaseOption("NOCOUNT"))
        End Using
    End Sub

End Class
