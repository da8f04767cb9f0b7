' Decodes one delimited text record into an array of typed values for the Connection class. The
' record is split into fields. A field gives up its first character as a case-insensitive type
' code, and the rest is converted to the matching .NET type, or kept as text when no typed branch
' matches. When the text after the code is enclosed in the list markers, it is split again into
' items and becomes a typed array. The caller's array is replaced and the field count is returned.
Imports System.Collections.Generic
Imports ADODB

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable

    ''' <summary>
    ''' Fills values with one entry per field and returns how many fields there were. Numeric
    ''' conversions go through Val, which reads only the leading numeric part of the text, so
    ''' "12abc" gives 12 and "abc" gives 0. CDate and New Guid throw on malformed text, and every
    ''' narrowing conversion throws OverflowException when the number does not fit.
    ''' </summary>
    Private Function ParseRecord(ByVal record As String, ByRef values() As Object) As Short
        ' These per-type buffers start empty and are replaced only when an array field of that
        ' type is met. They are locals, so nothing carries over between calls.
        Dim boolArray As Boolean() = New Boolean(-1) {}
        Dim byteArray As Byte() = New Byte(-1) {}
        Dim shortArray As Short() = New Short(-1) {}
        Dim intArray As Integer() = New Integer(-1) {}
        Dim longArray As Long() = New Long(-1) {}
        Dim decimalArray As Decimal() = New Decimal(-1) {}
        Dim singleArray As Single() = New Single(-1) {}
        Dim doubleArray As Double() = New Double(-1) {}
        Dim stringArray As String() = New String(-1) {}
        Dim dateArray As Date() = New Date(-1) {}
        Dim guidArray As Guid() = New Guid(-1) {}
        Dim objectArray As Object() = New Object(-1) {}
        Dim upperBound As Short = 0
        Dim itemUpperBound As Short = 0
        Dim typePrefix As String = String.Empty
        Dim fieldText As String = String.Empty
        Dim itemText As String = String.Empty
        Dim fieldIndex As Short
        Dim itemIndex As Short
        ' Split from Microsoft.VisualBasic returns one element for an empty record, so values then
        ' gets a single slot.
        Dim fields As String() = Split(record, "")
        ' The count is held in a Short, so a record with more than 32768 fields makes CShort throw
        ' OverflowException.
        upperBound = CShort(fields.Length - 1)
        ' ReDim without Preserve hands the caller a new array, and whatever the ByRef argument
        ' held before is discarded.
        ReDim values(upperBound)
        If upperBound >= 0 Then
            For fieldIndex = 0 To upperBound
                fieldText = fields(fieldIndex)
                ' Only a field that both starts and ends with the list marker skips code
                ' extraction and is handled with an empty code. Every other field must have at
                ' least one character, or Substring(0, 1) throws. Lowercasing makes upper and
                ' lower case pick the same type.
                If Not (fieldText.StartsWith("") AndAlso fieldText.EndsWith("")) Then
                    typePrefix = fieldText.Substring(0, 1).ToLower()
                    fieldText = fieldText.Substring(1)
                Else
                    typePrefix = String.Empty
                End If
                ' Text enclosed by the list markers becomes an array field. Text that opens with
                ' the marker but does not close with it falls through to the scalar conversion
                ' below, marker included.
                If fieldText.StartsWith("") Then
                    If fieldText.EndsWith("") Then
                        ' Exactly one character is removed from each end, the opening and the
                        ' closing marker, before the items are split.
                        fieldText = fieldText.Remove(0, 1)
                        fieldText = fieldText.Remove(fieldText.Length - 1, 1)
                        Dim items As String() = Split(fieldText, "")
                        ' This holds the last index, so three items give an upper bound of 2 and a
                        ' three-element array.
                        itemUpperBound = CShort(items.Length - 1)

                        ' A new array is allocated for every array field because values keeps a
                        ' reference to it. Reusing the previous buffer would let two fields share
                        ' the same array and overwrite each other.
                        Select Case typePrefix
                            Case ""
                                boolArray = New Boolean(itemUpperBound) {}
                            Case ""
                                byteArray = New Byte(itemUpperBound) {}
                            Case ""
                                shortArray = New Short(itemUpperBound) {}
                            Case ""
                                intArray = New Integer(itemUpperBound) {}
                            Case ""
                                longArray = New Long(itemUpperBound) {}
                            Case ""
                                decimalArray = New Decimal(itemUpperBound) {}
                            Case ""
                                singleArray = New Single(itemUpperBound) {}
                            Case ""
                                doubleArray = New Double(itemUpperBound) {}
                            Case ""
                                stringArray = New String(itemUpperBound) {}
                            Case ""
                                dateArray = New Date(itemUpperBound) {}
                            Case ""
                                guidArray = New Guid(itemUpperBound) {}
                            Case Else
                                objectArray = New Object(itemUpperBound) {}
                        End Select
                        For itemIndex = 0 To itemUpperBound
                            itemText = items(itemIndex)
                            Select Case typePrefix
                                Case ""
                                    ' A zero-length item takes the element type's default (False,
                                    ' 0, Nothing, Date.MinValue or Guid.Empty), so the array has
                                    ' no gaps. Val returns a Double, and CBool turns any nonzero
                                    ' number into True, so "2" and "-1" give True while "0" or
                                    ' non-numeric text gives False.
                                    If itemText = "" Or itemText.Length = 0 Then
                                        boolArray(itemIndex) = False
                                    Else
                                        boolArray(itemIndex) = CBool(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        byteArray(itemIndex) = 0
                                    Else
                                        ' CByte rounds Val's Double to the nearest value with ties
                                        ' to even, so "2.5" gives 2 and "3.5" gives 4. It throws
                                        ' OverflowException outside 0 to 255.
                                        byteArray(itemIndex) = CByte(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        shortArray(itemIndex) = 0
                                    Else
                                        shortArray(itemIndex) = CShort(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        intArray(itemIndex) = 0
                                    Else
                                        intArray(itemIndex) = CInt(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        longArray(itemIndex) = 0
                                    Else
                                        longArray(itemIndex) = CLng(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        decimalArray(itemIndex) = 0D
                                    Else
                                        ' The Decimal is built from Val's Double, so digits beyond
                                        ' what a Double can hold are lost before the value reaches
                                        ' Decimal.
                                        decimalArray(itemIndex) = CDec(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        singleArray(itemIndex) = 0.0F
                                    Else
                                        singleArray(itemIndex) = CSng(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        doubleArray(itemIndex) = 0R
                                    Else
                                        doubleArray(itemIndex) = CDbl(Val(itemText))
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        ' A zero-length string item is stored as Nothing, not as
                                        ' an empty string.
                                        stringArray(itemIndex) = Nothing
                                    Else
                                        stringArray(itemIndex) = itemText
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        dateArray(itemIndex) = Date.MinValue
                                    Else
                                        ' CDate follows the current culture's date rules, so the
                                        ' same text can give different dates, or throw, under
                                        ' different cultures.
                                        dateArray(itemIndex) = CDate(itemText)
                                    End If
                                Case ""
                                    If itemText = "" Or itemText.Length = 0 Then
                                        guidArray(itemIndex) = Guid.Empty
                                    Else
                                        ' New Guid throws FormatException when the text is not in
                                        ' a recognised GUID layout.
                                        guidArray(itemIndex) = New Guid(itemText)
                                    End If
                                Case Else
                                    If itemText = "" Or itemText.Length = 0 Then
                                        objectArray(itemIndex) = Nothing
                                    Else
                                        objectArray(itemIndex) = itemText
                                    End If
                            End Select
                        Next
                        ' The stored array keeps its element type, so callers receive Boolean(),
                        ' Integer() and so on. Only the fallback branch produces an Object()
                        ' array, whose elements hold strings.
                        Select Case typePrefix
                            Case ""
                                values(fieldIndex) = boolArray
                            Case ""
                                values(fieldIndex) = byteArray
                            Case ""
                                values(fieldIndex) = shortArray
                            Case ""
                                values(fieldIndex) = intArray
                            Case ""
                                values(fieldIndex) = longArray
                            Case ""
                                values(fieldIndex) = decimalArray
                            Case ""
                                values(fieldIndex) = singleArray
                            Case ""
                                values(fieldIndex) = doubleArray
                            Case ""
                                values(fieldIndex) = stringArray
                            Case ""
                                values(fieldIndex) = dateArray
                            Case ""
                                values(fieldIndex) = guidArray
                            Case Else
                                values(fieldIndex) = objectArray
                        End Select
                        ' Skipping here stops the scalar conversion below from overwriting the
                        ' array that was just stored.
                        Continue For
                    End If
                End If
                ' Scalar fields differ from array items: a zero-length value becomes Nothing
                ' rather than the type's default, so an absent value can be told apart from zero
                ' or False.
                Select Case typePrefix
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = CBool(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            ' CShort rounds Val's Double with ties to even, so "7.5" gives 8 and
                            ' "40000" throws OverflowException.
                            values(fieldIndex) = CShort(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            ' CInt follows the same rounding, so "2.5" gives 2 and "-3.7" gives
                            ' -4.
                            values(fieldIndex) = CInt(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = CLng(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = CDec(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = CSng(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = CDbl(Val(fieldText))
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = fieldText
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            ' The date is parsed with the current culture, as for array items.
                            ' Malformed text throws rather than becoming Nothing.
                            values(fieldIndex) = CDate(fieldText)
                        End If
                    Case ""
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            values(fieldIndex) = New Guid(fieldText)
                        End If
                    Case Else
                        If fieldText = "" Or fieldText.Length = 0 Then
                            values(fieldIndex) = Nothing
                        Else
                            ' When no branch above matches, the text after the code character is
                            ' kept as a String.
                            values(fieldIndex) = fieldText
                        End If
                End Select
            Next
        End If
        ' The count equals values.Length. For example, a record split into three fields has
        ' upperBound 2 and returns 3.
        Return CShort(upperBound + 1S)
    End Function

End Class
End Namespace
