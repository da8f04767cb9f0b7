''' <summary>
''' Exercises the Fields collection and single Field values on a connection set up with the Firebird
''' driver. NewField is the shared factory, and RecordsetTests.NewTable supplies the row data. The
''' tests cover lookup by name in any case, automatic naming of unnamed fields and copying a
''' recordset row's values in. They also cover the read-only guards on an SQLUpdate's fields, value
''' reset, and how an ADO numeric column's precision and scale pick a data type.
''' </summary>
Public Class FieldsTests

    ''' <summary>
    ''' Create needs a connection whose driver is already set up, so every caller runs DriverInit
    ''' first. For String, a size of 20 gives dtText in the first test, while a size of 0 gives
    ''' dtMemo in the reset test.
    ''' </summary>
    Friend Shared Function NewField(oConnection As Connection, sName As String, oType As Type, iSize As Integer) As Field
        Dim oField As New Field()
        oField.Create(oConnection, sName, oType, iSize)
        Return oField
    End Function

    <Fact>
    Public Sub FieldsAddFindRemoveAndCopyFromRecordset()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oFields As New Fields()
            oFields.Add(NewField(oConnection, "Id", GetType(Integer), 0))
            oFields.Add(NewField(oConnection, "Name", GetType(String), 20))
            ' Lookup ignores case: the field added as Name is found both as NAME and as name.
            Assert.True(oFields.Exist("NAME"))
            Assert.Equal(DataTypeEnum.dtText, oFields("name").DataType)
            ' Newly created fields hold no value until one is set or copied in.
            Assert.False(oFields.HasValues())

            ' CopyFrom takes the recordset's current row, which is NewTable's first row (1, "a"),
            ' so Name then reads "a".
            oFields.CopyFrom(oConnection.Recordset(RecordsetTests.NewTable()))
            Assert.True(oFields.HasValues())
            Assert.Equal("a", oFields("Name").Value)

            ' Removing Id shifts Name from index 1 down to index 0.
            oFields.Remove("ID")
            Assert.False(oFields.Exist("Id"))
            Assert.Equal(0, oFields.IndexOf("Name"))
        End Using
    End Sub

    <Fact>
    Public Sub FieldsNameTheirFieldsAndGuardReadOnly()
        ' Fields added without a name are named from their position, f0 then f1, and are found in
        ' any case.
        Dim oFields As New Fields()
        oFields.Add(New Field())
        Assert.True(oFields.Exist("f0"))
        oFields.Add(New Field())
        Assert.Equal(1, oFields.IndexOf("F1"))
        ' The test expects adding a clone of the first field to throw, since the clone would
        ' repeat the name f0.
        Assert.Throws(Of Exception)(Sub() oFields.Add(oFields(0).Clone()))

        ' The Fields of an SQLUpdate guard their contents: an added field turns read-only, the
        ' value set on it is not held so HasValues stays False, and Remove and Clear both throw.
        Dim oReadOnly As Fields = New SQLUpdate().Fields
        Dim oField As New Field()
        oReadOnly.Add(oField)
        oField.Value = 1
        Assert.True(oField.ReadOnly)
        Assert.False(oReadOnly.HasValues())
        Assert.Throws(Of Exception)(Sub() oReadOnly.Remove(0))
        Assert.Throws(Of Exception)(Sub() oReadOnly.Clear())
    End Sub

    <Fact>
    Public Sub FieldValueResetClearsOrSetsTheEmptyValue()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            ' ValueReset with no argument returns the field to DBNull, while ValueReset(True) sets
            ' the type's empty value, 0 for an integer.
            Dim oField As Field = NewField(oConnection, "Qty", GetType(Integer), 0)
            oField.Value = 5
            oField.ValueReset()
            Assert.False(oField.HasValue())
            Assert.Equal(DBNull.Value, oField.Value)
            oField.ValueReset(True)
            Assert.True(oField.HasValue())
            Assert.Equal(0, oField.Value)
            ' A String field created with size 0 is typed dtMemo, and its empty value is
            ' String.Empty.
            Dim oText As Field = NewField(oConnection, "Note", GetType(String), 0)
            oText.ValueReset(True)
            Assert.Equal(DataTypeEnum.dtMemo, oText.DataType)
            Assert.Equal(String.Empty, oText.Value)
        End Using
    End Sub

    ''' <summary>
    ''' Implements ADODB.Field with the name fixed as Qty and the type fixed as adNumeric, so each
    ''' test only varies Precision and NumericScale; every other member returns its default.
    ''' </summary>
    Private Class NumericAdoField
        Implements ADODB.Field
        Public Property Precision As Byte Implements ADODB.Field.Precision
        Public Property NumericScale As Byte Implements ADODB.Field.NumericScale
        Public ReadOnly Property Name As String = "Qty" Implements ADODB.Field.Name
        Public ReadOnly Property Type As ADODB.DataTypeEnum = ADODB.DataTypeEnum.adNumeric Implements ADODB.Field.Type
        Public ReadOnly Property DefinedSize As Integer Implements ADODB.Field.DefinedSize
        Public ReadOnly Property Attributes As Integer Implements ADODB.Field.Attributes
        Public ReadOnly Property Properties As ADODB.Properties Implements ADODB.Field.Properties
        Public ReadOnly Property Value As Object Implements ADODB.Field.Value
    End Class

    <Fact>
    Public Sub FieldFromNumericAdoFieldHoldsItsDigits()
        Using oConnection As New Connection()
            oConnection.DriverInit("Firebird")
            Dim oField As New Field()
            ' The same Field is created again on each call and takes the new type: precision 6
            ' with scale 0 gives dtInteger, precision 10 with scale 0 gives dtLong, and precision
            ' 15 with scale 2 gives dtDecimal.
            oField.Create(oConnection, 0, New NumericAdoField With {.Precision = 6, .NumericScale = 0}, "", "", "T", False)
            Assert.Equal(DataTypeEnum.dtInteger, oField.DataType)
            oField.Create(oConnection, 0, New NumericAdoField With {.Precision = 10, .NumericScale = 0}, "", "", "T", False)
            Assert.Equal(DataTypeEnum.dtLong, oField.DataType)
            oField.Create(oConnection, 0, New NumericAdoField With {.Precision = 15, .NumericScale = 2}, "", "", "T", False)
            Assert.Equal(DataTypeEnum.dtDecimal, oField.DataType)
        End Using
    End Sub

End Class
