''' <summary>
''' Builds recordsets over an in-memory DataTable and checks reading by name and index, navigation,
''' and copying rows into FieldsValues. NewTable is shared with FieldsTests as its source of row
''' values.
''' </summary>
Public Class RecordsetTests

    ''' <summary>
    ''' Two columns, Id and Name, with rows (1, "a") and (2, "b"); the assertions in both test
    ''' classes depend on these exact values.
    ''' </summary>
    Friend Shared Function NewTable() As DataTable
        Dim oTable As New DataTable()
        oTable.Columns.Add("Id", GetType(Integer))
        oTable.Columns.Add("Name", GetType(String))
        oTable.Rows.Add(1, "a")
        oTable.Rows.Add(2, "b")
        Return oTable
    End Function

    <Fact>
    Public Sub RecordsetFromDataTableReadsRowsByNameAndIndex()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Using oRecordset As Recordset = oConnection.Recordset(NewTable())
                Assert.Equal(2, oRecordset.RecordCount)
                ' Column names match regardless of case, and index 1 is the Name column.
                Assert.Equal(1, oRecordset.GetInteger("ID"))
                oRecordset.MoveNext()
                Assert.Equal("b", oRecordset(1))
                Assert.Equal(2L, oRecordset.GetLong("id"))
                ' Position counts from 1: after one MoveNext the recordset is on the second row,
                ' so Position is 2.
                Assert.Equal(2, oRecordset.Position)
                oRecordset.MoveNext()
                ' Moving past the last row sets EOF and makes IsValid False, and MoveFirst returns
                ' to the first row.
                Assert.True(oRecordset.EOF)
                Assert.False(oRecordset.IsValid())
                oRecordset.MoveFirst()
                Assert.Equal(1, oRecordset(0))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FieldsValuesCopyRecordsetRows()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oRecordset As Recordset = oConnection.Recordset(NewTable())
            oRecordset.MoveNext()
            ' True copies only the current row, the second one, so Count is 1 and its Name is "b".
            Dim oCurrent As New FieldsValues(oRecordset, True)
            Assert.Equal(1, oCurrent.Count)
            Assert.Equal("b", oCurrent(0, "NAME"))

            Dim oAll As New FieldsValues(oRecordset)
            Assert.Equal(2, oAll.Count)
            Assert.Equal(1, oAll(0, 0))
            ' Copying every row leaves the recordset at position 1 rather than on the second row
            ' where it was before.
            Assert.Equal(1, oRecordset.Position)
            Assert.Equal(-1, oAll.IndexOf("Missing"))

            ' A FieldsValues can also be built from column names alone, with rows added as object
            ' arrays in the same column order; name lookups here also ignore case.
            Dim oNamed As New FieldsValues(New String() {"Id"})
            oNamed.Add(New Object() {7})
            Assert.True(oNamed.Contains("ID"))
            Assert.Equal(7, oNamed(0, "id"))
        End Using
    End Sub

End Class
