''' <summary>
''' Checks that the connection's driver list includes a driver whose name is Firebird.
''' </summary>
Public Class DriverTests

    <Fact>
    Public Sub DriversListNamesFirebird()
        Using oConnection As New Connection()
            Dim names = oConnection.DriversList().Select(Function(d) d.DriverName).ToArray()
            Assert.Contains("Firebird", names)
        End Using
    End Sub

End Class
