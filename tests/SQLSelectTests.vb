''' <summary>
''' Checks the SELECT text that SQLSelect builds over a Firebird connection from fields, joined
''' tables, WHERE, GROUP BY with HAVING, and ORDER BY. It also checks the messages SQL throws when
''' the connection, the tables or the fields are missing.
''' </summary>
Public Class SQLSelectTests

    <Fact>
    Public Sub SQLBuildsSelectWithJoinWhereAndOrderBy()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oSelect As New SQLSelect(oConnection)
            oSelect.AddField("o.id")
            oSelect.AddField("c.name")
            ' Table names and their aliases are upper-cased, while field, join condition, WHERE
            ' and ORDER BY text stays as written.
            oSelect.Tables.Add("orders AS o", "customers AS c", JoinTypeEnum.InnerJoin, "o.cust = c.id")
            oSelect.Where = "o.id > 1"
            oSelect.AddFieldOrderBy("c.name")
            Assert.Equal("SELECT o.id, c.name FROM ORDERS AS O INNER JOIN CUSTOMERS AS C ON o.cust = c.id WHERE o.id > 1 ORDER BY c.name", oSelect.SQL())
        End Using
    End Sub

    <Fact>
    Public Sub SQLBracketsJoinChainsAndAddsGroupHavingDistinctUnion()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oSelect As New SQLSelect(oConnection)
            ' True marks the field as distinct, which gives SELECT DISTINCT.
            oSelect.AddField("orders.id", True)
            oSelect.Tables.Add("orders", "customers", JoinTypeEnum.InnerJoin, "orders.cust = customers.id")
            ' A second join from orders is chained after the first, which is wrapped in brackets,
            ' and its AND condition is split with each part bracketed.
            oSelect.Tables.Add("orders", "items", JoinTypeEnum.LeftJoin, "items.oid = orders.id AND items.qty > 0")
            oSelect.Having = "COUNT(*) > 1"
            ' Here the second argument True adds GROUP BY orders.id, the only selected field,
            ' ahead of HAVING.
            Assert.Equal("SELECT DISTINCT orders.id FROM (ORDERS INNER JOIN CUSTOMERS ON orders.cust = customers.id) LEFT JOIN ITEMS ON (items.oid = orders.id) AND (items.qty > 0) GROUP BY orders.id HAVING COUNT(*) > 1", oSelect.SQL(False, True))
            ' The first argument True prefixes the text with UNION ALL, and the DISTINCT no longer
            ' appears.
            Assert.StartsWith(" UNION ALL SELECT orders.id FROM (", oSelect.SQL(True))
        End Using
    End Sub

    <Fact>
    Public Sub SQLThrowsWithoutConnectionTablesOrFields()
        ' SQL checks the connection first, then the tables, then the fields; Fields is set to an
        ' empty string so that the last check is the one reached.
        Assert.Equal("SQLSelect has no connection: call Init first.", Assert.Throws(Of Exception)(Function() New SQLSelect().SQL()).Message)
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oSelect As New SQLSelect(oConnection)
            Assert.Equal("SQLSelect has no tables.", Assert.Throws(Of Exception)(Function() oSelect.SQL()).Message)
            oSelect.Tables.Add("orders")
            oSelect.Fields = String.Empty
            Assert.Equal("SQLSelect has no fields.", Assert.Throws(Of Exception)(Function() oSelect.SQL()).Message)
        End Using
    End Sub

End Class
