' Adds database restore, database and driver listing, DataTable loading and modal dialogs to the
' connection. Restore and database listing share one pattern. For the file-based providers
' (ACCESS, SQLite) they work directly on files. For the others they take query text from _driver,
' fill it from a ListDictionary of named values, and then run it as SQL, or pass it to
' CompileAndRun when it has the FUNCTION...() shape. Each Dialog method clears DialogAccepted,
' shows a form and returns the flag afterwards, so only the form can make it report True.
' DriverInit replaces _driver and _providerAssembly, and the query-based paths here read _driver,
' so it has to run before them.
Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.Common
Imports About

Namespace Brarevia.NetData
    Partial Public NotInheritable Class Connection

#Region "Global Vars"

        ''' <summary>
        ''' Cleared by every Dialog method before its form is shown and returned after the form
        ''' closes; because it is Friend, a dialog form in this assembly has to set it to True for
        ''' the method to report acceptance.
        ''' </summary>
        Friend DialogAccepted As Boolean

        ''' <summary>
        ''' Raised with the database name and source path only after a restore completes, on both
        ''' the file-copy path and the query path; it is not raised when the restore returns False
        ''' or throws.
        ''' </summary>
        Public Event DatabaseRestored As DatabaseRestoredEventHandler
        ''' <summary>
        ''' Raised once for each candidate driver in DriversList; the driver is kept only if bAppend
        ''' is still True when the event returns.
        ''' </summary>
        Public Event DriverListFilter As DriverListFilterEventHandler

#End Region

#Region "Method Functions and Subs"

