' Lists the drivers, loads Firebird and prints a few SQL texts the library builds for it.
Module Program

    Sub Main()
        Using oConnection As New Connection()
            For Each oDriver As DataDriver In oConnection.DriversList()
                Console.WriteLine("Driver: " & oDriver.DriverName & " (" & oDriver.ProviderName & ")")
            Next
            oConnection.DriverInit("Firebird")
            Console.WriteLine("Loaded: " & oConnection.DriverName & ", parameter char " & oConnection.ParameterChar)
            Console.WriteLine("SqlAbs: " & oConnection.SqlAbs("PRICE"))
            Console.WriteLine("SqlYear: " & oConnection.SqlYear("BORN"))
            Console.WriteLine("SqlConcatenate: " & oConnection.SqlConcatenate("NAME", "SURNAME"))
        End Using
    End Sub

End Module
