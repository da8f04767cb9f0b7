' Builds commands, command builders and connection strings for a database connection whose
' settings come from an IConnectionSettings driver and from fields held on the class. It also
' checks whether a table's index fields are covered by its key. Every Command and CreateCommand
' overload ends in a Command constructed with this connection, differing only in command type and
' the system flag. The two connection-string paths read the same fields: ConnectionString
' concatenates pairs itself, while ConnectionStringDriver hands them, plus timeouts and open mode,
' to ConnectionStringBuild.
#Region "Imports"

Imports System.Data.Common
Imports About

#End Region

Namespace Brarevia.NetData

    Partial Public NotInheritable Class Connection
        Implements IDisposable

#Region "Variables Locali"

        ''' <summary>
        ''' The timeouts, 30 and 15 by default, reach only the string built by
        ''' BuildDriverConnectionString; ConnectionString does not write them.
        ''' </summary>
        Private _commandTimeoutSeconds As Short = 30
        Private _connectionTimeout As Short = 15
        Private _databaseName As String = String.Empty
        ''' <summary>
        ''' _databasePassword and _systemDatabaseName start as Nothing, but ConnectionString reads
        ''' their Length, so both must be assigned, at least to an empty string, before it is
        ''' called.
        ''' </summary>
        Private _databasePassword As String
        Private _dataSource As String
        ''' <summary>
        ''' Holds either an ADODB.Connection or a DbConnection; GetAdodbConnection and
        ''' GetNativeDbConnection both cast this one field, so the accessor that doesn't match the
        ''' stored type throws InvalidCastException.
        ''' </summary>
        Private _activeConnection As Object 'database object
        Private _driver As IConnectionSettings
        Private _currentOpenMode As OpenModeEnum
        Private _systemDatabaseName As String
        Private _userName As String
        Private _userPassword As String

#End Region

