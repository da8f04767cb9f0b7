''' <summary>
''' Exercises the shared data helpers. It checks how SqlWhereExpression writes a comparison with a
''' missing value and how the DataTable helpers build typed columns and set the sort, the filter and
''' the primary key. It also covers the type, date and recordset checks. Only tests that need a
''' connection make one, with the Firebird driver and no database.
''' </summary>
Public Class DataSharedTests

    <Fact>
    Public Sub SqlWhereExpressionTurnsAMissingValueIntoNullTests()
        ' A missing value, DBNull or Nothing, never becomes a literal: with = the expression is
        ' just IS NULL, and with <> it is IS NOT NULL.
        Assert.Equal("ID IS NULL", DataShared.SqlWhereExpression("ID", DataTypeEnum.dtInteger, DBNull.Value, "="))
        Assert.Equal("ID IS NOT NULL", DataShared.SqlWhereExpression("ID", DataTypeEnum.dtLong, Nothing, "<>"))
        Assert.Equal("D IS NULL", DataShared.SqlWhereExpression("D", DataTypeEnum.dtDate, Nothing, "=", False, True))
        ' Any other operator keeps the comparison with NULL but puts an IS NOT NULL guard before
        ' it; the two trailing flags do not change this, as the next case shows.
        Assert.Equal("(D IS NOT NULL) AND D > NULL", DataShared.SqlWhereExpression("D", DataTypeEnum.dtDate, Nothing, ">"))
        Assert.Equal("(D IS NOT NULL) AND D <= NULL", DataShared.SqlWhereExpression("D", DataTypeEnum.dtDate, Nothing, "<=", True, True))
        Assert.Equal("(T IS NOT NULL) AND T >= NULL", DataShared.SqlWhereExpression("T", DataTypeEnum.dtTime, DBNull.Value, ">=", False))
    End Sub

    <Fact>
    Public Sub DataTableCreateMakesTypedColumnsFromFields()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oFields As New Fields()
            oFields.Add(FieldsTests.NewField(oConnection, "Id", GetType(Long), 0))
            oFields.Add(FieldsTests.NewField(oConnection, "Name", GetType(String), 30))
            oFields.Add(FieldsTests.NewField(oConnection, "Note", GetType(String), 0))
            oFields.Add(FieldsTests.NewField(oConnection, "Data", GetType(Byte()), 0))
            oFields.Add(FieldsTests.NewField(oConnection, "At", GetType(TimeSpan), 0))
            Dim oTable As DataTable = DataShared.DataTableCreate("T", oFields)
            Assert.Equal("T", oTable.TableName)
            Assert.Equal(New Type() {GetType(Long), GetType(String), GetType(String), GetType(Byte()), GetType(TimeSpan)},
                         oTable.Columns.Cast(Of DataColumn).Select(Function(c) c.DataType).ToArray())
            ' The String field of size 30 gets MaxLength 30; size 0 leaves -1, the DataColumn
            ' default for no limit.
            Assert.Equal(30, oTable.Columns("Name").MaxLength)
            Assert.Equal(-1, oTable.Columns("Note").MaxLength)
        End Using
    End Sub

    <Fact>
    Public Sub DataTableSortFilterAndPrimaryKey()
        Dim oTable As DataTable = RecordsetTests.NewTable()
        DataShared.DataTableSetSort(oTable, "Id DESC")
        DataShared.DataTableSetFilter(oTable, "Id < 2")
        Assert.Equal("Id DESC", DataShared.DataTableGetSort(oTable))
        Assert.Equal("Id < 2", DataShared.DataTableGetFilter(oTable))
        ' Only one row of NewTable has an Id below 2.
        Assert.Equal(1, oTable.DefaultView.Count)
        DataShared.DataTableSetFilter(oTable, String.Empty)
        ' With the filter cleared the sort still holds, so the first row of the view has the
        ' largest Id, 2.
        Assert.Equal(2, oTable.DefaultView(0)("Id"))

        DataShared.DataTableSetPrimaryKey(oTable, "Id")
        Assert.Equal({oTable.Columns("Id")}, DataShared.DataTableGetPrimaryKey(oTable))
        ' A second call replaces the key, and the columns keep the order in which their names were
        ' given.
        DataShared.DataTableSetPrimaryKey(oTable, "Name", "Id")
        Assert.Equal({oTable.Columns("Name"), oTable.Columns("Id")}, DataShared.DataTableGetPrimaryKey(oTable))
    End Sub

    <Fact>
    Public Sub TypeDateAndRecordsetChecks()
        Assert.Equal(DataTypeEnum.dtTime, DataShared.GetDataType(GetType(TimeSpan)))
        Assert.Equal(DataTypeEnum.dtBinary, DataShared.GetDataType(GetType(Byte)))
        Assert.True(DataShared.IsMinValueDate(Date.MinValue))
        Assert.False(DataShared.IsMinValueDate(Date.Today))
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Assert.False(DataShared.IsValueMySqlDateTime(oConnection, Date.Today))
            Dim oRecordset As Recordset = oConnection.Recordset(RecordsetTests.NewTable())
            Assert.True(DataShared.RecValid(oRecordset))
            ' Dispose sets the recordset's state to Closed and drops its record, so it is no
            ' longer valid.
            oRecordset.Dispose()
            Assert.False(DataShared.RecValid(oRecordset))
            ' A recordset over a table with no rows is at EOF as soon as the constructor's
            ' MoveFirst has run.
            Assert.False(DataShared.RecValid(oConnection.Recordset(New DataTable())))
            Assert.False(DataShared.RecValid(Nothing))
        End Using
    End Sub

End Class
