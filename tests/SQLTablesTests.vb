''' <summary>
''' Checks that SQLTables keeps plain tables and joins in the order they were added and returns the
''' join it adds. It also checks that TableAliasPrefix applies only to tables added after it is set,
''' and that Remove and Clear work.
''' </summary>
Public Class SQLTablesTests

    <Fact>
    Public Sub SQLTablesKeepTheirTablesAndJoinsInOrder()
        Dim oTables As SQLTables = New SQLSelect().Tables
        oTables.Add("Orders")
        Dim oJoin As SQLTable = oTables.Add("Customers", "Orders", JoinTypeEnum.LeftJoin, "CustomerId")
        oTables.TableAliasPrefix = " ALIAS "
        oTables.Add("Orders")
        Assert.Equal(3, oTables.Count)
        Assert.Same(oJoin, oTables(1))
        Assert.Equal(JoinTypeEnum.LeftJoin, oJoin.JoinType)
        Assert.Equal(" ALIAS ", oTables(2).TableAliasPrefix())
        Assert.NotEqual(" ALIAS ", oTables(0).TableAliasPrefix())

        oTables.Remove(0)
        Assert.Equal("Customers", oTables(0).TableName)
        oTables.Clear()
        Assert.Equal(0, oTables.Count)
    End Sub

End Class
