' Handles the connection's lifetime and copies tables from this connection to another. Close and
' Dispose both go through ReleaseResources, which removes the power-mode handler, rolls back any
' open transaction, closes and frees the ADODB or native connection, and empties the field cache.
' Dispose also drops the driver and provider references, and does so only once. On suspend the
' power-mode handler records whether the connection was open; on resume it reopens the connection,
' or rebuilds it through ClearPool when it is no longer alive. TableCopyTo fills a table on a
' destination Connection from a table on this one, can create the table and its indexes first, and
' can wrap the work in a destination transaction. The shell sorts order arrays of drivers, foreign
' keys, indexes and columns, and the parsers split qualified object names.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports About

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
	Implements IDisposable

    ''' <summary>
    ''' Raised by Close and Dispose, but only when the connection was open before resources were
    ''' released.
    ''' </summary>
    Public Event ConnectionClosed As ConnectionClosedEventHandler
    ''' <summary>
    ''' Raised once per copied row with the source recordset's current position and total record
    ''' count.
    ''' </summary>
    Public Event TableCopyProgress As TableCopyProgressEventHandler

    ''' <summary>
    ''' Set by the first Dispose so that a later Dispose skips ReleaseResources entirely.
    ''' </summary>
    Private _disposed As Boolean
    ''' <summary>
    ''' Records IsOpen at suspend; on resume only a connection that was open is restored, and the
    ''' flag is then cleared.
    ''' </summary>
    Private _openBeforeSuspend As Boolean
    ''' <summary>
    ''' Blocks the resume logic from running again while a resume is still being handled.
    ''' </summary>
    Private _resuming As Boolean
    ''' <summary>
    ''' When True, ReleaseResources removes OnPowerModeChanged from SystemEvents.PowerModeChanged
    ''' and then clears this flag.
    ''' </summary>
    Private _powerHookRegistered As Boolean

    ''' <summary>
    ''' Calls a provider method chosen by a packed name, through reflection. The method is looked up
    ''' on the provider's connection class and is applied to oDBConnection. Each failed lookup
    ''' throws its own message: unknown driver, missing provider assembly, missing or non-public
    ''' method, missing class, or a driver that is not pooled. Only a successful invoke returns
    ''' normally.
    ''' </summary>
    Public Shared Sub ClearPool(ByVal sDriverName As String, ByVal oDBConnection As Object)
        Dim sClassName As String, oDataDriver As IConnectionSettings, oAssemblyGdStudio As [Assembly]
        Dim oType As Type, oMethodInfo As Reflection.MethodInfo, oParameters() As Object

        sClassName = DataShared.FindProviderClassName(sDriverName)
        If sClassName.Length = 0 Then
            Throw New Exception(StringTable.ReadPackedString(98841) + sDriverName + StringTable.ReadPackedString(1562))
        End If

        ' The provider class is created by name from this assembly and used through
        ' IConnectionSettings; SelectDriver must run before IsPooled and the name properties are
        ' read.
        oDataDriver = Reflection.Assembly.GetExecutingAssembly().CreateInstance(sClassName)
        oDataDriver.SelectDriver(sDriverName, False)

        If oDataDriver.IsPooled Then
            ' The indexed default member returns the provider's Assembly by name, and Nothing when
            ' it cannot be found.
            oAssemblyGdStudio = oDataDriver(oDataDriver.ProviderName)
            If oAssemblyGdStudio Is Nothing Then
                Throw New Exception(StringTable.ReadPackedString(98981) + sDriverName + StringTable.ReadPackedString(1562))
            End If

            ' Case-sensitive lookup that returns Nothing instead of throwing, so a missing class
            ' reaches the exception after the If block.
            oType = oAssemblyGdStudio.GetType(oDataDriver.ConnectionClassName, False, False)
            If oType IsNot Nothing Then
                oMethodInfo = oType.GetMethod(StringTable.ReadPackedString(99094))
                If oMethodInfo IsNot Nothing Then
                    If oMethodInfo.IsPublic Then
                        ' A static method receives the connection as its single argument and is
                        ' invoked with no target instance.
                        If oMethodInfo.IsStatic Then
                            ReDim oParameters(0)
                            oParameters(0) = oDBConnection
                            oType.InvokeMember(StringTable.ReadPackedString(99094), BindingFlags.InvokeMethod, Type.DefaultBinder, Nothing, oParameters)
                        Else
                            ' For an instance method, oDBConnection is the target. It is also
                            ' passed as the argument unless its type name matches the packed
                            ' string, in which case no arguments are passed.
                            If TypeName(oDBConnection) = StringTable.ReadPackedString(99113) Then
                                oType.InvokeMember(StringTable.ReadPackedString(99094), BindingFlags.InvokeMethod, Type.DefaultBinder, oDBConnection, Nothing)
                            Else
                                ReDim oParameters(0)
                                oParameters(0) = oDBConnection
                                oType.InvokeMember(StringTable.ReadPackedString(99094), BindingFlags.InvokeMethod, Type.DefaultBinder, oDBConnection, oParameters)
                            End If
                        End If
                        Exit Sub
                    End If
                End If
                ' Reached when the method is missing or not public.
                Throw New Exception(StringTable.ReadPackedString(99146) + sDriverName + StringTable.ReadPackedString(1562))
            End If
            Throw New Exception(StringTable.ReadPackedString(99249) + sDriverName + StringTable.ReadPackedString(1562))
        End If
        Throw New Exception(StringTable.ReadPackedString(99350) + sDriverName + StringTable.ReadPackedString(1562))
    End Sub

    ''' <summary>
    ''' IsOpen is read before release, so ConnectionClosed fires only on an open-to-closed change.
    ''' Close leaves _disposed, _driver and _providerAssembly set.
    ''' </summary>
    Public Sub Close()
        Dim bIsOpen As Boolean

        bIsOpen = IsOpen
        ReleaseResources(False)
        If bIsOpen Then
            RaiseEvent ConnectionClosed()
        End If
    End Sub

    ''' <summary>
    ''' Shared teardown for Close (bDisposing False) and Dispose (True). Only the disposing path
    ''' sets _disposed and drops the driver, provider assembly and cache references.
    ''' </summary>
    Private Sub ReleaseResources(ByVal bDisposing As Boolean)
        If bDisposing Then
            If _disposed Then
                Exit Sub
            End If
            _disposed = True
        End If

        If _powerHookRegistered Then
            RemoveHandler SystemEvents.PowerModeChanged, AddressOf OnPowerModeChanged
            _powerHookRegistered = False
        End If

        ' Rollback errors are swallowed so that teardown continues even when no transaction is
        ' pending or the link is already gone.
        Try
            TransRollback()
        Catch Ex As Exception
        End Try

        If _activeConnection IsNot Nothing Then
            If IsOpen Then
                ' The close call is chosen by ProviderType: the ADODB connection for Access, the
                ' native DbConnection otherwise.
                If ProviderType = ProviderTypeEnum.Access Then
                    GetAdodbConnection().Close()
                Else
                    GetNativeDbConnection().Close()
                End If
            End If
            ' A COM ADODB object is fully released with FinalReleaseComObject; any other
            ' connection object is disposed.
            If TypeOf _activeConnection Is ADODB.Connection Then
                Marshal.FinalReleaseComObject(_activeConnection)
            Else
                GetNativeDbConnection().Dispose()
            End If
            _activeConnection = Nothing
        End If

        ' Clearing here resets cached field lists after a Close; Dispose then also drops the cache
        ' object itself.
        If _tableFieldsCache IsNot Nothing Then
            _tableFieldsCache.Clear()
        End If

        If bDisposing Then
            If _providerAssembly IsNot Nothing Then
                _providerAssembly = Nothing
            End If
            If _driver IsNot Nothing Then
                _driver = Nothing
            End If
            If _tableFieldsCache IsNot Nothing Then
                _tableFieldsCache = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Close, but through the disposing path of ReleaseResources, so a second call returns
    ''' early there.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
		Dim bIsOpen As Boolean

		bIsOpen = IsOpen
		ReleaseResources(True)
		If bIsOpen Then
			RaiseEvent ConnectionClosed()
		End If
	End Sub

    ''' <summary>
    ''' Power-mode modes other than Suspend and Resume are ignored. Failures while reconnecting are
    ''' swallowed so the system event never throws back into SystemEvents.
    ''' </summary>
    Private Sub OnPowerModeChanged(ByVal sender As Object, ByVal e As PowerModeChangedEventArgs)
        With e
            If .Mode = PowerModes.Suspend Then
                _openBeforeSuspend = IsOpen
            Else
                If .Mode = PowerModes.Resume Then
                    If Not _resuming Then
                        _resuming = True
                        If _openBeforeSuspend Then
                            ' A connection that was open at suspend but now reports closed is
                            ' reopened, and a failed Open is ignored.
                            If IsClosed Then
                                Try
                                    Open()
                                Catch Ex As Exception
                                End Try
                            End If
                            ' A connection that is open but not alive is rebuilt only when no
                            ' transaction is pending. ClearPool runs first if the driver supports
                            ' it, then Close and Open. That Close raises ConnectionClosed if the
                            ' connection was open.
                            If Not IsAlive Then
                                Try
                                    If Not TransactionPending Then
                                        If SupportClearPools(DriverName) Then
                                            ClearPool(DriverName, GetDBConnection())
                                        End If

                                        Close()
                                        Open()
                                    End If
                                Catch Ex As Exception
                                End Try
                            End If
                            _openBeforeSuspend = False
                        End If
                        _resuming = False
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shell sort by DriverName, compared on upper-cased text. For each gap, repeated passes swap
    ''' out-of-order pairs. Each pass shortens the next pass's range to end before the last swap,
    ''' and passes stop when no swap moved past index 0. The gap starts at half the length and
    ''' halves down to 1, so an empty or one-item array is left untouched.
    ''' </summary>
    Private Sub SortDrivers(ByRef aDataDriver() As DataDriver)
        Dim iStart As Integer, iStop As Integer, iLength As Integer, iCount As Integer
        Dim iInc As Integer, iJump As Integer, iLast As Integer

        iStart = 0
        iStop = aDataDriver.Length - 1
        iCount = iStop - iStart + 1
        iInc = iCount \ 2
        Do While iInc > 0
            iLast = iStop - iInc
            Do
                iJump = 0
                For iLength = iStart To iLast
                    If aDataDriver(iLength).DriverName.ToUpper() > aDataDriver(iLength + iInc).DriverName.ToUpper() Then
                        ' Entries are exchanged member by member: DriverName, ProviderName and
                        ' ProviderType move together.
                        DataShared.SwapStrings(aDataDriver(iLength).DriverName, aDataDriver(iLength + iInc).DriverName)
                        DataShared.SwapStrings(aDataDriver(iLength).ProviderName, aDataDriver(iLength + iInc).ProviderName)
                        DataShared.SwapInts(aDataDriver(iLength).ProviderType, aDataDriver(iLength + iInc).ProviderType)
                        iJump = iLength
                    End If
                Next iLength
                iLast = iJump - iInc
            Loop Until iJump = 0
            iInc = iInc \ 2
        Loop
    End Sub

    ''' <summary>
    ''' Same gapped sort as SortDrivers, keyed on the upper-cased Name; Name and ReferencedTable are
    ''' exchanged together.
    ''' </summary>
    Private Sub SortForeignKeys(ByRef aDataForeignKey() As DataForeignKey)
        Dim iStart As Integer, iStop As Integer, iLength As Integer, iCount As Integer
        Dim iInc As Integer, iJump As Integer, iLast As Integer

        iStart = 0
        iStop = aDataForeignKey.Length - 1
        iCount = iStop - iStart + 1
        iInc = iCount \ 2
        Do While iInc > 0
            iLast = iStop - iInc
            Do
                iJump = 0
                For iLength = iStart To iLast
                    If aDataForeignKey(iLength).Name.ToUpper() > aDataForeignKey(iLength + iInc).Name.ToUpper() Then
                        DataShared.SwapStrings(aDataForeignKey(iLength).Name, aDataForeignKey(iLength + iInc).Name)
                        DataShared.SwapStrings(aDataForeignKey(iLength).ReferencedTable, aDataForeignKey(iLength + iInc).ReferencedTable)
                        iJump = iLength
                    End If
                Next iLength
                iLast = iJump - iInc
            Loop Until iJump = 0
            iInc = iInc \ 2
        Loop
    End Sub

    ''' <summary>
    ''' Same gapped sort keyed on the upper-cased Name; the Name, Primaty and Unique members are
    ''' swapped as a group.
    ''' </summary>
    Private Sub SortIndexes(ByRef aDataIndex() As DataIndex)
        Dim iStart As Integer, iStop As Integer, iLength As Integer, iCount As Integer
        Dim iInc As Integer, iJump As Integer, iLast As Integer

        iStart = 0
        iStop = aDataIndex.Length - 1
        iCount = iStop - iStart + 1
        iInc = iCount \ 2
        Do While iInc > 0
            iLast = iStop - iInc
            Do
                iJump = 0
                For iLength = iStart To iLast
                    If aDataIndex(iLength).Name.ToUpper() > aDataIndex(iLength + iInc).Name.ToUpper() Then
                        DataShared.SwapStrings(aDataIndex(iLength).Name, aDataIndex(iLength + iInc).Name)
                        DataShared.SwapBools(aDataIndex(iLength).Primaty, aDataIndex(iLength + iInc).Primaty)
                        DataShared.SwapBools(aDataIndex(iLength).Unique, aDataIndex(iLength + iInc).Unique)
                        iJump = iLength
                    End If
                Next iLength
                iLast = iJump - iInc
            Loop Until iJump = 0
            iInc = iInc \ 2
        Loop
    End Sub

    ''' <summary>
    ''' Sorts aName by the parallel ordinal array, which must be at least as long as aName. Example:
    ''' ordinals {3,1,2} with names {C,A,B} give gap 1. The first pass swaps at 0 and 1, giving
    ''' {1,2,3}. The next pass ends with no swap, leaving names {A,B,C}.
    ''' </summary>
    Private Sub SortNamesByKey(ByRef aName() As String, ByRef aOrdinalPosition() As Integer)
        Dim iStart As Integer, iStop As Integer, iLength As Integer, iCount As Integer
        Dim iInc As Integer, iJump As Integer, iLast As Integer

        iStart = 0
        iStop = aName.Length - 1
        iCount = iStop - iStart + 1
        iInc = iCount \ 2
        Do While iInc > 0
            iLast = iStop - iInc
            Do
                iJump = 0
                For iLength = iStart To iLast
                    If aOrdinalPosition(iLength) > aOrdinalPosition(iLength + iInc) Then
                        DataShared.SwapInts(aOrdinalPosition(iLength), aOrdinalPosition(iLength + iInc))
                        DataShared.SwapStrings(aName(iLength), aName(iLength + iInc))
                        iJump = iLength
                    End If
                Next iLength
                iLast = iJump - iInc
            Loop Until iJump = 0
            iInc = iInc \ 2
        Loop
    End Sub

    Private Sub ParseThreePartName(ByVal sName As String, ByRef sCatalog As String, ByRef sSchema As String, ByRef sObjectName As String)
        Dim aResultSplit() As String

        If String.IsNullOrEmpty(sName) Then
            ' The default catalog is the database name when the driver has no file extension, and
            ' empty otherwise. An empty or Nothing name is returned unchanged as the object name.
            If _driver.FileExtension.Length = 0 Then
                sCatalog = _databaseName
            Else
                sCatalog = String.Empty
            End If
            sSchema = String.Empty
            sObjectName = sName
            Exit Sub
        End If

        ' Splitting on the packed separator decides the parts. Two parts are schema and object
        ' under _databaseName. Three parts are catalog, schema and object. One part, or four or
        ' more, falls through to the defaults below with the whole name as the object.
        aResultSplit = Split(sName, StringTable.ReadPackedString(87845))
        Select Case aResultSplit.Length
            Case 2
                sCatalog = _databaseName
                sSchema = aResultSplit(0)
                sObjectName = aResultSplit(1)
                Exit Sub
            Case 3
                sCatalog = aResultSplit(0)
                sSchema = aResultSplit(1)
                sObjectName = aResultSplit(2)
                Exit Sub
        End Select

        ' For an unqualified or over-qualified name, the default catalog follows the same rule as
        ' for an empty name.
        If _driver.FileExtension.Length = 0 Then
            sCatalog = _databaseName
        Else
            sCatalog = String.Empty
        End If
        sSchema = String.Empty
        sObjectName = sName
    End Sub

    ''' <summary>
    ''' Two-part names read as catalog and object, unlike ParseThreePartName, where two parts read
    ''' as schema and object. Any other part count keeps the whole name as the object.
    ''' </summary>
    Private Sub ParseTwoPartName(ByVal sName As String, ByRef sCatalog As String, ByRef sObjectName As String)
        Dim aResultSplit() As String

        If String.IsNullOrEmpty(sName) Then
            If _driver.FileExtension.Length = 0 Then
                sCatalog = _databaseName
            Else
                sCatalog = String.Empty
            End If
            sObjectName = sName
            Exit Sub
        End If

        aResultSplit = Split(sName, StringTable.ReadPackedString(87845))
        If aResultSplit.Length = 2 Then
            sCatalog = aResultSplit(0)
            sObjectName = aResultSplit(1)
            Exit Sub
        End If

        If _driver.FileExtension.Length = 0 Then
            sCatalog = _databaseName
        Else
            sCatalog = String.Empty
        End If
        sObjectName = sName
    End Sub

    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String)
        ' The overload chain defaults to no replace, no erase, no indexes, transactions on, no
        ' truncation and FullDateTime False. Each longer overload supplies one more argument.
        TableCopyTo(Destination, TableSource, TableDestination, False, False, False, True, False, False)
    End Sub

    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean)
        TableCopyTo(Destination, TableSource, TableDestination, ReplaceExist, False, False, True, False, False)
    End Sub

    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean, ByVal EraseData As Boolean)
        TableCopyTo(Destination, TableSource, TableDestination, ReplaceExist, EraseData, False, True, False, False)
    End Sub

    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean, ByVal EraseData As Boolean, ByVal CreateIndexes As Boolean)
        TableCopyTo(Destination, TableSource, TableDestination, ReplaceExist, EraseData, CreateIndexes, True, False, False)
    End Sub

    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean, ByVal EraseData As Boolean, ByVal CreateIndexes As Boolean, ByVal UseTransactions As Boolean)
        TableCopyTo(Destination, TableSource, TableDestination, ReplaceExist, EraseData, CreateIndexes, UseTransactions, False, False)
    End Sub

    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean, ByVal EraseData As Boolean, ByVal CreateIndexes As Boolean, ByVal UseTransactions As Boolean, ByVal TruncateTextFieldsValues As Boolean)
        TableCopyTo(Destination, TableSource, TableDestination, ReplaceExist, EraseData, CreateIndexes, UseTransactions, TruncateTextFieldsValues, False)
    End Sub

    ''' <summary>
    ''' Copies source rows into TableDestination on Destination. Every failed step leaves through
    ''' Exit Sub, which still runs the Finally block. That block ends any explicit-identity mode and
    ''' rolls back the transaction, because bTransaction is cleared only after a commit.
    ''' </summary>
    Public Sub TableCopyTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean, ByVal EraseData As Boolean, ByVal CreateIndexes As Boolean, ByVal UseTransactions As Boolean, ByVal TruncateTextFieldsValues As Boolean, ByVal FullDateTime As Boolean)
        Dim oRecordset As Recordset = Nothing
        Dim bTransaction As Boolean = False
        Dim bIdentityInsert As Boolean = False
        Dim bSequenceReset As Boolean = False
        Dim sIdentityField As String = String.Empty

        Try
            If UseTransactions Then
                Destination.TransBegin()
                bTransaction = True
            End If

            ' A failed delete aborts the copy. A successful delete lets the next check recreate
            ' the table from the source definition.
            If ReplaceExist Then
                If Destination.TableExist(TableDestination) Then
                    If Not Destination.TableDelete(TableDestination) Then
                        Exit Sub
                    End If
                End If
            End If

            ' The table is created from the source field list only when it is absent. Indexes are
            ' copied only for a newly created table, so an existing destination keeps its own
            ' indexes.
            If Not Destination.TableExist(TableDestination) Then
                Dim oFields As Fields = TableFieldsList(TableSource, True, True)
                If Not Destination.TableCreate(TableDestination, oFields) Then
                    Exit Sub
                End If
                If CreateIndexes Then
                    Dim aIndexes() As DataIndex = IndexesList(TableSource)
                    For iIndex As Integer = 0 To aIndexes.Length - 1
                        Dim aIndexFields() As String = IndexFieldsList(TableSource, aIndexes(iIndex).Name)
                        If Not Destination.IndexCreate(TableDestination, aIndexes(iIndex).Name, aIndexes(iIndex).Primaty, aIndexes(iIndex).Unique, aIndexFields) Then
                            Exit Sub
                        End If
                    Next
                End If
            End If

            If EraseData Then
                If Not Destination.ExecuteSQL(StringTable.ReadPackedString(99435) + Destination.FormatSQL(TableDestination, False)) Then
                    Exit Sub
                End If
            End If

            ' The second argument is False only when this source connection is Access.
            oRecordset = Me.Recordset(StringTable.ReadPackedString(83661) + FormatSQL(TableSource, False), ProviderType <> ProviderTypeEnum.Access)
            If oRecordset.IsValid() Then
                ' Maps the source columns to copy: only columns whose names also exist in the
                ' destination table are kept. aFieldIndexes stores each kept column's source
                ' ordinal, and iLastField stays -1 when nothing matches.
                Dim iLastField As Integer = -1
                Dim aFieldNames() As String = New String() {}
                Dim aFieldIndexes() As Integer = New Integer() {}
                Dim oInsert As SQLInsert
                Dim iField As Integer
                Dim oField As Field
                Dim sFieldName As String
                Dim oValue As Object

                For iField = 0 To oRecordset.FieldsCount() - 1
                    If Destination.TableFieldExist(TableDestination, oRecordset.FieldName(iField)) Then
                        iLastField = CShort(iLastField + 1)
                        ReDim Preserve aFieldNames(iLastField)
                        aFieldNames(iLastField) = oRecordset.FieldName(iField)
                        ReDim Preserve aFieldIndexes(iLastField)
                        aFieldIndexes(iLastField) = iField
                    End If
                Next

                oInsert = New SQLInsert(Destination, TableDestination, False, True)

                ' For MSSQL, the first auto-increment field gets the packed statement run around
                ' the table name and is marked to take explicit source values. bIdentityInsert
                ' makes sure the paired closing statement runs afterwards.
                If Destination.ProviderType = ProviderTypeEnum.MSSQL Then
                    For Each oField In oInsert.Fields
                        If oField.AutoIncrement Then
                            Destination.ExecuteSQL(StringTable.ReadPackedString(95758) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(95799))
                            oField.InsertExplicitValue = True
                            bIdentityInsert = True
                            Exit For
                        End If
                    Next
                ElseIf Destination.ProviderType = ProviderTypeEnum.PostgreSql Then
                    For Each oField In oInsert.Fields
                        If oField.AutoIncrement Then
                            oField.InsertExplicitValue = True
                            bSequenceReset = True
                            sIdentityField = Destination.FormatSQL(oField.Name, False)
                            Exit For
                        End If
                    Next
                End If

                Do While Not oRecordset.EOF
                    With oInsert
                        ' Values are cleared per row so a column left unset cannot carry over from
                        ' the previous row.
                        .ClearValues()
                        For iField = 0 To iLastField
                            sFieldName = aFieldNames(iField)
                            oValue = oRecordset(aFieldIndexes(iField))
                            ' Truncation applies only to dtText destination fields: the value is
                            ' formatted as text, then cut to DefinedSize. Example: "Hello world"
                            ' with DefinedSize 5 becomes "Hello". FullDateTime only matters on
                            ' this path.
                            If TruncateTextFieldsValues Then
                                If .Fields(sFieldName).DataType = DataTypeEnum.dtText Then
                                    oValue = Left(DataShared.FormatFieldValue(oValue, DataTypeEnum.dtText, FullDateTime), .Fields(sFieldName).DefinedSize)
                                End If
                            End If
                            .Fields(sFieldName).Value = oValue
                        Next
                        ' A failed insert stops the copy, and Finally rolls back the transaction
                        ' when one was started.
                        If Not .Execute() Then
                            Exit Sub
                        End If
                    End With
                    RaiseEvent TableCopyProgress(oRecordset.Position, oRecordset.RecordCount)
                    oRecordset.MoveNext()
                Loop

                ' The recordset is released and the closing identity or sequence statement is run
                ' before the commit. Clearing the flags keeps Finally from running that statement
                ' a second time.
                oInsert = Nothing
                If oRecordset IsNot Nothing Then
                    oRecordset.Dispose()
                    oRecordset = Nothing
                End If

                If bIdentityInsert Then
                    Destination.ExecuteSQL(StringTable.ReadPackedString(95758) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(95811))
                    bIdentityInsert = False
                ElseIf bSequenceReset Then
                    Destination.ExecuteSQL(StringTable.ReadPackedString(99460) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(99537) + sIdentityField + StringTable.ReadPackedString(99546) + sIdentityField + StringTable.ReadPackedString(99579) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(99594))
                    bSequenceReset = False
                    sIdentityField = String.Empty
                End If
            End If

            ' An invalid source recordset still reaches this commit, so a table created above is
            ' kept with no rows.
            If bTransaction Then
                Destination.TransCommit()
                bTransaction = False
            End If
        Finally
            ' The closing statement runs before the rollback, so explicit-identity mode is ended
            ' on the destination whether the copy succeeded or failed.
            If bIdentityInsert Then
                Destination.ExecuteSQL(StringTable.ReadPackedString(95758) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(95811))
                bIdentityInsert = False
            ElseIf bSequenceReset Then
                Destination.ExecuteSQL(StringTable.ReadPackedString(99460) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(99537) + sIdentityField + StringTable.ReadPackedString(99546) + sIdentityField + StringTable.ReadPackedString(99579) + Destination.FormatSQL(TableDestination, False) + StringTable.ReadPackedString(99594))
                bSequenceReset = False
                sIdentityField = String.Empty
            End If
            If bTransaction Then
                ' The inner Try/Finally resets bTransaction even if TransRollback throws; that
                ' exception still propagates.
                Try
                    Destination.TransRollback()
                Finally
                    bTransaction = False
                End Try
            End If
            If oRecordset IsNot Nothing Then
                oRecordset.Dispose()
                oRecordset = Nothing
            End If
        End Try
    End Sub
End Class
End Namespace