#Region "Methods Private"

        ''' <summary>
        ''' Verifica se gli indici previsti sono attivi sulla tabella
        ''' </summary>
        ''' <param name="tableName">Nome della tabella da verificare</param>
        ''' <param name="indexName">Nome dell'indice da verificare</param>
        Private Function AreIndexFieldsUnique(ByVal tableName As String, _
                                              ByVal indexName As String) As Boolean
            Dim bSuccess As Boolean
            Dim oDb As Command = Nothing
            Dim rDb As DataReader = Nothing
            Dim oTb As DataTable = Nothing
            Dim Indexes() As String = New String() {}
            Dim IndexesOk() As Boolean = New Boolean() {}
            Dim indexOk As Boolean = False

            Try
                bSuccess = False

                Indexes = Me.IndexFieldsList(tableName, indexName)
                ' One flag per listed field, all False at first. An empty list gives ReDim to -1,
                ' an empty array, so the check below finds nothing unmarked and the function
                ' returns True.
                ReDim IndexesOk(Indexes.Length - 1)

                Dim sSQL As String = StringTable.ReadPackedString(83661) + Me.FormatSQL(tableName, False)
                oDb = Me.CreateCommand(sSQL, True)

                ' The schema table describes the reader's columns; the branch below uses either
                ' its PrimaryKey columns or its per-row flags.
                rDb = oDb.ExecuteReader(True)
                oTb = rDb.GetSchemaTable

                ' GetUpperBound(0) is -1 only for an empty PrimaryKey array, so key columns are
                ' used whenever at least one is defined.
                If (oTb.PrimaryKey.GetUpperBound(0)) <> -1 Then
                    For Each primaryKeyColumn As DataColumn In oTb.PrimaryKey
                        Dim idxName As String = primaryKeyColumn.ColumnName.ToUpper
                        For i As Integer = 0 To Indexes.Length - 1
                            ' Names compare case-insensitively through ToUpper. Exit For marks
                            ' only the first matching entry, so a field listed twice leaves its
                            ' second copy False and the result False.
                            If Indexes(i).ToUpper = idxName Then
                                IndexesOk(i) = True
                                Exit For
                            End If
                        Next '(Indexes)
                    Next '(Primary Keys)

                Else

                    For Each dbRow As DataRow In oTb.Rows
                        ' Without key information each schema row names a column; a listed field
                        ' is marked only when both flags read through DataShared.ToBooleanOrFalse
                        ' are True for that row.
                        Dim idxName As String = DataShared.ToStringOrEmpty(dbRow(StringTable.ReadPackedString(83690))).ToUpper
                        For j As Integer = 0 To Indexes.Length - 1
                            If Indexes(j).ToUpper = idxName Then
                                If DataShared.ToBooleanOrFalse(dbRow(StringTable.ReadPackedString(83711))) Then
                                    If DataShared.ToBooleanOrFalse(dbRow(StringTable.ReadPackedString(83722))) Then
                                        IndexesOk(j) = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next '(Indexes)
                    Next '(Rows)

                End If

                ' True only if every listed field was marked; for example, fields A and B with
                ' only A found give False.
                indexOk = True
                For k As Integer = 0 To Indexes.Length - 1
                    If IndexesOk(k) = False Then
                        indexOk = False
                        Exit For
                    End If
                Next
                bSuccess = indexOk

            Finally
                ' There is no Catch, so on an exception the reader, schema table and command are
                ' still released here, the exception propagates and Return is not reached.
                If Not rDb Is Nothing Then
                    If Not rDb.IsClosed Then rDb.Close()
                    rDb = Nothing
                End If
                If Not oTb Is Nothing Then
                    oTb.Dispose()
                    oTb = Nothing
                End If
                If Not oDb Is Nothing Then
                    oDb.Dispose()
                    oDb = Nothing
                End If
            End Try

            Return bSuccess
        End Function

#End Region

#Region "Function Public"

        ''' <summary>
        ''' Crea e restituisce un oggetto DbCommand
        ''' </summary>
        ''' <param name="Source">La query in formato stringa</param>
        Public Function Command(ByVal Source As String) As Command
            ' Both public Command overloads create user commands with isSystemCommand False; the
            ' Friend CreateCommand overloads let internal code pass True, as AreIndexFieldsUnique
            ' does.
            Return CreateCommand(Source, System.Data.CommandType.Text, False)
        End Function

        Friend Function CreateCommand(ByVal sourceText As String, _
                ByVal isSystemCommand As Boolean) As Command
            Return CreateCommand(sourceText, System.Data.CommandType.Text, isSystemCommand)
        End Function

        ''' <summary>
        ''' Crea e restituisce un oggetto DbCommand
        ''' </summary>
        ''' <param name="Source">La query in formato stringa</param>
        ''' <param name="CmdType">Il tipo di comando</param>
        Public Function Command(ByVal Source As String, ByVal CmdType As System.Data.CommandType) As Command
            Return New Command(Me, Source, CmdType, False)
        End Function

        Friend Function CreateCommand(ByVal sourceText As String, _
                ByVal cmdType As System.Data.CommandType, _
                ByVal isSystemCommand As Boolean) As Command
            Return New Command(Me, sourceText, cmdType, isSystemCommand)
        End Function

        ''' <summary>
        ''' Restituisce il DbCommandBuilder
        ''' </summary>
        ''' <param name="oDataAdapter">Il DataAdapter associato</param>
        Public Function CommandBuilder(ByVal oDataAdapter As DbDataAdapter) As DbCommandBuilder
            ' DirectCast throws InvalidCastException if the class named by the driver does not
            ' derive from DbCommandBuilder. The quote prefix and suffix come from the driver, so
            ' generated statements quote identifiers its way.
            Dim builder As DbCommandBuilder = DirectCast(CreateProviderInstance(Me._driver.CommandBuilderClassName), DbCommandBuilder)
            builder.DataAdapter = oDataAdapter
            builder.QuotePrefix = Me._driver.QuotePrefix
            builder.QuoteSuffix = Me._driver.QuoteSuffix

            ' For PostgreSQL, SetAllValues makes generated UPDATE statements set every column
            ' rather than only the changed ones.
            If Me.ProviderType = ProviderTypeEnum.PostgreSql Then
                builder.SetAllValues = True
            End If

            Return builder
        End Function

        Friend Function GetAdodbConnection() As ADODB.Connection
            ' CType returns Nothing when no connection is stored.
            Return CType(Me._activeConnection, ADODB.Connection)
        End Function

        Friend Function GetNativeDbConnection() As DbConnection
            Return CType(Me._activeConnection, DbConnection)
        End Function

