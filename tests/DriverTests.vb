Public Class DriverTests

    <Fact>
    Public Sub DriversListNamesFirebird()
        Using oConnection As New Connection()
            Dim names = oConnection.DriversList().Select(Function(d) d.DriverName).ToArray()
            Assert.Contains("Firebird", names)
        End Using
    End Sub

    <Fact>
    Public Sub DriverInitLoadsTheFirebirdProvider()
        Using oConnection As New Connection()
            Assert.True(oConnection.DriverInit("Firebird"))
            Assert.Equal("Firebird", oConnection.DriverName)
            Assert.Equal(ProviderTypeEnum.Firebird, oConnection.ProviderType)
        End Using
    End Sub

End Class