#Region "Database Functions"


        ''' <summary>
        ''' Returns False as soon as any step fails, throws when the driver defines no restore
        ''' queries, and returns True after all queries have run or the expansion has ended early on
        ''' empty text.
        ''' </summary>
        Public Function DatabaseRestore(ByVal DBName As String, ByVal sSource As String) As Boolean

            Dim sSQL As String
            Dim oValue As Object = Nothing
            Dim sRestoreQueryName As String
            Dim iRestoreQueries() As String
            Dim sDBPath As String
            Dim bSplitTables As Boolean
            Dim bRestoreFromDirectory As Boolean
            Dim sTablesPath As String
            Dim diParams As ListDictionary

            DatabaseRestore = False

            ' For file-based providers the restore is a plain file replacement: DBName is the
            ' destination file path and sSource is the file copied over it.
            If ProviderType = ProviderTypeEnum.ACCESS OrElse ProviderType = ProviderTypeEnum.SQLite Then 'ACCESS Database to copy
                If Not ReplaceDatabaseFile(DBName, sSource) Then Return False
                RaiseEvent DatabaseRestored(DBName, sSource)
                Return True
            End If

            ' The templates run in the order the driver lists them, so a later query can depend on
            ' the effects of an earlier one, such as a database created first.
            iRestoreQueries = _driver.RestoreQueries
            If iRestoreQueries IsNot Nothing AndAlso iRestoreQueries.Length > 0 Then
                bSplitTables = _driver.RestorePerTable
                bRestoreFromDirectory = _driver.RestoreFromDirectory

                ' Built once, before the loops, from DBName and _systemDatabaseName, and handed to
                ' every template under the DBPATH key.
                sDBPath = BuildDriverConnectionString(DBName, _systemDatabaseName, String.Empty, False)

                ' Per-table mode looks for a file named after each table in the folder of sSource:
                ' for sSource "C:\bk\db.bak" and table "Orders" it checks "C:\bk\Orders.mdf".
                ' Tables with no such file are skipped without error, so a folder with no matching
                ' files still ends with True.
                If bSplitTables Then
                    For Each sTable In TablesList()
                        sTablesPath = IO.Path.GetDirectoryName(sSource)
                        ' The backslash is added only when it is missing, so a root folder such as
                        ' "C:\" does not end up with two.
                        If Not sTablesPath.EndsWith("\") Then sTablesPath &= "\"
                        sTablesPath &= sTable & ".mdf"
                        If Not IO.File.Exists(sTablesPath) Then
                            Continue For
                        End If


                        If bRestoreFromDirectory Then 'If supports restore from SQL Server directory, just specify the path
                            ' Doubles every separator before the path goes into TABLESPATH, so
                            ' "C:\bk\Orders.mdf" becomes "C:\\bk\\Orders.mdf".
                            sTablesPath = sTablesPath.Replace("\", "\\")
                        End If

                        For Each sRestoreQueryName In iRestoreQueries
                            ' A fresh dictionary is built for each table and query, so TableName
                            ' and TABLESPATH always match the current table. The same dictionary
                            ' goes to ApplyParameterList and, for function text, to CompileAndRun.
                            diParams = New ListDictionary
                            diParams.Add("DBName", DBName)
                            diParams.Add("TableName", sTable)
                            diParams.Add("DBPATH", sDBPath)
                            diParams.Add("DBFILE", _databaseName)
                            diParams.Add("DBFVER", _systemDatabaseName)
                            diParams.Add("DBLCID#", _userName)
                            diParams.Add("DBCompatibilityLevel", _userPassword)
                            diParams.Add("TABLESPATH", sTablesPath)
                            sSQL = ApplyParameterList(sRestoreQueryName, diParams)
                            ' An empty expansion leaves the query loop for this table only; the
                            ' next table is still processed and the restore can still report True.
                            If sSQL.Length = 0 Then
                                Exit For
                            End If

                            ' Text that starts with FUNCTION and ends with "()" is not sent as
                            ' SQL. It goes to CompileAndRun with the same parameters, and a
                            ' Nothing result or one converting to False stops the whole restore
                            ' with False.
                            If sSQL.StartsWith("FUNCTION") = True AndAlso sSQL.EndsWith("()") = True Then
                                oValue = CompileAndRun(sSQL, diParams)
                                If oValue Is Nothing Then
                                    'Something goes wrong in the function, exit
                                    Return False
                                End If
                                If CBool(oValue) = False Then
                                    Return False
                                End If
                                Continue For
                            End If

                            'Executes the current String (ex: CREATE DATABASE)
                            If ExecuteSqlCommand(sSQL, True) = False Then
                                Return False
                            End If
                        Next
                    Next
                Else
                    ' Whole-database mode builds a single dictionary shared by all the queries. It
                    ' has no TableName key, and TABLESPATH is sSource itself without any backslash
                    ' doubling.
                    diParams = New ListDictionary
                    diParams.Add("DBName", DBName)
                    diParams.Add("DBPATH", sDBPath)
                    diParams.Add("DBFILE", _databaseName)
                    diParams.Add("DBFVER", _systemDatabaseName)
                    diParams.Add("DBLCID#", _userName)
                    diParams.Add("DBCompatibilityLevel", _userPassword)
                    diParams.Add("TABLESPATH", sSource)
                    For Each sRestoreQueryName In iRestoreQueries
                        sSQL = ApplyParameterList(sRestoreQueryName, diParams)
                        ' An empty expansion here skips the remaining queries, but the event below
                        ' is still raised and the method returns True.
                        If sSQL.Length = 0 Then
                            Exit For
                        End If


                        If sSQL.StartsWith("FUNCTION") = True AndAlso sSQL.EndsWith("()") = True Then
                            oValue = CompileAndRun(sSQL, diParams)
                            If oValue Is Nothing Then
                                'Something goes wrong in the function, exit
                                Return False
                            End If
                            If CBool(oValue) = False Then
                                Return False
                            End If
                            Continue For
                        End If

                        'Executes the current String (ex: CREATE DATABASE)
                        If ExecuteSqlCommand(sSQL, True) = False Then
                            Return False
                        End If
                    Next
                End If

                ' Reached only when no query or function reported failure.
                RaiseEvent DatabaseRestored(DBName, sSource)
                DatabaseRestore = True
            Else
                ' With no restore queries the method throws instead of returning False, so callers
                ' have to handle both outcomes.
                Throw New Exception("Unable to restore database: no queries defined")
            End If

        End Function
        ''' <summary>
        ''' Closes the connection, renames an existing destination to "&lt;name&gt;.old" in the same
        ''' folder, copies the source over it and reopens the connection. For example,
        ''' "C:\data\shop.mdb" is kept as "C:\data\shop.old". Exceptions from the file calls
        ''' propagate, and True is set only after the copy.
        ''' </summary>
        Private Function ReplaceDatabaseFile(ByVal sDestination As String, ByVal sSource As String) As Boolean

            Dim bDBOpened As Boolean = False
            Dim sDBBackupName As String = String.Empty

            Try

                ReplaceDatabaseFile = False

                ' Checked before ReleaseResources, so a missing source throws while the connection
                ' is still untouched and the Finally block does not reopen it.
                If Not IO.File.Exists(sSource) Then
                    Throw New Exception("Source database file '" & sSource & "' not exists.")
                End If

                ReleaseResources(False)
                ' Set immediately after the release, so the Finally block calls Open() whether the
                ' rename and copy succeed or throw.
                bDBOpened = True

                If IO.File.Exists(sDestination) Then

                    sDBBackupName = IO.Path.GetDirectoryName(sDestination)
                    If Not sDBBackupName.EndsWith("\") Then sDBBackupName &= "\"
                    sDBBackupName &= IO.Path.GetFileNameWithoutExtension(sDestination) & ".old"
                    ' Any earlier backup with the same name is deleted first, because File.Move
                    ' fails when the target exists.
                    If IO.File.Exists(sDBBackupName) Then
                        IO.File.Delete(sDBBackupName)
                    End If
                    ' Once the destination has been moved away, File.Copy without overwrite can
                    ' create it again.
                    IO.File.Move(sDestination, sDBBackupName)
                End If

                IO.File.Copy(sSource, sDestination)
                ReplaceDatabaseFile = True

            Finally
                If bDBOpened Then
                    bDBOpened = False
                    Open()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Returns sorted database names, or file paths for file-based providers. It returns an
        ''' empty array when no extensions are configured or a function yields Nothing. It throws
        ''' when a server driver has no listing query, and other exceptions propagate because the
        ''' Try block has no Catch.
        ''' </summary>
        Public Function DatabasesList() As String()

            Dim cmdHelper As Command = Nothing
            Dim dtbHelper As System.Data.DataTable = Nothing
            Dim sFilterColumnName As String = String.Empty
            Dim sElements As String() = {}
            Dim oValue As Object = Nothing
            Dim iElements As Integer = -1
            Dim sColumnValue As String = String.Empty
            Dim sPath As String = String.Empty
            Dim sHideList As String() = {}
            Dim sSQL As String = String.Empty

            ' The empty array is the default result for any return path that does not replace it.
            DatabasesList = sElements
            Try

                ' DatabasesListExcludes is read as a semicolon-separated list of names to leave out of
                ' the result.
                If Not String.IsNullOrEmpty(_driver.DatabasesListExcludes) Then
                    ' Excluded names are later matched case-insensitively through
                    ' IndexOfIgnoreCase; the file-based branch does not apply this list.
                    sHideList = Split(_driver.DatabasesListExcludes, ";")
                End If

                ' For file-based providers the databases are the files in one folder, so no query
                ' is run.
                If ProviderType = ProviderTypeEnum.ACCESS OrElse ProviderType = ProviderTypeEnum.SQLite Then 'ACCESS Database to copy

                    'Special Case: Access, retrieve the MDB list
                    If _dataSource.Length > 0 Then
                        ' The search folder is taken from _dataSource first, then _databaseName,
                        ' then the folder of this assembly.
                        sPath = IO.Path.GetDirectoryName(_dataSource)
                    ElseIf _databaseName.Length > 0 Then
                        sPath = IO.Path.GetDirectoryName(_databaseName)
                    Else
                        sPath = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
                    End If
                    ' A trailing backslash is added so the folder path ends with a separator
                    ' before the file search.
                    If Not sPath.EndsWith("\") Then
                        sPath &= "\"
                    End If

                    ' FileExtension is read as a semicolon-separated list of extensions, e.g.
                    ' "mdb;accdb" searches *.mdb and *.accdb. Full paths are returned, and with no
                    ' extensions the list is empty.
                    If Not String.IsNullOrEmpty(_driver.FileExtension) Then
                        Dim sDatabasesCopyFilters As String() = Split(_driver.FileExtension, ";")
                        Dim lstFolders As New List(Of String)
                        For Each sFilterfile In sDatabasesCopyFilters
                            For Each sFile In IO.Directory.GetFiles(sPath, "*." & sFilterfile)
                                'Avoid double files with different case
                                If Not lstFolders.Exists(Function(sItem) String.Equals(sItem, sFile, StringComparison.OrdinalIgnoreCase)) Then
                                    lstFolders.Add(sFile)
                                End If
                            Next
                        Next
                        sElements = lstFolders.ToArray
                        ' Array.Sort with no comparer uses the default culture-sensitive string
                        ' ordering.
                        Array.Sort(sElements)
                    End If

                    Return sElements
                End If

                ' DatabasesListQuery holds the listing command, and DatabasesNameColumn names the column
                ' read from each row. An empty DatabasesListQuery throws below instead of returning an
                ' empty list.
                sSQL = _driver.DatabasesListQuery
                If sSQL.Length > 0 Then

                    'prende quale colonna estrarre dall' oggetto recordset
                    sFilterColumnName = _driver.DatabasesNameColumn

                    Dim diParams As New ListDictionary
                    diParams.Add("DBPATH", ConnectionStringDriver(False))
                    diParams.Add("DBFILE", _databaseName)
                    diParams.Add("DBFVER", _systemDatabaseName)
                    diParams.Add("DBLCID#", _userName)
                    diParams.Add("DBCompatibilityLevel", _userPassword)

                    If sSQL.StartsWith("SELECT ") AndAlso sSQL.Contains("""") Then
                        ' Only text with a double quote comes here, so index 1 exists. A query
                        ' without one runs below as a command.
                        ' Element 1 gets the parameters and is parsed into restriction values, and
                        ' element 0 is passed as the first argument to OpenSchemaTable.
                        Dim sTableNames As String() = Split(sSQL.Substring(1), """")
                        Dim oParams As Object() = {}
                        sSQL = ReplaceNamedValues(sTableNames(1), diParams)
                        ParseRecord(sSQL, oParams)
                        dtbHelper = OpenSchemaTable(sTableNames(0), oParams)

                        ' Each row contributes the value of the DatabasesNameColumn column unless
                        ' that value is in the exclude list; kept values are appended one at a
                        ' time.
                        For Each dtrResult As DataRow In dtbHelper.Rows

                            sColumnValue = DataShared.ToStringOrEmpty(dtrResult(sFilterColumnName))

                            If DataShared.IndexOfIgnoreCase(sHideList, sColumnValue) <> -1 Then
                                Continue For
                            End If

                            ' iElements starts at -1, so the first kept name lands at index 0 and
                            ' the array always has exactly as many slots as names kept.
                            iElements += 1
                            ReDim Preserve sElements(iElements)
                            sElements(iElements) = sColumnValue
                        Next

                        'Sort the array
                        Array.Sort(sElements)

                        Return sElements
                    End If

                    'Se lo stesso driver ha bisogno di sostituire la stringa nell'Sql
                    'Usualmente (SQL-Server e Access adp)- l'SQL usato per recuperare il listato
                    'fa riferimento a tabelle di sistema dove i nomi dei database sono memorizzati
                    sSQL = ApplyParameterList(sSQL, diParams)

                    ' Function-shaped text is run through CompileAndRun, and its result is cast to
                    ' a String array. A Nothing result gives the empty array, and the exclude list
                    ' is not applied to this result.
                    If sSQL.StartsWith("FUNCTION") = True AndAlso sSQL.EndsWith("()") = True Then
                        oValue = CompileAndRun(sSQL, diParams)
                        If oValue Is Nothing Then
                            Return sElements 'An error occours: return empty array
                        End If
                        sElements = CType(oValue, String())

                        'Sort the array
                        Array.Sort(sElements)

                        Return sElements
                    End If

                    'Esegue il comando ritornando un datareader (un recordset di sola lettura forward only)
                    cmdHelper = CreateCommand(sSQL, True)
                    ' The whole result set is loaded into a DataTable before the rows are read;
                    ' the table and the command are disposed in the Finally block below.
                    dtbHelper = DataTable(cmdHelper)

                    For Each dtrResult As DataRow In dtbHelper.Rows

                        sColumnValue = DataShared.ToStringOrEmpty(dtrResult(sFilterColumnName))

                        If DataShared.IndexOfIgnoreCase(sHideList, sColumnValue) <> -1 Then
                            Continue For
                        End If

                        iElements += 1
                        ReDim Preserve sElements(iElements)
                        sElements(iElements) = sColumnValue
                    Next

                    'Sort the array
                    Array.Sort(sElements)

                    Return sElements
                End If

                ' Reached only when DatabasesListQuery is empty.
                Throw New Exception("List of databases on server not defined by Driver.")

            Finally
                ' Disposes whichever helpers were created, on every return and on exceptions,
                ' because several branches return from inside the Try block.
                If dtbHelper IsNot Nothing Then
                    dtbHelper.Dispose()
                    dtbHelper = Nothing
                End If
                If cmdHelper IsNot Nothing Then
                    cmdHelper.Dispose()
                    cmdHelper = Nothing
                End If
            End Try

        End Function

        ''' <summary>
        ''' Shorthand for the overload below, with extended schema information turned off.
        ''' </summary>
        Public Function DataReader(ByVal oCommand As Command) As DataReader
            Return Me.DataReader(oCommand, False)
        End Function
        Public Function DataReader(ByVal oCommand As Command, ByVal ExtendedSchemaInfo As Boolean) As DataReader

            ' A missing command is reported as a general exception before any call is made on it.
            If oCommand Is Nothing Then
                Throw New Exception("Command not defined.")
            End If

            Return oCommand.ExecuteReader(ExtendedSchemaInfo)

        End Function

        ''' <summary>
        ''' Shorthand for the overload below that leaves the table unnamed.
        ''' </summary>
        Public Function DataTable(ByVal oCommand As Command) As System.Data.DataTable
            Return DataTable(oCommand, String.Empty)
        End Function
        ''' <summary>
        ''' Loads every row of the command's result into a new DataTable that the caller owns and
        ''' has to dispose. If the fill fails, the partly built table is disposed and the exception
        ''' is thrown again.
        ''' </summary>
        Public Function DataTable(ByVal oCommand As Command, ByVal TableName As String) As System.Data.DataTable

            Dim dtbHelper As System.Data.DataTable = Nothing
            Dim bError As Boolean = False

            ' For ACCESS, the reader's Source is passed to the OleDbDataAdapter.Fill overload that
            ' takes an ADO Recordset or Record object. Other providers fill through the adapter
            ' returned by DataAdapter(oCommand).
            If ProviderType = ProviderTypeEnum.ACCESS Then
                Using drdHelper As DataReader = Me.DataReader(oCommand)
                    Using odaHelper As New OleDbDataAdapter
                        Try
                            ' An empty TableName gives an unnamed table; any other value becomes
                            ' the table's name.
                            If TableName.Length > 0 Then
                                dtbHelper = New System.Data.DataTable(TableName)
                            Else
                                dtbHelper = New System.Data.DataTable
                            End If
                            odaHelper.Fill(dtbHelper, drdHelper.Source)
                        Catch ex As Exception
                            bError = True
                            Throw ex
                        Finally
                            If bError Then
                                bError = False
                                If dtbHelper IsNot Nothing Then
                                    dtbHelper.Dispose()
                                    dtbHelper = Nothing
                                End If
                            End If
                        End Try
                    End Using
                    drdHelper.Close()
                End Using
            Else
                Using dadHelper As DbDataAdapter = DataAdapter(oCommand)
                    Try
                        If TableName.Length > 0 Then
                            dtbHelper = New System.Data.DataTable(TableName)
                        Else
                            dtbHelper = New System.Data.DataTable
                        End If
                        dadHelper.Fill(dtbHelper)
                    Catch ex As Exception
                        bError = True
                        Throw ex
                    Finally
                        If bError Then
                            bError = False
                            If dtbHelper IsNot Nothing Then
                                dtbHelper.Dispose()
                                dtbHelper = Nothing
                            End If
                        End If
                    End Try
                End Using
            End If

            Return dtbHelper

        End Function
        ''' <summary>
        ''' Shorthand for the overload below that leaves the table unnamed.
        ''' </summary>
        Public Function DataTable(ByVal Source As String) As System.Data.DataTable
            Return DataTable(Source, String.Empty)
        End Function
        ''' <summary>
        ''' Wraps the text in a Command that is disposed once the fill returns. The filled DataTable
        ''' does not depend on the command, so the returned table stays usable.
        ''' </summary>
        Public Function DataTable(ByVal Source As String, ByVal TableName As String) As System.Data.DataTable

            Using cmdHelper As Command = Me.Command(Source)
                Return DataTable(cmdHelper, TableName)
            End Using

        End Function

        ''' <summary>
        ''' Maps an ADO.NET DbType to the matching ADODB.DataTypeEnum value as an Integer. For
        ''' example, DbType.String gives adVarWChar and DbType.AnsiString gives adVarChar.
        ''' </summary>
        Private Function MapDbTypeToCode(ByVal dbtADO As DbType) As Integer


            Select Case dbtADO
                Case DbType.Int64
                    Return ADODB.DataTypeEnum.adBigInt
                Case DbType.Binary
                    Return ADODB.DataTypeEnum.adBinary
                Case DbType.Boolean
                    Return ADODB.DataTypeEnum.adBoolean
                Case DbType.AnsiStringFixedLength
                    Return ADODB.DataTypeEnum.adChar
                Case DbType.AnsiString
                    Return ADODB.DataTypeEnum.adVarChar
                Case DbType.Decimal
                    Return ADODB.DataTypeEnum.adDecimal
                Case DbType.DateTime
                    Return ADODB.DataTypeEnum.adDate
                Case DbType.Time
                    Return ADODB.DataTypeEnum.adDBTime
                Case DbType.Double
                    Return ADODB.DataTypeEnum.adDouble
                Case DbType.Guid
                    Return ADODB.DataTypeEnum.adGUID
                Case DbType.Int32
                    Return ADODB.DataTypeEnum.adInteger
                Case DbType.String
                    Return ADODB.DataTypeEnum.adVarWChar
                Case DbType.VarNumeric
                    Return ADODB.DataTypeEnum.adVarNumeric
                Case DbType.Single
                    Return ADODB.DataTypeEnum.adSingle
                Case DbType.Int16
                    Return ADODB.DataTypeEnum.adSmallInt
                Case DbType.SByte
                    Return ADODB.DataTypeEnum.adTinyInt
                Case DbType.Byte
                    Return ADODB.DataTypeEnum.adUnsignedTinyInt
                Case DbType.UInt64
                    Return ADODB.DataTypeEnum.adUnsignedBigInt
                Case DbType.UInt32
                    Return ADODB.DataTypeEnum.adUnsignedInt
                Case DbType.UInt16
                    Return ADODB.DataTypeEnum.adUnsignedSmallInt

                ' Every DbType without its own case falls here, including Object, Date, Currency
                ' and StringFixedLength, so all of them map to adVariant.
                Case Else 'DbType.Object
                    Return ADODB.DataTypeEnum.adVariant
            End Select

        End Function


        ''' <summary>
        ''' Every DialogBackup overload ends in the four-argument form; a Nothing owner shows the
        ''' dialog without a parent window.
        ''' </summary>
        Public Function DialogBackup() As Boolean
            Return DialogBackup(Nothing, String.Empty, String.Empty)
        End Function
        Public Function DialogBackup(ByVal FrmOwner As Form) As Boolean
            Return DialogBackup(FrmOwner, String.Empty, String.Empty)
        End Function
        Public Function DialogBackup(ByVal FrmOwner As Form, ByVal DBName As String) As Boolean
            Return DialogBackup(FrmOwner, DBName, String.Empty)
        End Function
        Public Function DialogBackup(ByVal FrmOwner As Form, ByVal DBName As String, ByVal sFile As String) As Boolean

            DialogAccepted = False
            ' The form is disposed when the Using block ends, so it has to set DialogAccepted
            ' before it closes for the result to be True.
            Using DlgCnx As New BackupForm

                'Define the current connection
                If DBName.Length = 0 Then
                    ' An empty DBName falls back to the current database name.
                    DlgCnx.PrepareForConnection(Me, _databaseName, sFile)
                Else
                    DlgCnx.PrepareForConnection(Me, DBName, sFile)
                End If

                If FrmOwner Is Nothing Then
                    DlgCnx.ShowDialog()
                Else
                    DlgCnx.ShowDialog(CType(FrmOwner, IWin32Window))
                End If
            End Using
            Return DialogAccepted

        End Function

        Public Function DialogConnect() As Boolean
            Return DialogConnect(Nothing, False)
        End Function
        Public Function DialogConnect(ByVal FrmOwner As Form) As Boolean
            Return DialogConnect(FrmOwner, False)
        End Function
        ''' <summary>
        ''' CreateDatabaseMode is passed to the dialog through ApplyConnection; the result is
        ''' whatever the dialog leaves in DialogAccepted.
        ''' </summary>
        Public Function DialogConnect(ByVal FrmOwner As Form, ByVal CreateDatabaseMode As Boolean) As Boolean

            DialogAccepted = False
            Using DlgCnx As New ConnectionDialog
                With DlgCnx
                    .ApplyConnection(Me, CreateDatabaseMode)
                    If FrmOwner Is Nothing Then
                        .ShowDialog()
                    Else
                        .ShowDialog(CType(FrmOwner, IWin32Window))
                    End If
                End With
            End Using
            Return DialogAccepted

        End Function
        Public Function DialogDrivers() As Boolean
            Return DialogDrivers(Nothing)
        End Function
        ''' <summary>
        ''' Uses the same DialogAccepted contract as the other dialogs, but disposes the form with
        ''' an explicit call instead of a Using block.
        ''' </summary>
        Public Function DialogDrivers(ByVal FrmOwner As Form) As Boolean

            DialogAccepted = False
            Dim DlgCnx As New DriverSelectDialog
            DlgCnx.SetConnection(Me)
            If FrmOwner Is Nothing Then
                DlgCnx.ShowDialog()
            Else
                DlgCnx.ShowDialog(CType(FrmOwner, IWin32Window))
            End If
            DlgCnx.Dispose()
            DlgCnx = Nothing
            Return DialogAccepted

        End Function

        Public Function DialogRestore() As Boolean
            Return DialogRestore(Nothing, String.Empty, String.Empty)
        End Function
        Public Function DialogRestore(ByVal FrmOwner As Form) As Boolean
            Return DialogRestore(FrmOwner, String.Empty, String.Empty)
        End Function
        Public Function DialogRestore(ByVal FrmOwner As Form, ByVal DBName As String) As Boolean
            Return DialogRestore(FrmOwner, DBName, String.Empty)
        End Function
        ''' <summary>
        ''' Every DialogRestore overload ends in this form; the dialog is loaded with this
        ''' connection, the target database and the optional file before it is shown.
        ''' </summary>
        Public Function DialogRestore(ByVal FrmOwner As Form, ByVal DBName As String, ByVal sFile As String) As Boolean

            DialogAccepted = False
            Using DlgCnx As New RestoreDialog

                'Define the current connection
                If DBName.Length = 0 Then
                    ' An empty DBName falls back to the current database name.
                    DlgCnx.LoadDatabases(Me, _databaseName, sFile)
                Else
                    DlgCnx.LoadDatabases(Me, DBName, sFile)
                End If

                If FrmOwner Is Nothing Then
                    DlgCnx.ShowDialog()
                Else
                    DlgCnx.ShowDialog(CType(FrmOwner, IWin32Window))
                End If
            End Using
            Return DialogAccepted

        End Function

        Public Function DriverInit(ByVal sDriverName As String) As Boolean
            Return DriverInit(sDriverName, False)
        End Function
        ''' <summary>
        ''' Closes any open connection and drops the current driver and provider. It then finds the
        ''' class for the driver name, creates it from this assembly, selects the driver and gets
        ''' the provider through the driver's default member. It returns True or throws and never
        ''' returns False, and the connection stays closed afterwards.
        ''' </summary>
        Public Function DriverInit(ByVal sDriverName As String, ByVal bUnicode As Boolean) As Boolean

            Dim sClassName As String

            'close possible existing connection
            ReleaseResources(False)

            If _providerAssembly IsNot Nothing Then
                _providerAssembly = Nothing
            End If
            If _driver IsNot Nothing Then
                _driver = Nothing
            End If
            ' An unknown driver name gives an empty class name, which is reported as an exception
            ' before anything is created.
            sClassName = DataShared.FindProviderClassName(sDriverName)
            If sClassName.Length = 0 Then
                Throw New Exception("Driver '" & sDriverName & "' not exists.")
            End If
            'crea una nuova istanza della classe
            _driver = CType(System.Reflection.Assembly.GetExecutingAssembly.CreateInstance(sClassName), IConnectionSettings)
            'Assign the selected Driver Name
            _driver.SelectDriver(sDriverName, bUnicode)
            'Create and store a reference to the Driver routines
            _providerAssembly = _driver(_driver.ProviderName)
            ' The provider lookup has to succeed, because the connection methods depend on
            ' _providerAssembly.
            If _providerAssembly Is Nothing Then
                Throw New Exception("Unable to implements Driver interface for '" & Me.DriverName & "' not exists.")
            End If
            ' Overwrites any user name set earlier, so credentials have to be assigned after
            ' DriverInit.
            _userName = _driver.DefaultUserName

            Return True

        End Function

        ''' <summary>
        ''' Scans every class in this assembly that implements IConnectionSettings and creates one
        ''' instance of each. Each entry in its AvailableDrivers becomes a DataDriver, which is
        ''' offered to DriverListFilter handlers, and the kept drivers are sorted before return.
        ''' </summary>
        Public Function DriversList() As DataDriver()

            Dim arrDrivers() As DataDriver = {}
            Dim DriverListPointer As Integer = -1
            Dim driverAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim driverType As System.Type
            Dim driverArray As System.Type()
            Dim oCustomDriver As IConnectionSettings
            Dim oDataDriver As DataDriver

            driverArray = driverAsm.GetTypes()
            For Each driverType In driverArray

                If driverType.IsClass = True Then
                    ' The interface is looked up by its full name, so only classes implementing
                    ' this exact IConnectionSettings are considered.
                    If IsNothing(driverType.GetInterface(GetType(IConnectionSettings).FullName)) = False Then
                        oCustomDriver = CType(driverAsm.CreateInstance(driverType.FullName), IConnectionSettings)
                        For iDriverPointer As Integer = 0 To oCustomDriver.AvailableDrivers.Count - 1
                            'crea una nuova istanza della classe
                            oDataDriver = New DataDriver(oCustomDriver.AvailableDrivers.Item(iDriverPointer).DriverName, oCustomDriver.AvailableDrivers.Item(iDriverPointer).ProviderName, oCustomDriver.AvailableDrivers.Item(iDriverPointer).ProviderType)

                            ' Reset to True for each driver, so one driver's rejection does not
                            ' carry over to the next.
                            Dim bAppend As Boolean = True

                            RaiseEvent DriverListFilter(oDataDriver, bAppend)

                            If bAppend = True Then
                                DriverListPointer += 1
                                ReDim Preserve arrDrivers(DriverListPointer)
                                arrDrivers(DriverListPointer) = oDataDriver
                            End If
                        Next

                        oCustomDriver = Nothing
                    End If
                End If
            Next

            ' Orders the collected drivers in place before the array is returned.
            SortDrivers(arrDrivers)

            Return arrDrivers

        End Function

#End Region

#End Region

    End Class
End Namespace
