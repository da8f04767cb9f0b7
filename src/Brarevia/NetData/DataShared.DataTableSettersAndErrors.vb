' Shared helpers on DataShared turn raw field values into display strings according to a
' DataTypeEnum, set primary keys, row filters and sort orders on a DataTable, and build and show
' error reports. Every fixed literal they emit, such as separators, format strings and boolean
' texts, comes from About.StringTable.ReadPackedString, so their output depends on that table.
' ShowError assembles its message from assembly attributes and from the inner-exception chain that
' AppendExceptionDetails walks recursively, while AddErrorContext builds up context text inside
' Exception.Data. CloseRecordset and AddDriverIfRegistered wrap COM and registry calls in Try
' blocks, so a failing step is swallowed rather than thrown to the caller.
Imports System.Globalization
Imports System.Reflection

Namespace Brarevia.NetData
Partial Public Class DataShared

#Region " Private Internal Functions "
    ''' <summary>
    ''' Nothing or DBNull yields an empty string. Otherwise a zero-length String gives an empty
    ''' result in every branch except boolean, text, memo and Guid. Numeric branches go through Val,
    ''' which reads only the leading number and knows only "." as decimal point: "12abc" gives 12
    ''' and "1,5" gives 1.
    ''' </summary>
    Friend Shared Function FormatFieldValue(ByVal value As Object, ByVal dataType As DataTypeEnum, ByVal evaluateString As Boolean) As String
        Dim strReturn As String, bStringIsEmpty As Boolean
        If value Is Nothing OrElse IsDBNull(value) Then
            strReturn = String.Empty
        Else
            bStringIsEmpty = False
            ' Only a zero-length String sets this flag, so whitespace, zero or non-string values
            ' still take the formatting paths below.
            If TypeOf value Is String Then bStringIsEmpty = (CType(value, String)).Length = 0
            Select Case dataType
                Case DataTypeEnum.dtBoolean
                    ' Val of an unparsable string is 0, so text like "abc", "0" or an empty string
                    ' all select the second table text.
                    If Not bStringIsEmpty AndAlso Val(value) <> 0 Then
                        strReturn = About.StringTable.ReadPackedString(2378)
                    Else
                        strReturn = About.StringTable.ReadPackedString(2384)
                    End If
                Case DataTypeEnum.dtShort
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        ' Val returns a Double, and CType rounds it with banker's rounding: 2.5
                        ' becomes 2 and 3.5 becomes 4. Values outside the Int16 range raise an
                        ' OverflowException here, and the same applies to the Int32 and Long
                        ' branches with their own ranges.
                        strReturn = CStr(CType(Val(value), Int16))
                    End If
                Case DataTypeEnum.dtInteger
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        strReturn = CStr(CType(Val(value), Int32))
                    End If
                Case DataTypeEnum.dtLong
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        strReturn = CStr(CType(Val(value), Long))
                    End If
                Case DataTypeEnum.dtSingle
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        ' CStr formats with the current culture, so its decimal separator is
                        ' swapped for the table's separator, and the result no longer depends on
                        ' culture. In a culture using a comma, 1.5 first becomes "1,5", then the
                        ' comma is replaced. The Decimal and Double branches repeat this.
                        strReturn = CStr(CType(Val(value), Single))
                        If strReturn.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) Then strReturn = strReturn.Replace(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, About.StringTable.ReadPackedString(87845))
                    End If
                Case DataTypeEnum.dtDecimal
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        strReturn = CStr(CDec(Val(value)))
                        If strReturn.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) Then strReturn = strReturn.Replace(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, About.StringTable.ReadPackedString(87845))
                    End If
                Case DataTypeEnum.dtDouble
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        strReturn = CStr(Val(value))
                        If strReturn.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) Then strReturn = strReturn.Replace(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, About.StringTable.ReadPackedString(87845))
                    End If
                Case DataTypeEnum.dtDate
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        ' When the type name matches the table entry, the value is reformatted as
                        ' text and checked with IsDate. Text that no longer reads as a date gives
                        ' an empty result. Otherwise the value is now a String and goes on to the
                        ' string checks below.
                        If TypeName(value) = About.StringTable.ReadPackedString(102976) Then
                            value = CType(value, Date).ToString()
                            If Not IsDate(value) Then
                                strReturn = String.Empty
                                Exit Select
                            End If
                        End If
                        ' A string equal to the table entry chosen by evaluateString is returned
                        ' unchanged and skips date conversion entirely.
                        If TypeOf value Is String Then
                            If evaluateString Then
                                If CType(value, String) = About.StringTable.ReadPackedString(93062) Then
                                    strReturn = CType(value, String)
                                    Exit Select
                                End If
                            Else
                                If CType(value, String) = About.StringTable.ReadPackedString(93225) Then
                                    strReturn = CType(value, String)
                                    Exit Select
                                End If
                            End If
                        End If
                        ' CType parses a String with the current culture and throws
                        ' InvalidCastException when the text is not a date.
                        Dim DateValue As Date = CType(value, Date)
                        ' Date.MinValue counts as "no date" and becomes an empty string instead of
                        ' a printed year-one date.
                        If DateValue.Equals(Date.MinValue) Then
                            strReturn = String.Empty
                        Else
                            If evaluateString Then
                                ' The date part follows the current culture's short date pattern,
                                ' and the appended time part uses format 103003 in invariant
                                ' culture. The dtTime branch uses that same format, so both agree.
                                strReturn = DateValue.ToShortDateString & About.StringTable.ReadPackedString(87661) & DateValue.ToString(About.StringTable.ReadPackedString(103003), CultureInfo.InvariantCulture)
                            Else
                                strReturn = DateValue.ToShortDateString()
                            End If
                        End If
                    End If
                Case DataTypeEnum.dtTime
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        If TypeOf value Is Date Then
                            Dim DateValue As Date = CType(value, Date)
                            strReturn = DateValue.ToString(About.StringTable.ReadPackedString(103003), CultureInfo.InvariantCulture)
                        ElseIf TypeOf value Is TimeSpan Then
                            Dim DateValue As TimeSpan = CType(value, TimeSpan)
                            ' Only the Hours, Minutes and Seconds components are printed, each
                            ' padded to two digits, so days are dropped. A TimeSpan of 1.02:03:04
                            ' prints 02, 03 and 04 joined by the table separator.
                            strReturn = DateValue.Hours.ToString().PadLeft(2, "0"c) & About.StringTable.ReadPackedString(103020) &
                             DateValue.Minutes.ToString().PadLeft(2, "0"c) & About.StringTable.ReadPackedString(103020) &
                             DateValue.Seconds.ToString().PadLeft(2, "0"c)
                        Else
                            ' The time separator is normalized before parsing. If TryParse fails
                            ' it leaves parsedTime as TimeSpan.Zero, so unreadable input prints as
                            ' 00, 00 and 00.
                            Dim parsedTime As TimeSpan = TimeSpan.Zero
                            TimeSpan.TryParse(NormalizeTimeSeparator(value.ToString()), parsedTime)
                            strReturn = parsedTime.Hours.ToString().PadLeft(2, "0"c) & About.StringTable.ReadPackedString(103020) &
                             parsedTime.Minutes.ToString().PadLeft(2, "0"c) & About.StringTable.ReadPackedString(103020) &
                             parsedTime.Seconds.ToString().PadLeft(2, "0"c)
                        End If

                    End If
                Case DataTypeEnum.dtText, DataTypeEnum.dtMemo
                    ' Text and memo values are returned as ToString gives them, including empty
                    ' strings.
                    strReturn = value.ToString()
                Case DataTypeEnum.dtGuid
                    Dim guidvalue As Guid
                    If TypeOf value Is Guid Then
                        guidvalue = CType(value, Guid)
                        strReturn = guidvalue.ToString()
                    ElseIf TypeOf value Is String Then
                        Dim stringGuid As String = CType(value, String)
                        ' Only 36-character strings are passed to the Guid constructor, which
                        ' throws FormatException if such a string is not valid Guid text. Any
                        ' other length gives Guid.Empty's text.
                        If stringGuid.Length = 36 Then
                            guidvalue = New Guid(stringGuid)
                            strReturn = guidvalue.ToString()
                        Else
                            guidvalue = Guid.Empty
                            strReturn = guidvalue.ToString()
                        End If
                    ElseIf TypeOf value Is Byte() Then
                        Dim guidbyte As Byte() = CType(value, Byte())
                        If guidbyte.Length = 16 Then
                            ' The Guid byte constructor stores the first three groups
                            ' little-endian, so its text is not the bytes printed in plain order.
                            guidvalue = New Guid(guidbyte)
                            strReturn = guidvalue.ToString()
                        Else
                            guidvalue = Guid.Empty
                            strReturn = guidvalue.ToString()
                        End If

                    Else
                        strReturn = value.ToString()
                    End If
                Case Else
                    If bStringIsEmpty Then
                        strReturn = String.Empty
                    Else
                        ' Every remaining type is read as a Byte array decoded with
                        ' Encoding.Default, so a value of any other type throws
                        ' InvalidCastException here.
                        strReturn = System.Text.Encoding.Default.GetString(CType(value, Byte()))
                    End If
            End Select
        End If
        Return strReturn
    End Function

    ''' <summary>
    ''' Providers of every type but Access are added at once. An Access provider is added only when
    ''' its ProviderName key under HKEY_CLASSES_ROOT has a subkey matching the table entry. Any
    ''' exception during the lookup leaves col unchanged.
    ''' </summary>
    Friend Shared Sub AddDriverIfRegistered(ByVal col As List(Of DataDriver), ByVal prov As DataDriver)
        If prov.ProviderType = ProviderTypeEnum.Access Then
            'Zumindest bei Windows GUI prüfen ob wirklich installiert
            Dim regClasses As Microsoft.Win32.RegistryKey = Nothing
            Dim keyProvider As Microsoft.Win32.RegistryKey = Nothing
            Dim cSubKeys As String() = New String() {}
            Dim i As Integer
            Try
                regClasses = Microsoft.Win32.Registry.ClassesRoot
                keyProvider = regClasses.OpenSubKey(prov.ProviderName, False)

                If keyProvider Is Nothing = False Then
                    cSubKeys = keyProvider.GetSubKeyNames()
                    For i = 0 To cSubKeys.Length - 1
                        ' ToUpper uses the current culture, so the comparison matches only when
                        ' the table entry is itself upper case.
                        If cSubKeys(i).ToUpper() = About.StringTable.ReadPackedString(109147) Then
                            col.Add(prov)
                            ' Exit For keeps one provider from being added twice when several
                            ' subkeys match.
                            Exit For
                        End If
                    Next i
                End If
            Catch oEx As Exception
            Finally
                ' Both keys are closed in Finally, so they are released whether the lookup
                ' matched, found nothing or threw.
                If keyProvider Is Nothing = False Then
                    keyProvider.Close()
                    keyProvider = Nothing
                End If
                If regClasses Is Nothing = False Then
                    regClasses.Close()
                    regClasses = Nothing
                End If
            End Try
        Else
            col.Add(prov)
        End If
    End Sub

    ''' <summary>
    ''' Assigning an empty array removes the primary key and its unique constraint, and Clear then
    ''' removes all remaining constraints of the table.
    ''' </summary>
    Friend Shared Sub ClearPrimaryKeyAndConstraints(ByVal dt As DataTable)
        dt.PrimaryKey = New DataColumn(-1) {}
        dt.Constraints.Clear()
    End Sub

#End Region

#Region " Public Shared Methods "
    ''' <summary>
    ''' The filter applies only to DefaultView and to anything bound to it, while dt.Rows still
    ''' holds every row. An invalid filter expression throws at assignment.
    ''' </summary>
    Public Shared Sub DataTableSetFilter(ByVal oDataTable As DataTable, ByVal sFilter As String)
        oDataTable.DefaultView.RowFilter = sFilter
    End Sub

    Public Shared Function DataTableGetPrimaryKey(ByVal oDataTable As DataTable) As DataColumn()
        Return oDataTable.PrimaryKey
    End Function

    ''' <summary>
    ''' Setting PrimaryKey makes the table enforce unique, non-null values in the key columns, so
    ''' existing duplicates or nulls make the assignment throw. The overloads for two to five
    ''' columns build the key in argument order.
    ''' </summary>
    Public Shared Sub DataTableSetPrimaryKey(ByVal oDataTable As DataTable, ByVal ColName As String)
        Dim ColPrim(0) As System.Data.DataColumn
        ColPrim(0) = oDataTable.Columns(ColName)
        oDataTable.PrimaryKey = ColPrim
    End Sub

    Public Shared Sub DataTableSetPrimaryKey(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String)
        Dim ColPrim(1) As System.Data.DataColumn
        ColPrim(0) = oDataTable.Columns(ColName1)
        ColPrim(1) = oDataTable.Columns(ColName2)
        oDataTable.PrimaryKey = ColPrim
    End Sub

    Public Shared Sub DataTableSetPrimaryKey(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String, ByVal ColName3 As String)
        Dim ColPrim(2) As System.Data.DataColumn
        ColPrim(0) = oDataTable.Columns(ColName1)
        ColPrim(1) = oDataTable.Columns(ColName2)
        ColPrim(2) = oDataTable.Columns(ColName3)
        oDataTable.PrimaryKey = ColPrim
    End Sub

    Public Shared Sub DataTableSetPrimaryKey(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String, ByVal ColName3 As String, ByVal ColName4 As String)
        Dim ColPrim(3) As System.Data.DataColumn
        ColPrim(0) = oDataTable.Columns(ColName1)
        ColPrim(1) = oDataTable.Columns(ColName2)
        ColPrim(2) = oDataTable.Columns(ColName3)
        ColPrim(3) = oDataTable.Columns(ColName4)
        oDataTable.PrimaryKey = ColPrim
    End Sub

    Public Shared Sub DataTableSetPrimaryKey(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String, ByVal ColName3 As String, ByVal ColName4 As String, ByVal ColName5 As String)
        Dim ColPrim(4) As System.Data.DataColumn
        ColPrim(0) = oDataTable.Columns(ColName1)
        ColPrim(1) = oDataTable.Columns(ColName2)
        ColPrim(2) = oDataTable.Columns(ColName3)
        ColPrim(3) = oDataTable.Columns(ColName4)
        ColPrim(4) = oDataTable.Columns(ColName5)
        oDataTable.PrimaryKey = ColPrim
    End Sub


    ''' <summary>
    ''' The string is passed unchanged, so a caller can add ASC or DESC after a column name. The
    ''' multi-column overloads join the names with table entry 89342 in argument order, and the
    ''' first name sorts first.
    ''' </summary>
    Public Shared Sub DataTableSetSort(ByVal oDataTable As DataTable, ByVal ColName As String)
        oDataTable.DefaultView.Sort = ColName
    End Sub


    Public Shared Sub DataTableSetSort(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String)
        oDataTable.DefaultView.Sort = ColName1 & About.StringTable.ReadPackedString(89342) & ColName2
    End Sub


    Public Shared Sub DataTableSetSort(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String, ByVal ColName3 As String)
        oDataTable.DefaultView.Sort = ColName1 & About.StringTable.ReadPackedString(89342) & ColName2 & About.StringTable.ReadPackedString(89342) & ColName3
    End Sub


    Public Shared Sub DataTableSetSort(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String, ByVal ColName3 As String, ByVal ColName4 As String)
        oDataTable.DefaultView.Sort = ColName1 & About.StringTable.ReadPackedString(89342) & ColName2 & About.StringTable.ReadPackedString(89342) & ColName3 & About.StringTable.ReadPackedString(89342) & ColName4
    End Sub


    Public Shared Sub DataTableSetSort(ByVal oDataTable As DataTable, ByVal ColName1 As String, ByVal ColName2 As String, ByVal ColName3 As String, ByVal ColName4 As String, ByVal ColName5 As String)
        oDataTable.DefaultView.Sort = ColName1 & About.StringTable.ReadPackedString(89342) & ColName2 & About.StringTable.ReadPackedString(89342) & ColName3 & About.StringTable.ReadPackedString(89342) & ColName4 & About.StringTable.ReadPackedString(89342) & ColName5
    End Sub

#End Region

    ''' <summary>
    ''' Does nothing when oEx is Nothing. The message is built in a fixed order: timestamp, product
    ''' and assembly name, description and AppDomain name, version, source, message, inner-exception
    ''' chain and, if present, stack trace.
    ''' </summary>
    Friend Shared Sub ShowError(ByVal oEx As Exception)
        Dim sMessage As String = String.Empty
        Dim scoll As String = String.Empty
        If Not oEx Is Nothing Then
            sMessage = sMessage & About.StringTable.ReadPackedString(109158) & Now.ToString & About.StringTable.ReadPackedString(87130)
            sMessage = sMessage & About.StringTable.ReadPackedString(109181) & GetAssemblyProduct() & About.StringTable.ReadPackedString(82789) & Assembly.GetExecutingAssembly().GetName().Name & About.StringTable.ReadPackedString(109200)
            sMessage = sMessage & About.StringTable.ReadPackedString(109207) & GetAssemblyDescription() & About.StringTable.ReadPackedString(109234) & AppDomain.CurrentDomain.FriendlyName & About.StringTable.ReadPackedString(109200)
            sMessage = sMessage & About.StringTable.ReadPackedString(109241) & Assembly.GetExecutingAssembly().GetName().Version.ToString & About.StringTable.ReadPackedString(109260)
            sMessage = sMessage & About.StringTable.ReadPackedString(109269) & oEx.Source & About.StringTable.ReadPackedString(109260)
            sMessage = sMessage & About.StringTable.ReadPackedString(109286) & oEx.Message
            ' scoll is passed ByRef and filled by the recursion, and its section is added only
            ' when at least one inner exception exists.
            AppendExceptionDetails(oEx, scoll)
            If scoll.Length > 0 Then
                sMessage = sMessage & About.StringTable.ReadPackedString(109305) & scoll
            End If
            If Not oEx.StackTrace Is Nothing Then
                If oEx.StackTrace.Length > 0 Then
                    sMessage = sMessage & About.StringTable.ReadPackedString(109330) & oEx.StackTrace
                End If
            End If
            ' The cursor is reset so that a wait cursor does not stay visible over the modal
            ' message box.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' The title number comes from the Visual Basic Err object, not from oEx.
            MsgBox(sMessage, MsgBoxStyle.Critical, About.StringTable.ReadPackedString(109353) & Err.Number.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Uses the first AssemblyProductAttribute of the executing assembly, or table entry 109372
    ''' when there is none. GetAssemblyDescription shares this fallback.
    ''' </summary>
    Friend Shared Function GetAssemblyProduct() As String
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), False)
        If attributes.Length > 0 Then
            Return CType(attributes(0), System.Reflection.AssemblyProductAttribute).Product
        End If
        Return About.StringTable.ReadPackedString(109372)
    End Function

    Friend Shared Function GetAssemblyDescription() As String
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
        If attributes.Length > 0 Then
            Return CType(attributes(0), System.Reflection.AssemblyDescriptionAttribute).Description
        Else
            Return About.StringTable.ReadPackedString(109372)
        End If
    End Function

    Friend Shared Function GetExecutingDirectory() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Each level appends the inner exception's source and message, then recurses into it, stopping
    ''' at the first exception with no inner one. For A→B→C it appends B, then C, while A's own
    ''' message is left to the caller.
    ''' </summary>
    Private Shared Sub AppendExceptionDetails(ByVal oEx As Exception, ByRef sMessage As String)
        If Not oEx Is Nothing Then
            If Not oEx.InnerException Is Nothing Then
                sMessage = sMessage & About.StringTable.ReadPackedString(83846) & oEx.InnerException.Source & About.StringTable.ReadPackedString(109200) & oEx.InnerException.Message & About.StringTable.ReadPackedString(109260)
                AppendExceptionDetails(oEx.InnerException, sMessage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Trägt einen String in die Exception collection ein
    ''' </summary>
    ''' <param name="ex">Exception</param>
    ''' <param name="value">String zum Eintragen</param>
    Friend Shared Sub AddErrorContext(ByVal ex As Exception, ByVal value As String)
        ' Nothing or empty values are ignored. Context collects under a single Data key, and a
        ' value is skipped only when it equals the whole stored text. After adding "a", "b", "b",
        ' the entry is "a", "b", "b" joined by the separator, because the second "b" differs from
        ' the combined text.
        If value Is Nothing = False Then
            If value.Length > 0 Then
                If ex.Data.Contains(About.StringTable.ReadPackedString(109379)) Then
                    If ex.Data.Item(About.StringTable.ReadPackedString(109379)).Equals(value) = False Then
                        ex.Data.Item(About.StringTable.ReadPackedString(109379)) = CType(ex.Data.Item(About.StringTable.ReadPackedString(109379)), String) & About.StringTable.ReadPackedString(87130) & value
                    End If
                Else
                    ex.Data.Add(About.StringTable.ReadPackedString(109379), value)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The steps run in order: cancel, close, cancel and release the connection, then release the
    ''' recordset. Each step has its own Try, so a failure does not skip later steps. Because oRs is
    ''' ByRef, the caller's variable ends as Nothing.
    ''' </summary>
    Friend Overloads Shared Sub CloseRecordset(ByRef oRs As ADODB.Recordset, ByVal bEnforceCancel As Boolean)
        If oRs Is Nothing = False Then
            If bEnforceCancel Then
                Try
                    oRs.Cancel()
                Catch ex As Exception
                End Try
            End If
            Try
                oRs.Close()
            Catch ex As Exception
            End Try
            If bEnforceCancel Then
                Dim oCon As ADODB.Connection = TryCast(oRs.ActiveConnection, ADODB.Connection)
                If oCon Is Nothing = False Then
                    Try
                        oCon.Cancel()
                    Catch ex As Exception
                    Finally
                        ' FinalReleaseComObject drops the runtime wrapper fully, so any other .NET
                        ' reference to this same connection can no longer be used.
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oCon) : oCon = Nothing
                    End Try
                End If
            End If
            Try
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oRs)
            Catch ex As Exception
            Finally
                ' Clearing the reference in Finally resets the caller's variable even when the
                ' release throws.
                oRs = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The two ByRef arguments trade values through a temporary, as do SwapInts and SwapStrings
    ''' below for their types.
    ''' </summary>
    Friend Shared Sub SwapBools(ByRef currentValue As Boolean, ByRef newValue As Boolean)
        Dim oItem As Boolean = currentValue
        currentValue = newValue
        newValue = oItem
    End Sub

    Friend Shared Sub SwapInts(ByRef currentValue As Integer, ByRef newValue As Integer)
        Dim oItem As Integer = currentValue
        currentValue = newValue
        newValue = oItem
    End Sub

    Friend Shared Sub SwapStrings(ByRef currentValue As String, ByRef newValue As String)
        Dim oItem As String = currentValue
        currentValue = newValue
        newValue = oItem
    End Sub
End Class
End Namespace
