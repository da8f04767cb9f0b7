' Maps data type descriptors between representations, builds typed DataTables from field
' definitions, and turns date and time text into strings whose output does not depend on culture.
' GetTypeCodeByName turns a type name or a numeric value into an integer code. ToDataType turns an
' OleDb type number, plus size, precision and scale, into a DataTypeEnum, and hands the numeric
' and text cases to MapNumericDataType and MapTextDataType. DataTableCreate turns each
' DataTypeEnum into a CLR column type. The date helpers run NormalizeTimeSeparator before CDate,
' so their results depend on the current thread culture.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports About

Namespace Brarevia.NetData
Partial Public Class DataShared

#Region "Data Rules"
    ''' <summary>
    ''' Accepts either a type name or a value that is already a code, so callers can pass what they
    ''' hold. Names are lower-cased before comparison, so only lower-case entries in StringTable can
    ''' ever match.
    ''' </summary>
    Friend Shared Function GetTypeCodeByName(ByVal DatatypeName As Object) As Integer
        Dim lRetDTNET As Integer

        If TypeOf DatatypeName Is String Then
            ' Cases are tested in order and the first match wins, so if two table entries were
            ' equal the later code would never be returned.
            Select Case CStr(DatatypeName).ToLower
                Case StringTable.ReadPackedString(108367) : lRetDTNET = 1560
                Case StringTable.ReadPackedString(60958) : lRetDTNET = 16
                Case StringTable.ReadPackedString(108374) : lRetDTNET = 603
                Case StringTable.ReadPackedString(108381) : lRetDTNET = 1042
                Case StringTable.ReadPackedString(108390) : lRetDTNET = 718
                Case StringTable.ReadPackedString(60967) : lRetDTNET = 1082
                Case StringTable.ReadPackedString(61483) : lRetDTNET = 21
                Case StringTable.ReadPackedString(61492) : lRetDTNET = 700
                Case StringTable.ReadPackedString(61003) : lRetDTNET = 701
                Case StringTable.ReadPackedString(108403) : lRetDTNET = 23
                Case StringTable.ReadPackedString(108412) : lRetDTNET = 20
                Case StringTable.ReadPackedString(108421) : lRetDTNET = 1186
                Case StringTable.ReadPackedString(108438) : lRetDTNET = 628
                Case StringTable.ReadPackedString(108447) : lRetDTNET = 601
                Case StringTable.ReadPackedString(108456) : lRetDTNET = 790
                Case StringTable.ReadPackedString(108467) : lRetDTNET = 1700
                Case StringTable.ReadPackedString(108482) : lRetDTNET = 602
                Case StringTable.ReadPackedString(108491) : lRetDTNET = 600
                Case StringTable.ReadPackedString(108502) : lRetDTNET = 604
                Case StringTable.ReadPackedString(61235) : lRetDTNET = 25
                Case StringTable.ReadPackedString(61536) : lRetDTNET = 1083
                Case StringTable.ReadPackedString(108517) : lRetDTNET = 1114
                Case StringTable.ReadPackedString(108536) : lRetDTNET = 1184
                Case StringTable.ReadPackedString(108559) : lRetDTNET = 1266
                Case StringTable.ReadPackedString(108572) : lRetDTNET = 1562
                Case StringTable.ReadPackedString(108585) : lRetDTNET = 1043
                Case StringTable.ReadPackedString(108600) : lRetDTNET = 1

                Case Else
                    ' An unrecognised string returns 17 at once, without going through lRetDTNET.
                    ' For example, any name not in the list gives 17.
                    Return 17
            End Select
        Else
            ' A non-string value is not looked up by name and goes through ToIntegerOrZero
            ' instead, so a numeric code passes through as a number.
            lRetDTNET = ToIntegerOrZero(DatatypeName)
        End If

        Return lRetDTNET
    End Function

    ''' <summary>
    ''' Casts the integer to OleDbType and maps it. DefinedSize matters only for text types, and
    ''' precision and scale only for Currency or Decimal under SQLite and for Numeric. Integers that
    ''' match no listed member fall to dtBinary.
    ''' </summary>
    Friend Shared Function ToDataType(ByVal oDataProvider As IConnectionSettings, ByVal nADOType As Integer, ByVal DefinedSize As Integer, ByVal NumericPrecision As Integer, ByVal NumericScale As Integer) As DataTypeEnum
        Select Case CType(nADOType, System.Data.OleDb.OleDbType)
            ' Small and tiny integers, signed or unsigned, all collapse to dtShort, and each
            ' becomes a Short column in DataTableCreate.
            Case OleDb.OleDbType.SmallInt, OleDb.OleDbType.UnsignedSmallInt
                Return DataTypeEnum.dtShort
            Case OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedTinyInt
                Return DataTypeEnum.dtShort
            Case OleDb.OleDbType.Integer, OleDb.OleDbType.UnsignedInt
                Return DataTypeEnum.dtInteger
            Case OleDb.OleDbType.BigInt, OleDb.OleDbType.UnsignedBigInt
                Return DataTypeEnum.dtLong
            Case OleDb.OleDbType.Single
                Return DataTypeEnum.dtSingle
            Case OleDb.OleDbType.Double
                Return DataTypeEnum.dtDouble
            Case OleDb.OleDbType.Currency, OleDb.OleDbType.Decimal
                ' Under SQLite a Currency or Decimal column with precision 1 and scale 0 is read
                ' as a flag. Precision 1 and scale 0 gives dtBoolean, while precision 10 and scale
                ' 2 gives dtDecimal. Other providers always get dtDecimal whatever the precision.
                If oDataProvider.ProviderType = ProviderTypeEnum.SQLite Then
                    If NumericPrecision = 1 AndAlso NumericScale = 0 Then
                        Return DataTypeEnum.dtBoolean
                    Else
                        Return DataTypeEnum.dtDecimal
                    End If
                Else
                    Return DataTypeEnum.dtDecimal
                End If
            Case OleDb.OleDbType.Numeric, OleDb.OleDbType.VarNumeric
                ' Unlike Decimal, the choice for Numeric is made entirely in MapNumericDataType
                ' from provider, precision and scale.
                Return MapNumericDataType(oDataProvider, NumericPrecision, NumericScale)
            ' Date, Filetime, DBTimeStamp and DBDate all become dtDate, so time of day travels
            ' inside a Date. Only DBTime yields dtTime.
            Case OleDb.OleDbType.Date, OleDb.OleDbType.Filetime, OleDb.OleDbType.DBTimeStamp, OleDb.OleDbType.DBDate
                Return DataTypeEnum.dtDate
            Case OleDb.OleDbType.DBTime
                Return DataTypeEnum.dtTime
            ' Every character type, fixed or variable, long or short, ANSI or Unicode, is resolved
            ' by MapTextDataType using DefinedSize.
            Case OleDb.OleDbType.BSTR, OleDb.OleDbType.Char, OleDb.OleDbType.VarChar, OleDb.OleDbType.LongVarChar, OleDb.OleDbType.WChar, OleDb.OleDbType.VarWChar, OleDb.OleDbType.LongVarWChar
                Return MapTextDataType(oDataProvider, DefinedSize)
            Case OleDb.OleDbType.Boolean
                Return DataTypeEnum.dtBoolean
            Case OleDb.OleDbType.Guid
                Return DataTypeEnum.dtGuid
            ' Binary, Variant and any unlisted value end here, so DataTableCreate gives them a
            ' Byte() column.
            Case Else
                Return DataTypeEnum.dtBinary
        End Select
    End Function

    Public Shared Function DataTableCreate(ByVal oFields As Fields) As DataTable
        ' Same as the named overload, but the table gets an empty name.
        Return DataTableCreate(String.Empty, oFields)
    End Function
    ''' <summary>
    ''' Adds one column per field, in the order Fields enumerates them. A repeated field name makes
    ''' Columns.Add throw DuplicateNameException. Setting Unique to True also adds a
    ''' UniqueConstraint to the table.
    ''' </summary>
    Public Shared Function DataTableCreate(ByVal TableName As String, ByVal oFields As Fields) As DataTable
        Dim oTable As DataTable = New DataTable(TableName)
        For Each ofield As Field In oFields
            Select Case ofield.DataType
                ' Memo and text both become String columns. Only text carries a length limit.
                Case DataTypeEnum.dtMemo
                    Dim colMemo As DataColumn = New DataColumn(ofield.Name, GetType(String))
                    colMemo.AllowDBNull = ofield.AllowDBNull
                    colMemo.Unique = ofield.Unique
                    oTable.Columns.Add(colMemo)
                Case DataTypeEnum.dtText
                    Dim colText As DataColumn = New DataColumn(ofield.Name, GetType(String))
                    colText.AllowDBNull = ofield.AllowDBNull
                    ' A DefinedSize of zero or below leaves MaxLength at its default of -1, which
                    ' means no limit.
                    If ofield.DefinedSize > 0 Then colText.MaxLength = ofield.DefinedSize
                    colText.Unique = ofield.Unique
                    oTable.Columns.Add(colText)
                Case DataTypeEnum.dtBoolean
                    Dim colBoolean As DataColumn = New DataColumn(ofield.Name, GetType(Boolean))
                    colBoolean.AllowDBNull = ofield.AllowDBNull
                    colBoolean.Unique = ofield.Unique
                    oTable.Columns.Add(colBoolean)
                Case DataTypeEnum.dtDate
                    Dim colDate As DataColumn = New DataColumn(ofield.Name, GetType(Date))
                    colDate.AllowDBNull = ofield.AllowDBNull
                    colDate.Unique = ofield.Unique
                    oTable.Columns.Add(colDate)
                Case DataTypeEnum.dtTime
                    ' Time values are held as TimeSpan, matching the text that FormatTimeValue
                    ' parses.
                    Dim colTime As DataColumn = New DataColumn(ofield.Name, GetType(TimeSpan))
                    colTime.AllowDBNull = ofield.AllowDBNull
                    colTime.Unique = ofield.Unique
                    oTable.Columns.Add(colTime)
                Case DataTypeEnum.dtDecimal
                    Dim colDecimal As DataColumn = New DataColumn(ofield.Name, GetType(Decimal))
                    colDecimal.AllowDBNull = ofield.AllowDBNull
                    colDecimal.Unique = ofield.Unique
                    oTable.Columns.Add(colDecimal)
                Case DataTypeEnum.dtDouble
                    Dim colDouble As DataColumn = New DataColumn(ofield.Name, GetType(Double))
                    colDouble.AllowDBNull = ofield.AllowDBNull
                    colDouble.Unique = ofield.Unique
                    oTable.Columns.Add(colDouble)
                Case DataTypeEnum.dtInteger
                    Dim colInteger As DataColumn = New DataColumn(ofield.Name, GetType(Integer))
                    colInteger.AllowDBNull = ofield.AllowDBNull
                    colInteger.Unique = ofield.Unique
                    ' AutoIncrement is copied only for Integer, Long and Short columns. For every
                    ' other type the field's AutoIncrement is ignored.
                    colInteger.AutoIncrement = ofield.AutoIncrement
                    oTable.Columns.Add(colInteger)
                Case DataTypeEnum.dtLong
                    Dim colLong As DataColumn = New DataColumn(ofield.Name, GetType(Long))
                    colLong.AllowDBNull = ofield.AllowDBNull
                    colLong.AutoIncrement = ofield.AutoIncrement
                    colLong.Unique = ofield.Unique
                    oTable.Columns.Add(colLong)
                Case DataTypeEnum.dtShort
                    Dim colShort As DataColumn = New DataColumn(ofield.Name, GetType(Short))
                    colShort.AllowDBNull = ofield.AllowDBNull
                    colShort.AutoIncrement = ofield.AutoIncrement
                    colShort.Unique = ofield.Unique
                    oTable.Columns.Add(colShort)
                Case DataTypeEnum.dtSingle
                    Dim colSingle As DataColumn = New DataColumn(ofield.Name, GetType(Single))
                    colSingle.AllowDBNull = ofield.AllowDBNull
                    colSingle.Unique = ofield.Unique
                    oTable.Columns.Add(colSingle)
                Case DataTypeEnum.dtGuid
                    Dim colGuid As DataColumn = New DataColumn(ofield.Name, GetType(Guid))
                    colGuid.AllowDBNull = ofield.AllowDBNull
                    colGuid.Unique = ofield.Unique
                    oTable.Columns.Add(colGuid)
                Case DataTypeEnum.dtBinary
                    Dim colBinary As DataColumn = New DataColumn(ofield.Name, GetType(Byte()))
                    colBinary.AllowDBNull = ofield.AllowDBNull
                    colBinary.Unique = ofield.Unique
                    oTable.Columns.Add(colBinary)
                ' A DataTypeEnum value without a case is skipped, so the table can end up with
                ' fewer columns than there are fields.
                Case Else
                    'non tratto 
            End Select
        Next
        Return oTable
    End Function

    Public Shared Function DataTableGetFilter(ByVal oDataTable As DataTable) As String
        ' Reads only the default view's filter. Other DataViews on the same table keep their own
        ' filters. The result is empty when no filter is set.
        Return oDataTable.DefaultView.RowFilter
    End Function

    Public Shared Function DataTableGetSort(ByVal oDataTable As DataTable) As String
        ' Same scope as the filter: only DefaultView's sort expression is returned.
        Return oDataTable.DefaultView.Sort
    End Function
#End Region

#Region "Private Rules"
    ''' <summary>
    ''' Dots become colons only where the culture's time separator is a colon, so "10.30" becomes
    ''' "10:30". Every dot is replaced, which is why callers skip this step when the date separator
    ''' is a dot. With any other separator the text is returned unchanged, including Nothing, while
    ''' a colon culture calls Replace on Data.
    ''' </summary>
    Friend Shared Function NormalizeTimeSeparator(ByVal Data As String) As String
        Dim sResult As String
        If DateTimeFormatInfo.CurrentInfo.TimeSeparator = ":" Then
            sResult = Data.Replace(".", ":")
        Else
            sResult = Data
        End If
        Return sResult
    End Function
    ''' <summary>
    ''' Nothing or empty input gives String.Empty. Otherwise the parsed Date is written with a
    ''' pattern from StringTable under the invariant culture, so the output is the same on every
    ''' machine.
    ''' </summary>
    Friend Shared Function FormatDateValue(ByVal dateString As String) As String
        If Not String.IsNullOrEmpty(dateString) Then
            Dim dDate As Date
            ' CDate parses with the current culture, so the same text can give different dates on
            ' differently configured machines. Only the output below is culture-independent. Text
            ' that cannot be parsed throws InvalidCastException. Where the culture writes dates
            ' with dots, the dots stay, as they belong to the date.
            dDate = CDate(If(DateTimeFormatInfo.CurrentInfo.DateSeparator = ".", dateString, NormalizeTimeSeparator(dateString)))

            Return dDate.ToString(StringTable.ReadPackedString(93171), CultureInfo.InvariantCulture)
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Follows the same parse path as FormatDateValue, including the separator handling, but writes
    ''' the value with a different StringTable pattern.
    ''' </summary>
    Friend Shared Function FormatDateTimeValue(ByVal dateString As String) As String
        If Not String.IsNullOrEmpty(dateString) Then
            Dim dDate As Date
            ' On a colon culture whose date separator is not a dot, a time written as 10.30
            ' reaches CDate as 10:30.
            dDate = CDate(If(DateTimeFormatInfo.CurrentInfo.DateSeparator = ".", dateString, NormalizeTimeSeparator(dateString)))
            Return dDate.ToString(StringTable.ReadPackedString(92934), CultureInfo.InvariantCulture)
        Else
            Return String.Empty
        End If
    End Function
    ''' <summary>
    ''' Only empty text returns String.Empty. Nothing is not checked here, so reading Length on it
    ''' throws NullReferenceException.
    ''' </summary>
    Friend Shared Function FormatTimeValue(ByVal TimeSpanString As String) As String
        If TimeSpanString.Length > 0 Then
            Dim dtResult As TimeSpan = New TimeSpan
            ' Text that TryParse cannot read throws FormatException instead of giving zero.
            If Not System.TimeSpan.TryParse(TimeSpanString, dtResult) Then Throw New FormatException()
            ' Only the Hours, Minutes and Seconds components reach the output, so days and
            ' fractions are dropped. TryParse reads "1.02:03:04" as one day plus 2, 3 and 4, and
            ' only 2, 3 and 4 are formatted.
            Return Format(dtResult.Hours, StringTable.ReadPackedString(81432)) & _
                   ":" & _
                   Format(dtResult.Minutes, StringTable.ReadPackedString(81432)) & _
                   ":" & _
                   Format(dtResult.Seconds, StringTable.ReadPackedString(81432))
        Else
            Return String.Empty
        End If
    End Function
#End Region

End Class
End Namespace
