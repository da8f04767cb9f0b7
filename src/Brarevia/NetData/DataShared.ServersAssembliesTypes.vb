' Provides shared helpers for a data-access class. It lists network servers through NetServerEnum,
' maps .NET isolation levels and OleDb schema GUID strings to ADO and index codes, and finds
' strings in arrays by name or by pattern. It also loads assemblies from a file path or by GAC
' name, compares nullable date and time values, and picks DataTypeEnum and CLR types from column
' precision, scale and size. Apart from the lazily filled _assemblyNameCache, the methods share no
' state and need no call order. Both compare methods treat Nothing and empty strings as DBNull and
' rank them below any real value.
Imports System.Collections.Generic
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports About

Namespace Brarevia.NetData
Partial Public Class DataShared

#Region " NetApi32 "
    ''' <summary>
    ''' Returns the distinct, non-empty server names from one NetServerEnum call. A nonzero result
    ''' code or zero entries gives an empty array. Any exception is swallowed, so the caller gets
    ''' whatever names were collected before the failure.
    ''' </summary>
    Friend Shared Function ListServerNames() As String()

        ' List.Contains uses ordinal string equality, so names differing only in case are both
        ' kept.
        Dim arrserver As New List(Of String)()

        Dim info As IntPtr = IntPtr.Zero
        Dim entries As Integer = 0
        Dim total As Integer = 0
        Dim resume_Handle As IntPtr = IntPtr.Zero
        Try
            ' On success, info points to a buffer the API allocates, and entries holds how many
            ' ServerInfo101 records it contains. That buffer must be released with
            ' NetApiBufferFree.
            Dim rVal As Integer = NetServerEnum(Nothing, 101, info, -1, entries, total, 4, Nothing, resume_Handle)

            ' Good ... fill in the array
            If rVal = 0 AndAlso entries > 0 Then
                ' iter walks the native buffer one record at a time, starting at its first record.
                Dim iter As IntPtr = info

                For i As Integer = 0 To entries - 1
                    ' PtrToStructure copies the record at iter into a managed ServerInfo101, so
                    ' the name stays readable after the buffer is freed.
                    Dim ni As ServerInfo101 = DirectCast(PtrToStructure(iter, GetType(ServerInfo101)), ServerInfo101)
                    If Not String.IsNullOrEmpty(ni.Name) Then
                        If Not arrserver.Contains(ni.Name) Then
                            arrserver.Add(ni.Name)
                        End If
                    End If

                    ' ToInt32 would overflow on a 64-bit pointer, so the address arithmetic
                    ' follows the process bitness. Each step advances by the managed size of
                    ' ServerInfo101, so that structure must keep the same layout and size
                    ' as the native records or every entry after the first is read from the wrong
                    ' offset.
                    If IntPtr.Size = 4 Then
                        iter = New IntPtr(iter.ToInt32() + SizeOf(GetType(ServerInfo101)))
                    Else
                        iter = New IntPtr(iter.ToInt64() + SizeOf(GetType(ServerInfo101)))
                    End If
                Next
            End If

        Catch ex As Exception
        Finally
            ' Runs on success, failure or an early exception, so the API buffer is always released
            ' exactly once when it was allocated.
            If info <> IntPtr.Zero Then NetApiBufferFree(info)
        End Try

        Return arrserver.ToArray()

    End Function
#End Region

    ''' <summary>
    ''' Wraps value in the delimiter unless it already both starts and ends with it. A value equal
    ''' to the delimiter itself counts as enclosed and is returned as is.
    ''' </summary>
    Friend Shared Function EnsureEnclosed(ByVal value As String) As String


        If value.StartsWith(StringTable.ReadPackedString(78539)) And value.EndsWith(StringTable.ReadPackedString(78539)) Then
            Return value
        Else
            Return StringTable.ReadPackedString(78539) & value & StringTable.ReadPackedString(78539)
        End If

    End Function

    ''' <summary>
    ''' IsolationLevel values with no case here, such as Snapshot and Unspecified, map to
    ''' adXactUnspecified.
    ''' </summary>
    Friend Shared Function ToAdoIsolationLevel(ByVal value As IsolationLevel) As ADODB.IsolationLevelEnum


        Select Case value
            Case IsolationLevel.Chaos : Return ADODB.IsolationLevelEnum.adXactChaos
            Case IsolationLevel.Serializable : Return ADODB.IsolationLevelEnum.adXactSerializable
            Case IsolationLevel.RepeatableRead : Return ADODB.IsolationLevelEnum.adXactRepeatableRead
            Case IsolationLevel.ReadCommitted : Return ADODB.IsolationLevelEnum.adXactReadCommitted
            Case IsolationLevel.ReadUncommitted : Return ADODB.IsolationLevelEnum.adXactReadUncommitted
            Case Else
                Return ADODB.IsolationLevelEnum.adXactUnspecified
        End Select


    End Function

    ''' <summary>
    ''' Compares against each OleDbSchemaGuid's Guid.ToString() form, so schema must be a hyphenated
    ''' GUID string without braces. Lowercasing both sides makes the match case-insensitive. The
    ''' returned codes are fixed per schema and do not follow the order of the checks.
    ''' </summary>
    Friend Shared Function SchemaNameToIndex(ByVal schema As String) As Integer

        Dim lower As String = schema.ToLower()

        If lower = OleDbSchemaGuid.Assertions.ToString().ToLower() Then
            Return 0
        ElseIf lower = OleDbSchemaGuid.Catalogs.ToString().ToLower() Then
            Return 1
        ElseIf lower = OleDbSchemaGuid.Character_Sets.ToString().ToLower() Then
            Return 2
        ElseIf lower = OleDbSchemaGuid.Check_Constraints.ToString().ToLower() Then
            Return 5
        ElseIf lower = OleDbSchemaGuid.Collations.ToString().ToLower() Then
            Return 3
        ElseIf lower = OleDbSchemaGuid.Column_Domain_Usage.ToString().ToLower() Then
            Return 11
        ElseIf lower = OleDbSchemaGuid.Column_Privileges.ToString().ToLower() Then
            Return 13
        ElseIf lower = OleDbSchemaGuid.Columns.ToString().ToLower() Then
            Return 4
        ElseIf lower = OleDbSchemaGuid.Constraint_Column_Usage.ToString().ToLower() Then
            Return 6
        ElseIf lower = OleDbSchemaGuid.Constraint_Table_Usage.ToString().ToLower() Then
            Return 7
        ElseIf lower = OleDbSchemaGuid.DbInfoKeywords.ToString().ToLower() Then
            Return 30
        ElseIf lower = OleDbSchemaGuid.DbInfoLiterals.ToString().ToLower() Then
            Return 31
        ElseIf lower = OleDbSchemaGuid.Foreign_Keys.ToString().ToLower() Then
            Return 27
        ElseIf lower = OleDbSchemaGuid.Indexes.ToString().ToLower() Then
            Return 12
        ElseIf lower = OleDbSchemaGuid.Key_Column_Usage.ToString().ToLower() Then
            Return 8
        ElseIf lower = OleDbSchemaGuid.Primary_Keys.ToString().ToLower() Then
            Return 28
        ElseIf lower = OleDbSchemaGuid.Procedure_Columns.ToString().ToLower() Then
            Return 29
        ElseIf lower = OleDbSchemaGuid.Procedure_Parameters.ToString().ToLower() Then
            Return 26
        ElseIf lower = OleDbSchemaGuid.Procedures.ToString().ToLower() Then
            Return 16
        ElseIf lower = OleDbSchemaGuid.Provider_Types.ToString().ToLower() Then
            Return 22
        ElseIf lower = OleDbSchemaGuid.Referential_Constraints.ToString().ToLower() Then
            Return 9
        ElseIf lower = OleDbSchemaGuid.Schemata.ToString().ToLower() Then
            Return 17
        ElseIf lower = OleDbSchemaGuid.Sql_Languages.ToString().ToLower() Then
            Return 18
        ElseIf lower = OleDbSchemaGuid.Statistics.ToString().ToLower() Then
            Return 19
        ElseIf lower = OleDbSchemaGuid.Table_Constraints.ToString().ToLower() Then
            Return 10
        ElseIf lower = OleDbSchemaGuid.Table_Privileges.ToString().ToLower() Then
            Return 14
        ElseIf lower = OleDbSchemaGuid.Tables.ToString().ToLower() Then
            Return 20
        ElseIf lower = OleDbSchemaGuid.Translations.ToString().ToLower() Then
            Return 21
        ElseIf lower = OleDbSchemaGuid.Trustee.ToString().ToLower() Then
            Return 39
        ElseIf lower = OleDbSchemaGuid.Usage_Privileges.ToString().ToLower() Then
            Return 15
        ElseIf lower = OleDbSchemaGuid.View_Column_Usage.ToString().ToLower() Then
            Return 24
        ElseIf lower = OleDbSchemaGuid.View_Table_Usage.ToString().ToLower() Then
            Return 25
        ElseIf lower = OleDbSchemaGuid.Views.ToString().ToLower() Then
            Return 23
        Else
            ' An unrecognised schema throws, with the message built from a prefix plus the
            ' original, unlowercased text.
            Throw New Exception(StringTable.ReadPackedString(107965) & schema)
        End If


    End Function
    ''' <summary>
    ''' Returns the first position whose entry equals column, ignoring case by uppercasing both
    ''' sides, or -1 when none matches. Each element is uppercased, so a Nothing entry throws.
    ''' </summary>
    Friend Shared Function IndexOfIgnoreCase(ByVal browse() As String, ByVal column As String) As Integer

        For i As Integer = 0 To browse.Length - 1
            If browse(i).ToUpper() = column.ToUpper() Then Return i
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Here the array entries are Like patterns and column is the text being tested. For example,
    ''' browse {"NAME", "ID*"} with column "id_customer" returns 1. Uppercasing both sides makes the
    ''' match case-insensitive whatever Option Compare is set to.
    ''' </summary>
    Friend Shared Function IndexOfLike(ByVal browse() As String, ByVal column As String) As Integer
        For i As Integer = 0 To browse.Length - 1
            If column.ToUpper() Like browse(i).ToUpper() Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Tries three locations in order: the directory part of GetExecutingDirectory(), then
    ''' Application.StartupPath, then the directory named by an environment variable. The first
    ''' existing file is loaded. Nothing is returned when no location holds the file or the variable
    ''' is unset.
    ''' </summary>
    Friend Shared Function LoadAssemblyFromPaths(ByVal value As String) As Assembly

        Dim filename As String = Path.Combine(Path.GetDirectoryName(GetExecutingDirectory()), value)
        If File.Exists(filename) Then
            Return Assembly.LoadFrom(filename)
        End If

        filename = Path.Combine(Application.StartupPath, value)
        If File.Exists(filename) Then
            Return Assembly.LoadFrom(filename)
        End If

        Dim resolverdirectory As String = Environment.GetEnvironmentVariable(StringTable.ReadPackedString(108054))
        If Not IsNothing(resolverdirectory) Then
            filename = Path.Combine(resolverdirectory, value)
            If File.Exists(filename) Then
                Return Assembly.LoadFrom(filename)
            End If
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Loads an assembly by looking value up in a name-keyed dictionary of GAC assemblies and
    ''' loading the matching entry's full name. It returns Nothing when value is not a key.
    ''' </summary>
    Friend Shared Function LoadAssemblyByName(ByVal value As String) As Assembly

        Dim assembly As Assembly = Nothing

        ' If building the cache throws, the field stays Nothing, the lookup is skipped, and the
        ' next call tries again.
        If _assemblyNameCache Is Nothing Then
            Try
                _assemblyNameCache = GlobalAssemblyCache.GetGacAssemblies()
            Catch ex As Exception
            End Try
        End If
        If Not _assemblyNameCache Is Nothing Then
            If _assemblyNameCache.ContainsKey(value) Then
                assembly = Reflection.Assembly.Load(_assemblyNameCache(value).FullName)
            End If
        End If

        Return assembly


    End Function


    ''' <summary>
    ''' True when the table has a column of that name, since IndexOf returns -1 for a missing one.
    ''' </summary>
    Friend Shared Function HasColumn(ByVal table As DataTable, ByVal column As String) As Boolean
        Return table.Columns.IndexOf(column) <> -1
    End Function

    ''' <summary>
    ''' Compares only the calendar day of each value. For example, two values on the same day at
    ''' 08:00 and 17:30 return IsEqual. Non-null values go through CDate, so date-parsable strings
    ''' work and anything else throws InvalidCastException.
    ''' </summary>
    Friend Shared Function CompareDbValues(ByVal value1 As Object, ByVal value2 As Object) As CompareValueEnum

        Dim first As Object = value1
        Dim second As Object = value2

        If first Is Nothing Then
            first = DBNull.Value
        ElseIf TypeOf first Is String Then
            If first.ToString().Length = 0 Then
                first = DBNull.Value
            End If
        End If

        If second Is Nothing Then
            second = DBNull.Value
        ElseIf TypeOf second Is String Then
            If second.ToString().Length = 0 Then
                second = DBNull.Value
            End If
        End If

        ' Null ordering: two nulls are equal, a null first value is IsMinor, and a null second
        ' value is IsMajor.
        If IsDBNull(first) Then
            If IsDBNull(second) Then
                Return CompareValueEnum.IsEqual
            Else
                Return CompareValueEnum.IsMinor
            End If
        ElseIf IsDBNull(second) Then
            Return CompareValueEnum.IsMajor
        Else
            Dim date1 As Date = CDate(first).Date
            Dim date2 As Date = CDate(second).Date
            If Date.Compare(date1, date2) = 0 Then
                Return CompareValueEnum.IsEqual
            ElseIf Date.Compare(date1, date2) < 0 Then
                Return CompareValueEnum.IsMinor
            Else
                Return CompareValueEnum.IsMajor
            End If
        End If

    End Function

    ''' <summary>
    ''' Applies the same null and empty-string rules as CompareDbValues. Non-null values must
    ''' already be boxed TimeSpans, because DirectCast does no conversion and a string such as
    ''' "01:00" throws. For example, 00:30 against 01:15 returns IsMinor.
    ''' </summary>
    Friend Shared Function CompareTimeSpanValues(ByVal value1 As Object, ByVal value2 As Object) As CompareValueEnum

        Dim first As Object = value1
        Dim second As Object = value2

        If first Is Nothing Then
            first = DBNull.Value
        ElseIf TypeOf first Is String Then
            If first.ToString().Length = 0 Then
                first = DBNull.Value
            End If
        End If

        If second Is Nothing Then
            second = DBNull.Value
        ElseIf TypeOf second Is String Then
            If second.ToString().Length = 0 Then
                second = DBNull.Value
            End If
        End If

        If IsDBNull(first) Then
            If IsDBNull(second) Then
                Return CompareValueEnum.IsEqual
            Else
                Return CompareValueEnum.IsMinor
            End If
        ElseIf IsDBNull(second) Then
            Return CompareValueEnum.IsMajor
        ElseIf DirectCast(first, TimeSpan) = DirectCast(second, TimeSpan) Then
            Return CompareValueEnum.IsEqual
        ElseIf DirectCast(first, TimeSpan) < DirectCast(second, TimeSpan) Then
            Return CompareValueEnum.IsMinor
        Else
            Return CompareValueEnum.IsMajor
        End If

    End Function

    ''' <summary>
    ''' Numbers with no scale widen with precision: 1 gives dtBoolean, up to 3 gives dtShort, up to
    ''' 7 gives dtInteger and above that dtLong, so every value of the precision fits. Precision 12
    ''' with scale 1 or 2 gives dtDecimal, while scale 3 or 4 gives dtDouble on SQLite and
    ''' dtDecimal elsewhere.
    ''' </summary>
    Private Shared Function MapNumericDataType(ByVal settings As IConnectionSettings, ByVal precision As Integer, ByVal scale As Integer) As DataTypeEnum

        ' A precision of zero or below lands in this first branch. Any nonzero scale, including a
        ' negative one, counts as fractional in the branches up to precision 11.
        If precision <= 1 Then
            If scale = 0 Then
                Return DataTypeEnum.dtBoolean
            Else
                Return DataTypeEnum.dtSingle
            End If
        ElseIf precision <= 3 Then
            If scale = 0 Then
                Return DataTypeEnum.dtShort
            Else
                Return DataTypeEnum.dtSingle
            End If
        ElseIf precision <= 6 Then
            If scale = 0 Then
                Return DataTypeEnum.dtInteger
            Else
                Return DataTypeEnum.dtSingle
            End If
        ElseIf precision <= 7 Then
            If scale = 0 Then
                Return DataTypeEnum.dtInteger
            Else
                Return DataTypeEnum.dtSingle
            End If
        ElseIf precision <= 11 Then
            If scale = 0 Then
                Return DataTypeEnum.dtLong
            Else
                Return DataTypeEnum.dtDouble
            End If
        ElseIf scale = 0 Then
            Return DataTypeEnum.dtLong
        ElseIf scale <= 2 Then
            If settings.ProviderType = ProviderTypeEnum.SQLite Then
                Return DataTypeEnum.dtDecimal
            Else
                Return DataTypeEnum.dtDecimal
            End If
        ElseIf scale <= 4 Then
            If settings.ProviderType = ProviderTypeEnum.SQLite Then
                Return DataTypeEnum.dtDouble
            Else
                Return DataTypeEnum.dtDecimal
            End If
        Else
            Return DataTypeEnum.dtDouble
        End If

    End Function

    ''' <summary>
    ''' Sizes in range become dtText, and anything else, including zero or negative sizes, becomes
    ''' dtMemo. The upper bound is 765 with UseUnicode and 255 without, so size 300 gives dtText in
    ''' the first case and dtMemo in the second.
    ''' </summary>
    Friend Shared Function MapTextDataType(ByVal settings As IConnectionSettings, ByVal size As Integer) As DataTypeEnum

        If settings.UseUnicode Then
            If size >= 1 AndAlso size <= 765 Then
                Return DataTypeEnum.dtText
            Else
                Return DataTypeEnum.dtMemo
            End If
        ElseIf size >= 1 AndAlso size <= 255 Then
            Return DataTypeEnum.dtText
        Else
            Return DataTypeEnum.dtMemo
        End If

    End Function

    ''' <summary>
    ''' dtDate and dtTime map to Date and TimeSpan, the same types CompareDbValues and
    ''' CompareTimeSpanValues work with. dtText and dtMemo both map to String, and any value not
    ''' listed falls back to Object.
    ''' </summary>
    Friend Shared Function ToClrType(ByVal value As DataTypeEnum) As Type

        Select Case value
            Case DataTypeEnum.dtShort : Return GetType(Short)
            Case DataTypeEnum.dtInteger : Return GetType(Integer)
            Case DataTypeEnum.dtSingle : Return GetType(Single)
            Case DataTypeEnum.dtDouble : Return GetType(Double)
            Case DataTypeEnum.dtDecimal : Return GetType(Decimal)
            Case DataTypeEnum.dtDate : Return GetType(Date)
            Case DataTypeEnum.dtTime : Return GetType(TimeSpan)
            Case DataTypeEnum.dtBoolean : Return GetType(Boolean)
            Case DataTypeEnum.dtLong : Return GetType(Long)
            Case DataTypeEnum.dtText, DataTypeEnum.dtMemo : Return GetType(String)
            Case Else
                Return GetType(Object)
        End Select

    End Function

End Class
End Namespace