#Region "ConnectionString"

        ''' <summary>
        ''' Ottiene il Connection String del database attivo.
        ''' </summary>
        Public Function ConnectionString() As String
            ' By default the string includes the user name and the _userPassword value.
            Return Me.ConnectionString(True)
        End Function

        ''' <summary>
        ''' Ottiene il Connection String del database attivo.
        ''' </summary>
        ''' <param name="bPersistSecurityInfo">Indica se includere userid e password</param>
        Public Function ConnectionString(ByVal bPersistSecurityInfo As Boolean) As String
            ' Each setting is appended as a StringTable entry, the value, then entry 79, which
            ' ends every pair below.
            Dim cs As String = String.Empty

            'Provider.
            cs += StringTable.ReadPackedString(56) + _driver.DriverName + StringTable.ReadPackedString(79)
            ' UseUnicode is written with Boolean.ToString, so the text is True or False.
            cs += StringTable.ReadPackedString(83739) + _driver.UseUnicode.ToString() + StringTable.ReadPackedString(79)

            cs += StringTable.ReadPackedString(82) + Me._dataSource + StringTable.ReadPackedString(79)

            cs += StringTable.ReadPackedString(105) + Me._databaseName + StringTable.ReadPackedString(79)

            ' _systemDatabaseName must not be Nothing, because its Length is read. An empty value omits the
            ' pair.
            If Me._systemDatabaseName.Length > 0 Then
                cs += StringTable.ReadPackedString(132) + Me._systemDatabaseName + StringTable.ReadPackedString(79)
            End If

            ' The pair is written only when OSAuthentication is True, so the value written is always
            ' True.
            If Me._driver.OSAuthentication Then
                cs += StringTable.ReadPackedString(83768) + Me._driver.OSAuthentication.ToString() + StringTable.ReadPackedString(79)
            End If

            'Userid e Password.
            If Me._driver.SupportsAuthentication Then
                ' The user name and _userPassword are written only when the driver has a password
                ' and bPersistSecurityInfo is True.
                If bPersistSecurityInfo Then
                    ' User name and password are written only when the driver's
                    ' SupportsAuthentication and bPersistSecurityInfo are both True; the
                    ' parameterless overload passes True.
                    cs += StringTable.ReadPackedString(222) + Me._userName + StringTable.ReadPackedString(79)
                    cs += StringTable.ReadPackedString(241) + Me._userPassword + StringTable.ReadPackedString(79)
                End If
            End If

            'Password db.
            If Me._databasePassword.Length > 0 Then
                ' An empty value omits the pair; Nothing throws NullReferenceException at the
                ' Length check.
                cs += StringTable.ReadPackedString(260) + Me._databasePassword + StringTable.ReadPackedString(79)
            End If

            'Shared Mode.
            If _driver.ProviderType = ProviderTypeEnum.Access Then
                ' Open mode is written only for Access connections. Values 5, 6, 7 and any
                ' unlisted value append nothing; each named mode appends one fixed StringTable
                ' entry, with no value or entry 79 added here.
                Select Case Me._currentOpenMode
                    Case CType(5, OpenModeEnum)
                        Exit Select
                    Case CType(6, OpenModeEnum)
                        Exit Select
                    Case CType(7, OpenModeEnum)
                        Exit Select
                    Case OpenModeEnum.Read
                        cs += StringTable.ReadPackedString(365)
                        Exit Select
                    Case OpenModeEnum.Write
                        cs += StringTable.ReadPackedString(386)
                        Exit Select
                    Case OpenModeEnum.ReadWrite
                        cs += StringTable.ReadPackedString(409)
                        Exit Select
                    Case OpenModeEnum.DenyRead
                        cs += StringTable.ReadPackedString(442)
                        Exit Select
                    Case OpenModeEnum.DenyWrite
                        cs += StringTable.ReadPackedString(487)
                        Exit Select
                    Case OpenModeEnum.Exclusive
                        cs += StringTable.ReadPackedString(83803)
                        Exit Select
                    Case OpenModeEnum.DenyNone
                        cs += StringTable.ReadPackedString(534)
                        Exit Select
                    Case Else

                End Select
            End If

            Return cs
        End Function

        ''' <summary>
        ''' Restituisce una Connection String adeguata per utilizzarla con il DriverManager.
        ''' </summary>
        Public Function ConnectionStringDriver() As String
            ' _systemDatabaseName is passed as the sSysDatabase argument, and security information is
            ' included.
            Return Me.BuildDriverConnectionString(Me._databaseName, Me._systemDatabaseName, Me._databasePassword, True)
        End Function

        ''' <summary>
        ''' Restituisce una Connection String adeguata per utilizzarla con il DriverManager.
        ''' </summary>
        ''' <param name="bPersistSecurityInfo">Indica se includere il timeout, password, userid e opensql</param>
        Public Function ConnectionStringDriver(ByVal bPersistSecurityInfo As Boolean) As String
            ' Same inputs as the parameterless overload; only the security flag is chosen by the
            ' caller.
            Return Me.BuildDriverConnectionString(Me._databaseName, Me._systemDatabaseName, Me._databasePassword, bPersistSecurityInfo)
        End Function

        Private Function BuildDriverConnectionString(ByVal sDatabase As String, _
                                          ByVal sSysDatabase As String, _
                                          ByVal sDatabasePassword As String, _
                                          ByVal bPersistSecurityInfo As Boolean) As String
            ' Unlike ConnectionString, the builder receives the timeouts and open mode for every
            ' provider; how it formats them and what PersistSecurityInfo drops is decided by
            ' ConnectionStringBuild.
            Dim cBuilder As New ConnectionStringBuild(_driver.DriverName, _driver.UseUnicode)
            With cBuilder
                .CommandTimeout = Me._commandTimeoutSeconds
                .ConnectionTimeout = Me._connectionTimeout
                .DataSource = Me._dataSource
                .DatabaseName = sDatabase
                .SystemDatabaseName = sSysDatabase
                .UserName = Me._userName
                .Password = Me._userPassword
                .DatabasePassword = sDatabasePassword
                ' OSAuthentication takes the driver's OSAuthentication flag.
                .OSAuthentication = Me._driver.OSAuthentication
                .PersistSecurityInfo = bPersistSecurityInfo
                .OpenMode = Me._currentOpenMode
            End With
            Return cBuilder.ConnectionStringDriver()
        End Function

#End Region

#Region "Convesion Text"

        ''' <summary>
        ''' Converte una stringa nel case indicato dalle impostazioni del provider
        ''' </summary>
        ''' <param name="sText">Il testo da convertire</param>
        Private Function ApplyCase(ByVal sText As String) As String
            ' Lower or Upper change case, so "Orders" becomes "orders" or "ORDERS"; any other
            ' NameCasing returns the text unchanged. A Nothing input throws only in the Lower and
            ' Upper cases.
            Select Case _driver.NameCasing
                Case ConvertCaseEnum.Lower
                    Return sText.ToLower()
                Case ConvertCaseEnum.Upper
                    Return sText.ToUpper()
                Case Else
                    Return sText
            End Select
        End Function

#End Region

#End Region

    End Class

End Namespace
