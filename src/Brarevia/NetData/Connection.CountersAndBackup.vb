' Computes counter values from a column's current maximum, builds provider-specific parameters and
' data adapters, and backs up or re-passwords databases. Each counter method builds a "Select
' Max(...)" query through CreateCommand, reads one scalar and disposes the command in a Finally
' block. CreateParameter and DataAdapter branch on ProviderType: Access uses ADODB and OleDb types
' directly, while other providers get objects created by class name from _providerAssembly through
' CreateProviderInstance, with the names taken from _driver. DatabaseBackup copies the file for
' Access and SQLite through BackupDatabaseFile, which releases and reopens the connection around
' the copy. Other providers run the driver's backup statement templates once per table or once
' overall, then raise DatabaseBackuped. DatabaseChangePassword works only for Access, through
' late-bound ADOX COM objects that are released in Finally.
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports Brarevia.NetData.ComfortUtils
Imports Brarevia.NetData.FieldType

Namespace Brarevia.NetData

    Partial Public NotInheritable Class Connection
        Implements System.IDisposable

        ''' <summary>
        ''' Assembly in which CreateProviderInstance looks up parameter and data adapter classes by
        ''' name; while it is Nothing, the non-Access branches of CreateParameter and DataAdapter
        ''' fail with a NullReferenceException.
        ''' </summary>
        Private _providerAssembly As System.Reflection.Assembly

#Region "Eventos"
        ''' <summary>
        ''' Raised with the database name and the requested destination, and only after a backup
        ''' path has finished; an early exit or an exception skips it.
        ''' </summary>
        Public Event DatabaseBackuped As DatabaseBackupedEventHandler
#End Region

#Region "Public methods"

        ''' <summary>
        ''' Passes an empty filter, so the query has no WHERE clause.
        ''' </summary>
        Public Function CounterValue(ByVal TableName As String,
                                        ByVal FieldName As String) As Integer
            Return CounterValue(TableName, FieldName, String.Empty)
        End Function

        ''' <summary>
        ''' Returns the current maximum plus one, or 1 when the table has no rows, because Max then
        ''' yields DBNull; for example, a maximum of 41 gives 42. WhereClause is appended verbatim
        ''' after " WHERE ", unlike the names that go through FormatSQL, and a Nothing filter throws
        ''' at .Length. Query errors propagate because there is no Catch, but the command is still
        ''' disposed.
        ''' </summary>
        Public Function CounterValue(ByVal TableName As String,
                                        ByVal FieldName As String,
                                        ByVal WhereClause As String) As Integer
            CounterValue = 0
            Dim cmd As Command = Nothing

            Try
                Dim sSql As String = "Select Max(" & FormatSQL(FieldName, False) & ") from " & FormatSQL(TableName, False)
                If (WhereClause.Length > 0) Then
                    sSql += " WHERE " & WhereClause
                End If
                cmd = Me.CreateCommand(sSql, False)
                Dim res As Object = cmd.ExecuteScalar()
                If (res IsNot Nothing) Then
                    If Not IsDBNull(res) Then
                        ' CInt throws an OverflowException when the maximum is outside the Integer
                        ' range; CounterValueLong covers wider columns.
                        CounterValue = CInt(res) + 1
                    Else
                        CounterValue = 1
                    End If
                Else
                    CounterValue = 1
                End If
            Finally
                If cmd IsNot Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Unlike CounterValue, returns the current maximum itself rather than the maximum plus
        ''' one, and takes no filter. Example: a maximum of 41 gives 41, an empty table keeps the
        ''' initial 0, and any error while querying or converting is caught and gives 1.
        ''' </summary>
        Public Function CounterValueIdentity(ByVal TableName As String,
                                        ByVal FieldName As String) As Integer
            Dim cmd As Command = Nothing
            CounterValueIdentity = 0

            Try
                cmd = Me.CreateCommand("Select Max(" & FormatSQL(FieldName, False) & ") from " & FormatSQL(TableName, False), False)
                Try
                    Dim res As Object = cmd.ExecuteScalar()
                    If (res IsNot Nothing) Then
                        If Not IsDBNull(res) Then
                            CounterValueIdentity = CInt(res)
                        End If
                    End If
                Catch ex As Exception
                    ' A caught failure yields 1, the same value a table whose maximum is 1
                    ' returns, so callers cannot tell the two apart from the result.
                    CounterValueIdentity = 1
                End Try
            Finally
                If cmd IsNot Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Long counterpart of CounterValueIdentity with the same cases: the maximum as it stands,
        ''' 0 for an empty table, 1 on any caught error.
        ''' </summary>
        Public Function CounterValueIdentityLong(ByVal TableName As String,
                                                 ByVal FieldName As String) As Long
            Dim cmd As Command = Nothing
            CounterValueIdentityLong = 0

            Try
                cmd = Me.CreateCommand("Select Max(" & FormatSQL(FieldName, False) & ") from " & FormatSQL(TableName, False), False)
                Try
                    Dim res As Object = cmd.ExecuteScalar()
                    If (res IsNot Nothing) Then
                        If Not IsDBNull(res) Then
                            CounterValueIdentityLong = CLng(res)
                        End If
                    End If
                Catch ex As Exception
                    CounterValueIdentityLong = 1
                End Try
            Finally
                If cmd IsNot Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Passes an empty filter, so the query has no WHERE clause.
        ''' </summary>
        Public Function CounterValueLong(ByVal TableName As String,
                                        ByVal FieldName As String) As Long
            Return CounterValueLong(TableName, FieldName, String.Empty)
        End Function

        ''' <summary>
        ''' Long counterpart of CounterValue: the maximum plus one, or 1 when Max yields DBNull; for
        ''' example, 4294967296 gives 4294967297. Errors propagate after the command is disposed.
        ''' </summary>
        Public Function CounterValueLong(ByVal TableName As String,
                                        ByVal FieldName As String, ByVal WhereClause As String) As Long
            CounterValueLong = 0
            Dim cmd As Command = Nothing
            Try
                Dim sSql As String = "Select Max(" & FormatSQL(FieldName, False) & ") from " & FormatSQL(TableName, False)
                If WhereClause.Length > 0 Then
                    sSql += " WHERE " & WhereClause
                End If
                cmd = Me.CreateCommand(sSql, False)
                Dim res As Object = cmd.ExecuteScalar()
                If (res IsNot Nothing) Then
                    If Not IsDBNull(res) Then
                        CounterValueLong = CLng(res) + 1
                    Else
                        CounterValueLong = 1
                    End If
                Else
                    CounterValueLong = 1
                End If
            Finally
                If cmd IsNot Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Returns Object because the Access branch produces an ADODB.Parameter while every other
        ''' provider gets a DbParameter. The two branches treat size differently: Access turns any
        ''' size of zero or less into 1, and the others skip only -1. In both branches a Nothing
        ''' value leaves Value unset.
        ''' </summary>
        Friend Function CreateParameter(ByVal sParameterName As String,
                                  ByVal iParameterDirection As ParameterDirection,
                                  ByVal oParameterType As DbType,
                                  ByVal oValue As Object, ByVal iParameterSize As Integer) As Object
            If (Me.ProviderType = ProviderTypeEnum.Access) Then
                Dim NewParameter As New ADODB.Parameter
                NewParameter.Name = sParameterName
                ' ADO.NET directions are mapped one to one onto ADODB directions; any other value
                ' becomes adParamUnknown.
                Select Case iParameterDirection
                    Case Data.ParameterDirection.Input
                        NewParameter.Direction = ADODB.ParameterDirectionEnum.adParamInput
                    Case Data.ParameterDirection.InputOutput
                        NewParameter.Direction = ADODB.ParameterDirectionEnum.adParamInputOutput
                    Case Data.ParameterDirection.Output
                        NewParameter.Direction = ADODB.ParameterDirectionEnum.adParamOutput
                    Case Data.ParameterDirection.ReturnValue
                        NewParameter.Direction = ADODB.ParameterDirectionEnum.adParamReturnValue
                    Case Else
                        NewParameter.Direction = ADODB.ParameterDirectionEnum.adParamUnknown
                End Select
                ' The code returned by MapDbTypeToCode is taken as an ADODB DataTypeEnum value.
                NewParameter.Type = CType(MapDbTypeToCode(oParameterType), ADODB.DataTypeEnum)
                If iParameterSize > 0 Then
                    NewParameter.Size = iParameterSize
                Else
                    ' A size of 0 or below would be rejected for variable-length ADODB types, so
                    ' it is raised to the minimum of 1.
                    NewParameter.Size = 1
                End If
                If Not (oValue Is Nothing) Then
                    NewParameter.Value = oValue
                End If
                Return NewParameter
            Else
                ' The parameter class is created by reflection from _providerAssembly, using
                ' _driver.ParameterClassName as the class name.
                Dim NewParameter As System.Data.Common.DbParameter = DirectCast(CreateProviderInstance(_driver.ParameterClassName), DbParameter)
                NewParameter.ParameterName = sParameterName
                NewParameter.Direction = iParameterDirection
                NewParameter.DbType = oParameterType
                ' -1 leaves the provider's default size in place; 0 and other values are assigned
                ' as given.
                If iParameterSize <> -1 Then NewParameter.Size = iParameterSize
                If Not (oValue Is Nothing) Then
                    NewParameter.Value = oValue
                End If
                Return NewParameter
            End If
        End Function


        Private Function CreateProviderInstance(ByVal className As String) As Object
            Dim newClass As Object
            ' Assembly.CreateInstance needs the full type name and a public parameterless
            ' constructor, and it returns Nothing rather than throwing when the type is not found.
            newClass = _providerAssembly.CreateInstance(className)
            ' A name that is missing from the assembly is reported as an exception here instead of
            ' surfacing later as a null reference in the caller.
            If newClass Is Nothing Then
                Throw New Exception("No se ha podido encontrar la clase " & className)
            End If
            Return newClass
        End Function

        ''' <summary>
        ''' On OleDb only the command text is passed to a new OleDbDataAdapter with its own
        ''' connection string, so parameters set on the Command are not carried over. Other
        ''' providers reuse the underlying DbCommand as SelectCommand. There the adapter class is
        ''' the one named by _driver.DataAdapterClassName.
        ''' </summary>
        Public Function DataAdapter(ByVal oCommand As Command) As System.Data.Common.DbDataAdapter
            Dim oAdapter As DbDataAdapter = Nothing
            If (oCommand Is Nothing) Then Throw New Exception("Debe indicar un objeto NetData.Command para poder acceder a los datos.")
            If (Me.ProviderType = ProviderTypeEnum.Access) Then
                oAdapter = New OleDb.OleDbDataAdapter(oCommand.CommandText, ConnectionStringDriver(True))
            Else
                oAdapter = DirectCast(CreateProviderInstance(_driver.DataAdapterClassName), DbDataAdapter)
                ' The adapter shares the wrapped command, so that command's connection and
                ' parameters apply; an UnderlyingCommand that is not a DbCommand makes DirectCast
                ' throw InvalidCastException.
                oAdapter.SelectCommand = DirectCast(oCommand.UnderlyingCommand, DbCommand)
            End If
            Return oAdapter
        End Function

        ''' <summary>
        ''' GetSetting reads key KeyLastPathBackup from application "BrareVia", section DriverName,
        ''' with the executing directory as the default. Example: DBName "C:\data\shop.mdb" and a
        ''' saved folder "D:\bk" give "D:\bk\shop.ndb".
        ''' </summary>
        Public Function DatabaseBackup(ByVal DBName As String) As Boolean
            ' The destination is the one the backup dialog proposes: the database name with the
            ' .ndb extension in the last backup folder, or else in the folder of this assembly.
            Return DatabaseBackup(DBName, IO.Path.Combine(GetSetting("BrareVia", DriverName, DataShared.KeyLastPathBackup, DataShared.GetExecutingDirectory()), IO.Path.GetFileNameWithoutExtension(DBName) & ".ndb"))
        End Function

        ''' <summary>
        ''' Returns False when any export statement fails, because each failure leaves through Exit
        ''' Function with the result still False. Exceptions from file operations or from the driver
        ''' propagate to the caller.
        ''' </summary>
        Public Function DatabaseBackup(ByVal DBName As String, ByVal sDestination As String) As Boolean
            Dim DestinationPath As String = String.Empty
            Dim DestinationFile As String = String.Empty
            Dim sFileDestino As String = String.Empty
            Dim aTableNames() As String = New String() {}
            Dim Table As String = String.Empty
            Dim zipFiles As Boolean = False
            Dim isOpened As Boolean = False
            Dim Result As Object = Nothing
            Dim sSql As String = String.Empty
            Dim DBPath As String = String.Empty
            Dim sStatement As String = String.Empty
            Dim i As Integer = 0
            Dim j As Integer = 0
            DatabaseBackup = False
            Try
                ' Both providers keep the database in a single file, so copying the file is the
                ' whole backup.
                If (Me.ProviderType = ProviderTypeEnum.Access OrElse Me.ProviderType = ProviderTypeEnum.SQLite) Then
                    If (BackupDatabaseFile(DBName, sDestination) = True) Then
                        RaiseEvent DatabaseBackuped(DBName, sDestination)
                        DatabaseBackup = True
                    Else
                        DatabaseBackup = False
                    End If
                Else
                    ' The backup statement templates come from _driver.BackupQueries.
                    ' _driver.BackupPerTable selects one export per table.
                    ' _driver.BackupPipePaths selects replacing backslashes with pipes in the
                    ' target path.
                    Dim aBackupSql() As String = _driver.BackupQueries
                    ' With no templates there is nothing to run, so the exception below is thrown.
                    If aBackupSql IsNot Nothing AndAlso aBackupSql.Length > 0 Then
                        Dim bPerTable As Boolean = _driver.BackupPerTable
                        zipFiles = _driver.BackupPipePaths
                        'vamos a analizar las tablas disponibles a guardar
                        DBPath = Me.BuildDriverConnectionString(DBName,
                                                          _systemDatabaseName,
                                                          String.Empty,
                                                          False)

                        ' In per-table mode every table is exported to its own file in a folder
                        ' named after DBName beside sDestination. Example: sDestination
                        ' "D:\bk\shop.bak", DBName "shop" and table "Orders" give
                        ' "D:\bk\shop\Orders.bdf".
                        If bPerTable Then
                            aTableNames = TablesList()
                            For i = 0 To aTableNames.Length - 1
                                ' sDestination must contain a path, or Path.GetDirectoryName
                                ' throws ArgumentException.
                                sFileDestino = System.IO.Path.GetDirectoryName(sDestination)
                                ' The separator is added only when missing, so a root result such
                                ' as "D:\" is not doubled.
                                If (sFileDestino.EndsWith("\") = False) Then sFileDestino &= "\"
                                sFileDestino &= DBName
                                If System.IO.Directory.Exists(sFileDestino) = False Then System.IO.Directory.CreateDirectory(sFileDestino)
                                sFileDestino &= "\" & aTableNames(i) & ".bdf"
                                ' Any earlier export of this table is removed so the statements
                                ' start from a fresh target.
                                If (System.IO.File.Exists(sFileDestino) = True) Then System.IO.File.Delete(sFileDestino)
                                If (zipFiles = True) Then
                                    ' The folder is created and the old file deleted using the
                                    ' real backslash path; only the value handed to the templates
                                    ' uses pipes, for example "D:|bk|shop|Orders.bdf".
                                    sFileDestino = sFileDestino.Replace("\", "|")
                                End If
                                ' Maps placeholder keys from the string table to this run's
                                ' values: database, table, driver connection string, current
                                ' database, system database, user, password and target file.
                                ' ListDictionary.Add throws on a duplicate key.
                                Dim sExportParameters As New Collections.Specialized.ListDictionary()
                                sExportParameters.Add(About.StringTable.ReadPackedString(84179), DBName)
                                sExportParameters.Add(About.StringTable.ReadPackedString(84212), aTableNames(i))
                                sExportParameters.Add(About.StringTable.ReadPackedString(84235), DBPath)
                                sExportParameters.Add(About.StringTable.ReadPackedString(84272), _databaseName)
                                sExportParameters.Add(About.StringTable.ReadPackedString(84301), _systemDatabaseName)
                                sExportParameters.Add(About.StringTable.ReadPackedString(84322), _userName)
                                sExportParameters.Add(About.StringTable.ReadPackedString(84343), _userPassword)
                                sExportParameters.Add(About.StringTable.ReadPackedString(84372), sFileDestino)
                                ' Templates run in order after substitution. An empty result stops
                                ' the remaining templates for this table, a statement wrapped in
                                ' the two string-table markers is compiled and run as code, and
                                ' anything else runs as SQL. A failure abandons the whole backup
                                ' and leaves any files already exported.
                                For j = 0 To aBackupSql.Length - 1
                                    sStatement = ApplyParameterList(aBackupSql(j), sExportParameters)
                                    If sStatement.Length = 0 Then
                                        Exit For
                                    ElseIf sStatement.StartsWith(About.StringTable.ReadPackedString(32722)) AndAlso sStatement.EndsWith(About.StringTable.ReadPackedString(32725)) Then
                                        Result = CompileAndRun(sStatement, sExportParameters)
                                        If (Result Is Nothing) Then Exit Function
                                        ' A code statement must return a value that converts to
                                        ' True; a result of Nothing or False ends the backup with
                                        ' a False result.
                                        If (Not CBool(Result)) Then Exit Function
                                    ElseIf Not ExecuteSqlCommand(sStatement, True) Then
                                        Exit Function
                                    End If
                                Next
                            Next
                        Else
                            ' Whole-database mode writes the single target exactly as given; its
                            ' parameter list is the per-table one without the table entry.
                            sFileDestino = sDestination
                            If (System.IO.File.Exists(sFileDestino) = True) Then System.IO.File.Delete(sFileDestino)
                            If (zipFiles = True) Then
                                sFileDestino = sFileDestino.Replace("\", "|")
                            End If
                            Dim sExportParameters As New Collections.Specialized.ListDictionary()
                            sExportParameters.Add(About.StringTable.ReadPackedString(84179), DBName)
                            sExportParameters.Add(About.StringTable.ReadPackedString(84235), DBPath)
                            sExportParameters.Add(About.StringTable.ReadPackedString(84272), _databaseName)
                            sExportParameters.Add(About.StringTable.ReadPackedString(84301), _systemDatabaseName)
                            sExportParameters.Add(About.StringTable.ReadPackedString(84322), _userName)
                            sExportParameters.Add(About.StringTable.ReadPackedString(84343), _userPassword)
                            sExportParameters.Add(About.StringTable.ReadPackedString(84372), sFileDestino)
                            For j = 0 To aBackupSql.Length - 1
                                sStatement = ApplyParameterList(aBackupSql(j), sExportParameters)
                                If sStatement.Length = 0 Then
                                    Exit For
                                ElseIf sStatement.StartsWith(About.StringTable.ReadPackedString(32722)) AndAlso sStatement.EndsWith(About.StringTable.ReadPackedString(32725)) Then
                                    Result = CompileAndRun(sStatement, sExportParameters)
                                    If (Result Is Nothing) Then Exit Function
                                    If (Not CBool(Result)) Then Exit Function
                                ElseIf Not ExecuteSqlCommand(sStatement, True) Then
                                    Exit Function
                                End If
                            Next
                        End If
                        ' Reached only after every template for every table has succeeded.
                        RaiseEvent DatabaseBackuped(DBName, sDestination)
                        DatabaseBackup = True
                    Else
                        ' Thrown when the driver supplies no backup templates.
                        Throw New Exception("La base de datos no contiene tablas para guardar")
                    End If
                End If
            Finally
                If (isOpened) Then
                    If Me._activeConnection Is Nothing Then
                        If Open() = False Then
                        End If
                    ElseIf Not Me.IsOpen Then
                        If Open() = False Then

                        End If
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Copies the database file to sBackupFileName while the connection's resources are
        ''' released. An existing backup is moved aside first, to the same folder and base name with
        ''' a suffix from the string table, so the new copy does not replace it. Example: when
        ''' "D:\bk\shop.ndb" exists, it becomes "D:\bk\shop" plus that suffix.
        ''' </summary>
        Private Function BackupDatabaseFile(ByVal sDB As String, ByVal sBackupFileName As String) As Boolean
            Dim sDBPath As String = String.Empty
            Dim bIsOpened As Boolean = False
            BackupDatabaseFile = False
            Try
                If Not IO.File.Exists(sDB) Then Throw New Exception("No se ha encontrado el archivo " & sDB & " a copiar")
                ' The flag is set right after the release, so the Finally block reopens the
                ' connection even when the move or the copy throws; a missing source throws before
                ' the release, so nothing is reopened.
                Me.ReleaseResources(False) : bIsOpened = True
                'hay que preparar el proceso de backup
                If System.IO.File.Exists(sBackupFileName) Then
                    sDBPath = IO.Path.GetDirectoryName(sBackupFileName)
                    If Not sDBPath.EndsWith("\") Then sDBPath &= "\"
                    sDBPath &= IO.Path.GetFileNameWithoutExtension(sBackupFileName) & About.StringTable.ReadPackedString(84615)
                    ' Only one earlier copy is kept: a previously moved-aside file is deleted
                    ' before the current one takes its name.
                    If (System.IO.File.Exists(sDBPath)) Then IO.File.Delete(sDBPath)
                    IO.File.Move(sBackupFileName, sDBPath)
                End If
                ' File.Copy without overwrite throws when the target exists, which the move above
                ' prevents.
                System.IO.File.Copy(sDB, sBackupFileName)
                BackupDatabaseFile = True
            Finally
                If (bIsOpened) Then
                    bIsOpened = False
                    Open()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Supported only for Access; any other provider throws. If the connection was open it is
        ''' released first and reopened in Finally. On success the method returns True once the
        ''' inner and outer Finally blocks have both run.
        ''' </summary>
        Public Function DatabaseChangePassword(ByVal sPassword As String) As Boolean
            ' This local shadows the Open method, which is why the Finally block calls Me.Open().
            Dim Open As Boolean = False
            DatabaseChangePassword = False
            Try
                Select Case ProviderType
                    Case ProviderTypeEnum.Access
                        If (Me.IsOpen) Then
                            ReleaseResources(False)
                            Open = True
                        Else : Open = False
                        End If
                        Dim Adox As Object = Nothing
                        Dim ADOX_Catalog As Object = Nothing
                        Try
                            Select Case DriverName
                                ' Two driver names from the string table use the
                                ' version-independent ADOX ProgID; every other name asks for the
                                ' 6.0 registration.
                                Case About.StringTable.ReadPackedString(72527), About.StringTable.ReadPackedString(84624)
                                    Adox = CreateObject("ADOX.Catalog")
                                Case Else
                                    Adox = CreateObject("ADOX.Catalog.6.0")
                            End Select
                            ' The current password is added to the connection text only when one
                            ' is set.
                            If (Not String.IsNullOrEmpty(_databasePassword)) Then
                                ADOX_Catalog = Adox.Create(_databaseName, True, False, ";Jet OLEDB:Database Password=" & _databasePassword)
                            Else
                                ADOX_Catalog = Adox.Create(_databaseName, True, False, String.Empty)
                            End If
                            ' Adox and ADOX_Catalog are typed Object, so these calls are late
                            ' bound and resolved only at run time.
                            ADOX_Catalog.Connect(_databasePassword, sPassword)
                            ' The stored password follows the database whether the connection was
                            ' open on entry or not, so later opens use the new one.
                            _databasePassword = sPassword
                            Return True
                        Finally
                            ' The COM objects are released in Finally whether or not the change
                            ' succeeded, so they are not left for the garbage collector.
                            If (ADOX_Catalog IsNot Nothing) Then
                                ADOX_Catalog.DROP()
                                Marshal.FinalReleaseComObject(ADOX_Catalog)
                                ADOX_Catalog = Nothing
                            End If
                            If (Adox IsNot Nothing) Then
                                Marshal.FinalReleaseComObject(Adox)
                                Adox = Nothing
                            End If
                        End Try
                    Case Else
                        ' Thrown for every non-Access provider; the Finally block then does
                        ' nothing, because the flag is still False.
                        Throw New Exception("El overload se usa para cambiar la contraseña de una base de datos de Access o Jet")
                End Select
            Finally
                ' Reopens only when the connection was open on entry, and the result of Open is
                ' not checked.
                If Open Then
                    If Me._activeConnection Is Nothing Then
                        If Me.Open() = False Then

                        End If
                    ElseIf Not Me.IsOpen Then
                        If Me.Open() = False Then

                        End If
                    End If
                End If
            End Try
        End Function

#End Region

    End Class

End Namespace
