''' <summary>
''' Checks the objects Connection builds without a database, on a connection given the Firebird
''' driver by DriverInit but never opened. These are commands with their text, type and parameters,
''' data adapters and command builders around a command, and the answers of the counter and
''' file-extension helpers. Each test makes its own Connection in a Using block, so no state passes
''' between tests. The counter test shows that, with no database open, the identity helpers give 1
''' while CounterValue throws.
''' </summary>
Public Class CommandTests

    <Fact>
    Public Sub CommandCarriesTextTypeAndParameters()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Using oCommand As Command = oConnection.Command("SELECT NAME FROM BOOKS WHERE ID = @ID")
                Assert.Equal("SELECT NAME FROM BOOKS WHERE ID = @ID", oCommand.CommandText)
                Assert.Equal(CommandType.Text, oCommand.CommandType)
                ' The arguments run name, direction, type, value and, optionally, size; @ID gets
                ' the value 7 and no size.
                oCommand.Parameters.Add("@ID", ParameterDirection.Input, DbType.Int32, 7)
                oCommand.Parameters.Add("@NAME", ParameterDirection.Output, DbType.String, Nothing, 40)
                Assert.Equal(2, oCommand.Parameters.Count)
                Dim oParameter As Parameter = oCommand.Parameters("@NAME")
                Assert.Equal(DbType.String, oParameter.DbType)
                Assert.Equal(ParameterDirection.Output, oParameter.Direction)
                Assert.Equal(40, oParameter.Size)
                Assert.Equal(7, oCommand.Parameters(0).Value)
                ' Lookup by name and lookup by position return the very same Parameter object.
                Assert.Same(oCommand.Parameters.Parameter("@ID"), oCommand.Parameters.Parameter(0))
                ' Once @ID, at position 0, is removed, @NAME moves from position 1 to position 0.
                oCommand.Parameters.Remove("@ID")
                Assert.Equal("@NAME", oCommand.Parameters(0).Name)
            End Using
            Assert.Equal(CommandType.StoredProcedure, oConnection.Command("BOOK_ADD", CommandType.StoredProcedure).CommandType)
        End Using
    End Sub

    <Fact>
    Public Sub DataAdapterAndCommandBuilderUseTheCommand()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Using oCommand As Command = oConnection.Command("SELECT * FROM BOOKS")
                Dim oAdapter = oConnection.DataAdapter(oCommand)
                Assert.Equal("SELECT * FROM BOOKS", oAdapter.SelectCommand.CommandText)
                Dim oBuilder = oConnection.CommandBuilder(oAdapter)
                Assert.Same(oAdapter, oBuilder.DataAdapter)
            End Using
            Assert.Throws(Of Exception)(Function() oConnection.DataAdapter(Nothing))
            Assert.Equal("Command not defined.", Assert.Throws(Of Exception)(Function() oConnection.DataReader(Nothing)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub CounterValueIdentityGivesOneWhenTheQueryFails()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Equal(1, oConnection.CounterValueIdentity("BOOKS", "ID"))
            Assert.Equal(1L, oConnection.CounterValueIdentityLong("BOOKS", "ID"))
            Assert.Throws(Of InvalidOperationException)(Function() oConnection.CounterValue("BOOKS", "ID"))
        End Using
    End Sub

    <Fact>
    Public Sub FileExtensionIsFirebirds()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.Equal("fdb", oConnection.FileExtension())
        End Using
    End Sub

End Class
