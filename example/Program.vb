' Lists the drivers, loads Firebird, prints each SQL function builder's text for it and one SELECT.
Module Program

    Sub Main()
        ' Leaving the Using block calls Dispose, which releases the connection and raises
        ' ConnectionClosed only if it was still open.
        Using c As New Connection()
            For Each oDriver As DataDriver In c.DriversList()
                Console.WriteLine("Driver: " & oDriver.DriverName & " (" & oDriver.ProviderName & ")")
            Next
            ' The builder calls below run after this load, so each text they return is produced
            ' with Firebird selected.
            c.DriverInit("Firebird")
            Console.WriteLine("Loaded: " & c.DriverName & ", parameter char " & c.ParameterChar)
            ' Column 0 holds the builder's name and column 1 the text it returned, one row per
            ' builder.
            Dim builders As String(,) = {
                {"SqlAbs", c.SqlAbs("PRICE")}, {"SqlCast", c.SqlCast("PRICE", DataTypeEnum.dtInteger)},
                {"SqlConcatenate", c.SqlConcatenate("NAME", "SURNAME")}, {"SqlDay", c.SqlDay("BORN")},
                {"SqlHour", c.SqlHour("BORN")}, {"SqlIfNull", c.SqlIfNull("PRICE", DataTypeEnum.dtDouble)},
                {"SqlIif", c.SqlIif("PRICE > 0", "PRICE", "COST")}, {"SqlInstr", c.SqlInstr("NAME", "SURNAME")},
                {"SqlLcase", c.SqlLcase("NAME")}, {"SqlLeft", c.SqlLeft("NAME", 3)}, {"SqlLen", c.SqlLen("NAME")},
                {"SqlMid", c.SqlMid("NAME", 2, 3)}, {"SqlMinute", c.SqlMinute("BORN")}, {"SqlMonth", c.SqlMonth("BORN")},
                {"SqlNoLock", c.SqlNoLock("ORDERS")}, {"SqlReplace", c.SqlReplace("NAME", "SURNAME", "CODE")},
                {"SqlRight", c.SqlRight("NAME", 3)}, {"SqlSecond", c.SqlSecond("BORN")}, {"SqlTrim", c.SqlTrim("NAME")},
                {"SqlTrimLeft", c.SqlTrimLeft("NAME")}, {"SqlTrimRight", c.SqlTrimRight("NAME")},
                {"SqlUcase", c.SqlUcase("NAME")}, {"SqlWeek", c.SqlWeek("BORN")}, {"SqlYear", c.SqlYear("BORN")}}
            ' GetLength(0) is the row count, 24 here, so i runs from 0 to 23.
            For i As Integer = 0 To builders.GetLength(0) - 1
                Console.WriteLine(builders(i, 0) & ": " & builders(i, 1))
            Next
            Dim oSelect As New SQLSelect(c)
            oSelect.AddField("O.ID")
            oSelect.AddField("C.NAME")
            ' The O and C aliases defined here are the ones used by the fields, the join
            ' condition, Where and the ORDER BY field.
            oSelect.Tables.Add("ORDERS AS O", "CUSTOMERS AS C", JoinTypeEnum.InnerJoin, "O.CUST = C.ID")
            oSelect.Where = "O.ID > 1"
            oSelect.AddFieldOrderBy("C.NAME")
            Console.WriteLine("SQLSelect: " & oSelect.SQL())
        End Using
    End Sub

End Module
