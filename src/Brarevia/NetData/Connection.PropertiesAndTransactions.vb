Namespace Brarevia.NetData
    Partial Public NotInheritable Class Connection
        Implements IDisposable

        Private _persistSecurity As Boolean

#Region " Properties "


        ''' <summary>
        ''' An tables data caching flag
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CacheTablesSchema() As Boolean   'bc
            Get
                Return _cacheEnabled
            End Get
            Set(ByVal Value As Boolean)
                ' The cache is cleared only when the flag really changes. Setting the same value
                ' keeps cached field lists.
                If _cacheEnabled <> Value Then
                    _cacheEnabled = Value
                    ' --- Limpia el diccionario de metadatos
                    If (_tableFieldsCache IsNot Nothing) Then
                        ' Cached entries are dropped on both enabling and disabling, so fields
                        ' read under the old setting are never reused.
                        _tableFieldsCache.Clear()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The the time in seconds to wait for a command to execute. The default is 30 seconds.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CommandTimeout As Short  'bc
            Get
                Return _commandTimeoutSeconds
            End Get
            Set(ByVal Value As Short)
                _commandTimeoutSeconds = Value
            End Set
        End Property

        ''' <summary>
        ''' The length of time (in seconds) to wait for a connection to
        ''' the data source.  The default is 15 seconds.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ConnectionTimeout As Short  'bc
            Get
                Return _connectionTimeout
            End Get
            Set(ByVal Value As Short)
                _connectionTimeout = Value
            End Set
        End Property

        ''' <summary>
        ''' The convert string case. Change 'DatabaseName' property
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ConvertStringCase() As Brarevia.NetData.ConvertCaseEnum
            Get
                ' This reads the driver with no null check, so a driver must be loaded before it
                ' is used.
                Return _driver.NameCasing
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the name of the current database or the database to be used.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' <example>
        ''' <code>
        '''      ' ----- Get the database name
        '''      msDatabaseName = cn.DatabaseName
        '''      
        '''      ' ----- Changes the database name
        '''      cn.DatabaseName = "NewDatabaseName"
        ''' </code>
        Public Property DatabaseName() As String   'bc
            Get
                Return _databaseName
            End Get
            Set(ByVal Value As String)
                ' The database name is only used when the connection opens, so changing it while
                ' open throws.
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(99837))
                End If

                If (_driver Is Nothing) Then
                    _databaseName = Value
                Else
                    ' The driver's casing rule is applied when the name is stored, so the getter
                    ' returns the converted name. With Lower or Upper casing, Value must not be
                    ' Nothing.
                    Select Case _driver.NameCasing
                        Case ConvertCaseEnum.Lower
                            _databaseName = Value.ToLower
                        Case ConvertCaseEnum.Upper
                            _databaseName = Value.ToUpper
                        Case Else
                            _databaseName = Value
                    End Select
                End If
            End Set
        End Property

        ''' <summary>
        ''' The password for use SQLServer connection string
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' <example>
        ''' <code>
        ''' sCN.DatabasePassword = "12345"
        ''' sCN.Open
        ''' </code>
        ''' </example>
        Public Property DatabasePassword() As String  'bc
            Get
                Return _databasePassword
            End Get
            Set(ByVal Value As String)
                ' Credentials only take effect when the connection opens, so changing them while
                ' open throws.
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(99997))
                End If
                _databasePassword = Value
            End Set
        End Property

        ''' <summary>
        ''' The computer name or the IP address of the computer where the server resides.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DataSource() As String  'bc
            Get
                Return _dataSource
            End Get
            Set(ByVal Value As String)
                ' The server can only be changed while closed.
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(100165))
                End If
                _dataSource = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the default database name for the current provider
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DefaultDatabaseName() As String  'bc
            Get
                Return _driver.DefaultDatabaseName
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the default schema name for the current provider
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DefaultSchemaName() As String  'bc
            Get
                Return _driver.DefaultSchemaName
            End Get
            Set(ByVal Value As String)
                _driver.DefaultSchemaName = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the default system database name for the current provider
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DefaultSystemDatabaseName() As String  'bc
            Get
                Return _driver.DefaultSystemDatabaseName
            End Get
        End Property

        ''' <summary>
        ''' Gets the default user name for the current provider
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DefaultUserName() As String  'bc
            Get
                Return _driver.DefaultUserName
            End Get
        End Property

        ''' <summary>
        ''' Gets a reference to the providers assembly.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DriverAssembly() As System.Reflection.Assembly  'bc
            Get
                Return _providerAssembly
            End Get
        End Property

        Friend ReadOnly Property ProviderDriver() As About.IConnectionSettings
            Get
                Return _driver
            End Get
        End Property

        Public ReadOnly Property DriverName() As String  'bc
            Get
                ' With no driver loaded, this returns an empty string instead of failing.
                If (_driver Is Nothing) Then
                    Return String.Empty
                End If
                Return _driver.DriverName
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the connection is alive (tracking network outages).
        ''' </summary>
        ''' <value></value>
        ''' <returns>Returns True if the connection is alive.</returns>
        ''' <remarks>
        ''' This property is useful when you are closing the connection automatically
        ''' to instantaneous failures caused by non-immediate disconnection problems such as those
        ''' due to power failure, etc.. Because in these cases no status change
        '''  (to closed) is produced in the Connection Object and property resource 'State'
        '''  (property of the object 'Connection') on which we can control the status of the
        ''' Connection, does not change to closed either. In either of these cases the only way
        ''' to test if a connection is active, is really by trying to run a SQL statement on it.
        ''' This property checks the connection by running a 'SELECT 1' command with a timeout
        ''' of 5 seconds. If the command is successful, then the connection is alive.
        ''' </remarks>
        Public ReadOnly Property IsAlive() As Boolean
            Get
                ' This returns False when the connection is closed, and also when the probe fails
                ' for any reason.
                Dim bConnectionIsAlive As Boolean = False

                If (IsOpen = True) Then
                    Dim oCommand As Command = Nothing
                    Try
                        oCommand = CreateCommand("SELECT " & FormatSQL("1", False), True)
                        ' The fixed 5-second timeout replaces CommandTimeout, so a dead link is
                        ' reported quickly instead of after the normal command wait.
                        oCommand.CommandTimeout = 5
                        ' Any exception, including a timeout, is swallowed and leaves the result
                        ' False.
                        oCommand.ExecuteScalar()
                        bConnectionIsAlive = True
                    Catch
                    Finally
                        ' The probe command is disposed on success and on failure.
                        If (oCommand IsNot Nothing) Then
                            oCommand.Dispose()
                            oCommand = Nothing
                        End If
                    End Try
                End If

                Return bConnectionIsAlive
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the connection is closed.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Returns True if the connection is closed.</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsClosed() As Boolean
            Get
                ' With no connection object, this reports closed.
                If (_activeConnection IsNot Nothing) Then
                    If (ProviderType = ProviderTypeEnum.Access) Then
                        Return (GetAdodbConnection().State = ADODB.ObjectStateEnum.adStateClosed)
                    Else
                        ' A Broken ADO.NET connection counts as closed, so IsOpen is False and the
                        ' locked settings can be changed again.
                        Return ((GetDbConnection().State = System.Data.ConnectionState.Closed) OrElse
                                (GetDbConnection().State = System.Data.ConnectionState.Broken))

                    End If

                End If

                Return True
            End Get
        End Property

        Public Property IsolationLevel() As System.Data.IsolationLevel
            Get
                ' The driver must be loaded before the isolation level is read.
                Return _driver.TransactionIsolation
            End Get
            Set(ByVal Value As System.Data.IsolationLevel)

                ' --- Aplica la propiedad nativa cuando se usa ADO
                If (ProviderType = ProviderTypeEnum.Access) Then
                    ' For ADO the level goes onto the ADODB connection object, which accepts it
                    ' only while closed. The stored level is updated too, so TransBegin and the
                    ' getter stay in step.
                    If (IsOpen) Then
                        Throw New Exception(About.StringTable.ReadPackedString(100355))
                    End If
                    GetAdodbConnection().IsolationLevel = DataShared.ToAdoIsolationLevel(Value)
                    _driver.TransactionIsolation = Value
                    Exit Property
                End If

                If (Value = System.Data.IsolationLevel.Snapshot) Then
                    If (ProviderType = ProviderTypeEnum.MSSQL) Then

                        ' ---- Activa el modo de sólo 'lectura', si se activa 
                        ' ---- si ya estaba activo, no se produce nada

                        If (_driver.TransactionIsolation <> Value) Then         ' bc1
                            ' Snapshot is switched on with ALTER DATABASE, which needs an open
                            ' connection. Setting the value it already has skips this, and then no
                            ' open connection is needed.
                            If (Not IsOpen) Then
                                Throw New Exception(About.StringTable.ReadPackedString(100519))
                            End If

                            ' --- SI lleva soporte en el proveedor
                            If (IsLegacySqlServer()) Then   ' bc2
                                ' Older SQL Server has no READ_COMMITTED_SNAPSHOT, so Unspecified
                                ' is stored instead of Snapshot and no statement is run.
                                Value = System.Data.IsolationLevel.Unspecified
                            Else

                                ' The database name goes inside brackets with each "]" doubled, so
                                ' "a]b" becomes "[a]]b]". If the ALTER fails, the property exits
                                ' before the stored isolation level changes.
                                If (Not ExecuteSQL("ALTER DATABASE [" & Replace(_databaseName, "]", "]]") & "]" & " SET READ_COMMITTED_SNAPSHOT ON")) Then
                                    Exit Property ' bc3    ' Hay un error
                                End If

                            End If

                        End If

                    End If
                Else
                    If (ProviderType = ProviderTypeEnum.MSSQL) Then

                        ' ---- Desactiva el modo de sólo 'lectura', si se desactiva 
                        ' ---- si ya estaba desactivado, no se produce nada

                        If (_driver.TransactionIsolation = System.Data.IsolationLevel.Snapshot) Then

                            ' Leaving Snapshot runs ALTER DATABASE to switch it off, so the
                            ' connection must be open. Moving between two non-Snapshot levels only
                            ' stores the value.
                            If (Not IsOpen) Then
                                Throw New Exception(About.StringTable.ReadPackedString(100519))
                            End If

                            ' --- SI lleva soporte en el proveedor
                            If (IsLegacySqlServer()) Then ' bc4
                                Value = System.Data.IsolationLevel.Unspecified
                            Else

                                If (Not ExecuteSQL("ALTER DATABASE [" & Replace(_databaseName, "]", "]]") & "]" & " SET READ_COMMITTED_SNAPSHOT OFF")) Then
                                    Exit Property ' bc5    ' Hay un error
                                End If

                            End If
                        End If
                    End If
                End If

                ' Providers other than MSSQL and ADO only store the level here. It takes effect
                ' when TransBegin passes it to BeginTransaction.
                _driver.TransactionIsolation = Value

            End Set
        End Property

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return (Not Me.IsClosed)
            End Get
        End Property

        Public Property OpenMode() As Brarevia.NetData.OpenModeEnum
            Get
                Return _currentOpenMode
            End Get
            Friend Set
                ' Reset first, so a provider that does not support the requested mode always ends
                ' up Unspecified.
                _currentOpenMode = OpenModeEnum.Unspecified

                If (_driver IsNot Nothing) Then
                    Select Case _driver.ProviderType
                        Case ProviderTypeEnum.Access
                            ' Only ADO accepts every open mode.
                            _currentOpenMode = Value

                        Case ProviderTypeEnum.SQLite
                            ' SQLite only takes Read; any other value leaves Unspecified.
                            If (Value = OpenModeEnum.Read) Then
                                _currentOpenMode = Value

                            End If
                    End Select
                End If

            End Set
        End Property

        ''' <summary>
        ''' If you need to validate the user of the operating
        ''' system by a trusted connection against the database, assign 'True' to this property before
        ''' opening the connection.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property OSAuthentication() As Boolean  'bc
            Get
                Return _driver.OSAuthentication
            End Get
            Set(ByVal Value As Boolean)

                ' The authentication mode is read when the connection opens, so it is locked while
                ' open.
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(100817))
                End If

                _driver.OSAuthentication = Value

            End Set
        End Property

        ''' <summary>
        ''' Gets the parameter char configured for the provider
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ParameterChar() As String  'bc
            Get
                Return _driver.ParameterChar
            End Get
        End Property

        Public Property PersistSecurityInfo() As Boolean  'bc
            Get
                Return _persistSecurity
            End Get
            Set(ByVal Value As Boolean)
                _persistSecurity = Value
            End Set
        End Property

        Public ReadOnly Property ProviderName() As String  'bc
            Get
                ' With no driver loaded, this returns an empty string.
                If (_driver Is Nothing) Then
                    Return String.Empty
                End If
                Return _driver.ProviderName
            End Get
        End Property

        Public ReadOnly Property ProviderType() As Brarevia.NetData.ProviderTypeEnum
            Get
                ' With no driver loaded, this reports Unknow. Every provider-specific branch in
                ' this class depends on it.
                If (_driver IsNot Nothing) Then
                    Return _driver.ProviderType
                End If

                Return ProviderTypeEnum.Unknow
            End Get
        End Property

        ''' <summary>
        ''' The character or characters used to quote database identifiers (such as table, view,
        ''' column, and index names) on the left and right sides of database identifiers.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property QuoteIdentifierLeft() As String  'bc
            Get
                Return _driver.QuotePrefix
            End Get
        End Property

        ''' <summary>
        ''' The character or characters used to quote database identifiers (such as table, view,
        ''' column, and index names) on the left and right sides of database identifiers.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property QuoteIdentifierRight() As String  'bc
            Get
                Return _driver.QuoteSuffix
            End Get
        End Property

        Public ReadOnly Property StandardJoins() As Boolean  'bc
            Get
                Return _driver.StandardJoins
            End Get
        End Property

        Public ReadOnly Property StandardUnionAll() As Boolean  'bc
            Get
                Return _driver.StandardUnionAll
            End Get
        End Property

        Public Property SystemDatabaseName() As String  'bc
            Get
                Return _systemDatabaseName
            End Get
            Set(ByVal Value As String)
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(100985))
                End If

                If (_driver Is Nothing) Then
                    _systemDatabaseName = Value
                Else
                    ' The same casing rule as DatabaseName is applied to this name.
                    Select Case _driver.NameCasing
                        Case ConvertCaseEnum.Lower
                            _systemDatabaseName = Value.ToLower
                        Case ConvertCaseEnum.Upper
                            _systemDatabaseName = Value.ToUpper
                        Case Else
                            _systemDatabaseName = Value
                    End Select
                End If

            End Set
        End Property

        Public ReadOnly Property TableAliasPrefix() As String  'bc
            Get
                Return _driver.TableAliasPrefix
            End Get
        End Property

        ''' <summary>
        ''' Gets the current transaction for the connection
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Transaction() As System.Data.Common.DbTransaction   'bc
            Get
                ' This returns Nothing for ADO transactions, which are stored as a Boolean marker.
                If (TypeOf (_activeTransaction) Is System.Data.Common.DbTransaction) Then
                    Return DirectCast(_activeTransaction, System.Data.Common.DbTransaction)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicate if the current transaction is active.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TransactionPending() As Boolean    'bc
            Get
                ' This is True for both ADO and ADO.NET transactions.
                Return (_activeTransaction IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property Unicode() As Boolean  'bc
            Get
                Return _driver.UseUnicode
            End Get
        End Property

        Public Property UserName() As String    'bc
            Get
                Return _userName
            End Get
            Set(ByVal Value As String)
                ' The user name can only be changed while closed.
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(101157))
                End If

                _userName = Value
            End Set
        End Property

        ''' <summary>
        ''' The password for use SQLServer connection string
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' <example>
        ''' <code>
        ''' sCN.UserPassword = "12345"
        ''' sCN.Open
        ''' </code>
        ''' </example>
        Public Property UserPassword() As String   'bc
            Get
                Return _userPassword
            End Get
            Set(ByVal Value As String)
                ' This value can only be changed while closed.
                If (IsOpen) Then
                    Throw New Exception(About.StringTable.ReadPackedString(101309))
                End If
                _userPassword = Value
            End Set
        End Property

        Public ReadOnly Property VersionString() As String  'bc
            Get
                Return _driver.ExtraOptions
            End Get
        End Property

#End Region

#Region " Methods "

#Region " Transaction Methods "

        Public Sub TableCreateTo(ByVal Destination As Connection, ByVal TableSource As String, ByVal TableDestination As String, ByVal ReplaceExist As Boolean, ByVal EraseData As Boolean, ByVal CreateIndexes As Boolean, ByVal UseTransactions As Boolean)

            Dim bBeginTrans As Boolean = False

            ' **************************************************************
            ' *                                                            *
            ' * Este método cuando 'bReplaceExist' es True, siempre es     *
            ' * porque la tabla no está configurada como que sea de        *
            ' * sólo lectura, fulltext, ni dependa de otra...              *
            ' *                                                            *
            ' **************************************************************

            Try

                If (UseTransactions = True) Then
                    ' Destination.TransBegin throws if Destination already has a transaction. That
                    ' happens before bBeginTrans is set, so Finally does not roll back the
                    ' caller's transaction.
                    Destination.TransBegin()
                    bBeginTrans = True
                End If

                If (ReplaceExist) Then

                    If (Destination.TableExist(TableDestination) = True) Then
                        If (Destination.TableDelete(TableDestination) = False) Then
                            Exit Sub    ' bc1
                        End If
                    End If

                End If

                '  --- Si NO existe en el destino, la crea con la estructura del origen
                If (Not Destination.TableExist(TableDestination)) Then

                    ' Structure is read from this connection and written to Destination, so the
                    ' two may use different providers.
                    Dim oFields As Fields = Me.TableFieldsList(TableSource, True, True)
                    If (Destination.TableCreate(TableDestination, oFields) = False) Then
                        Exit Sub    ' bc2
                    End If

                    ' --- Crea los índices
                    If (CreateIndexes) Then

                        Dim vIndexes() As DataIndex = Me.IndexesList(TableSource)

                        For i As Integer = 0 To vIndexes.Length - 1

                            Dim vFields() As String = Me.IndexFieldsList(TableSource, vIndexes(i).Name)

                            If (Destination.IndexCreate(TableDestination, vIndexes(i).Name, vIndexes(i).Primaty, vIndexes(i).Unique, vFields) = False) Then
                                Exit Sub   ' bc3
                            End If

                        Next

                    End If

                End If

                ' The erase step runs whether the table was just created or already existed.
                If (EraseData) Then
                    If (Destination.ExecuteSqlCommand(About.StringTable.ReadPackedString(99435) & Destination.FormatSQL(TableDestination, False), False) = False) Then
                        Exit Sub     ' bc4
                    End If
                End If

                ' The flag is cleared only after a commit succeeds, so the Finally block never
                ' rolls back a committed transaction.
                If (bBeginTrans = True) Then
                    Destination.TransCommit()  ' --- Señaliza la desactivación de la transacción
                    bBeginTrans = False
                End If

            Finally
                ' Every early Exit Sub above leaves bBeginTrans True, so a failed delete, create,
                ' index or erase step rolls back all of Destination's work in this call. A thrown
                ' exception does the same.
                If (bBeginTrans = True) Then
                    Try
                        If (bBeginTrans = True) Then
                            Destination.TransRollback()  ' --- Señaliza la desactivación de la transacción
                        End If
                    Finally
                        bBeginTrans = False
                    End Try
                End If
            End Try
        End Sub

        Private Sub RemoveTableFromCache(ByVal Table As String)
            If (_tableFieldsCache IsNot Nothing) Then
                ' Cache keys are stored upper-case, so removal here does not depend on the case of
                ' the table name.
                If (_tableFieldsCache.ContainsKey(Table.ToUpper)) Then
                    _tableFieldsCache.Remove(Table.ToUpper)
                End If
            End If
        End Sub

        Public Sub TransBegin() 'bc
            ' Only one transaction per connection. A second TransBegin logs and throws instead of
            ' nesting.
            If (_activeTransaction Is Nothing) Then

                WriteLog(About.StringTable.ReadPackedString(99599), About.StringTable.ReadPackedString(99620)) 'pb=

                If (ProviderType = ProviderTypeEnum.Access) Then
                    GetAdodbConnection().BeginTrans()
                    ' ADO has no transaction object, so True is stored only as a marker. Because
                    ' of this, Transaction returns Nothing for ADO while TransactionPending is
                    ' True.
                    _activeTransaction = True
                Else
                    ' The ADO.NET transaction uses the isolation level stored by the
                    ' IsolationLevel property.
                    _activeTransaction = GetDbConnection().BeginTransaction(_driver.TransactionIsolation)
                End If

                WriteLog(About.StringTable.ReadPackedString(99599), About.StringTable.ReadPackedString(99631))
            Else
                WriteLog(About.StringTable.ReadPackedString(99599), About.StringTable.ReadPackedString(99650))
                Throw New TransactionAlreadyActiveException(Me.DatabaseName)
            End If

        End Sub

        Public Sub TransCommit() 'bc
            If (_activeTransaction IsNot Nothing) Then

                WriteLog(About.StringTable.ReadPackedString(99717), About.StringTable.ReadPackedString(99620)) 'pb=

                If (ProviderType = ProviderTypeEnum.Access) Then
                    GetAdodbConnection().CommitTrans()
                    _activeTransaction = Nothing
                Else
                    Dim oTrans As System.Data.Common.DbTransaction = DirectCast(_activeTransaction, System.Data.Common.DbTransaction)
                    ' If Commit throws, _activeTransaction stays set, so a later TransRollback can
                    ' still roll back and dispose it.
                    oTrans.Commit()
                    oTrans.Dispose()
                    _activeTransaction = Nothing
                End If

                WriteLog(About.StringTable.ReadPackedString(99717), About.StringTable.ReadPackedString(99631))
            Else
                WriteLog(About.StringTable.ReadPackedString(99717), About.StringTable.ReadPackedString(99740))
                ' Committing with no active transaction throws, while TransRollback in the same
                ' state just returns.
                Throw New TransactionNotActivated(Me.DatabaseName)
            End If

        End Sub

        Public Sub TransRollback() 'bc

            ' With no active transaction, this returns without logging, so it is safe to call from
            ' Finally blocks.
            If (_activeTransaction Is Nothing) Then
                Exit Sub
            End If

            WriteLog(About.StringTable.ReadPackedString(99787), About.StringTable.ReadPackedString(99620)) 'pb=

            Try

                ' A rollback is only tried on a live connection. If the connection is gone or
                ' closed, the transaction reference is still cleared below.
                If (_driver IsNot Nothing) Then
                    If (_activeConnection IsNot Nothing) Then
                        If (Me.IsOpen) Then
                            If (ProviderType = ProviderTypeEnum.Access) Then
                                GetAdodbConnection().RollbackTrans()
                            Else
                                DirectCast(_activeTransaction, System.Data.Common.DbTransaction).Rollback()
                            End If

                            WriteLog(About.StringTable.ReadPackedString(99787), About.StringTable.ReadPackedString(99631))
                        End If
                    End If
                End If
            Catch ex As System.Exception
                ' Rollback errors are logged and not rethrown, so a caller's own exception from a
                ' Finally block is not replaced.
                WriteLog(About.StringTable.ReadPackedString(99787), About.StringTable.ReadPackedString(99814) & ex.Message)  ' pb=
            Finally
                ' The transaction field is always cleared here, even if rollback or Dispose fails,
                ' so the next TransBegin can start.
                If (ProviderType = ProviderTypeEnum.Access) Then
                    _activeTransaction = Nothing
                Else
                    Try
                        ' Dispose errors are ignored, because the transaction may already be
                        ' unusable after a failed rollback.
                        DirectCast(_activeTransaction, System.Data.Common.DbTransaction).Dispose()
                    Catch
                    Finally
                        _activeTransaction = Nothing
                    End Try
                End If
            End Try

        End Sub

#End Region

#End Region

    End Class

End Namespace 'vb
