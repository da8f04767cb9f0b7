Imports System.Runtime.InteropServices
Imports About


Namespace Brarevia.NetData

    Partial Public NotInheritable Class Connection
        Implements IDisposable


        ''' <summary>
        ''' This event is raised after a compaction finishes on either branch. It is not raised when
        ''' compaction stops early or throws.
        ''' </summary>
        Public Event DatabaseCompacted As DatabaseCompactedEventHandler

        '

        Public Function DatabaseCompact() As Boolean

            Dim tSql As String = String.Empty
            Dim tPathTmp As String = String.Empty
            Dim tDestConStr As String = String.Empty
            Dim tReopen As Boolean = False
            Dim tTables() As String = {}
            Dim tRetorno As Object = Nothing
            Dim tC As Integer = 0
            Dim tI As Integer = 0
            Dim tResult As Boolean = False

            Try
                If ProviderType = ProviderTypeEnum.ACCESS Then
                    '
                    'Fecha a conexão base
                    If IsOpen Then

                        ' The connection is closed before compacting and tReopen is recorded, so
                        ' the Finally block reopens it on success, on an early return and on an
                        ' exception alike.
                        ReleaseResources(False)
                        tReopen = True

                    Else
                        tReopen = False
                    End If

                    '
                    'Compacta os arquivos
                    Dim tPath As String = System.IO.Path.GetDirectoryName(_databaseName)

                    '
                    'Gera um nome único para o backup de segurança
                    Dim tGuidCompbak As Guid = Guid.NewGuid()
                    ' A new GUID name gives a temporary copy beside the original file, so the Move
                    ' below puts the compacted copy back in the same folder.
                    Dim tNameCompbak As String = tGuidCompbak.ToString() & StringTable.ReadPackedString(85018)
                    Dim tFullNameCompbak As String = System.IO.Path.Combine(tPath, tNameCompbak)
                    tPathTmp = tFullNameCompbak

                    '
                    'Verifica se já não existe um backup de segurança com o mesmo nome
                    Dim tExists As Boolean = System.IO.File.Exists(tPathTmp)

                    ' File.Move fails when the target already exists, so any file left over under
                    ' this name is removed first.
                    If tExists Then

                        System.IO.File.Delete(tPathTmp)

                    End If

                    '
                    'Cria o objeto COM para poder compactar
                    '
                    Dim CConADO As Object = Nothing
                    Dim aResult As Boolean = False

                    Try

                        ' The COM class is chosen by driver name, and any other driver falls back
                        ' to the last class.
                        If DriverName = StringTable.ReadPackedString(72527) Then
                            CConADO = CreateObject(StringTable.ReadPackedString(84745))
                        ElseIf DriverName = StringTable.ReadPackedString(84624) Then
                            CConADO = CreateObject(StringTable.ReadPackedString(85027))
                        Else
                            CConADO = CreateObject(StringTable.ReadPackedString(84792))
                        End If

                        ' With a password, the two Missing values skip the optional arguments in
                        ' between, so the password-bearing string lands in the fifth position.
                        If _databasePassword.Length > 0 Then

                            CallByName(CConADO, StringTable.ReadPackedString(85074), CallType.Method, _databaseName, tPathTmp, System.Reflection.Missing.Value, System.Reflection.Missing.Value, StringTable.ReadPackedString(84862) & _databasePassword)

                        Else

                            CallByName(CConADO, StringTable.ReadPackedString(85074), CallType.Method, _databaseName, tPathTmp)

                        End If

                        ' This is set only when the compaction call returned without throwing. An
                        ' exception still passes through the Finally below, which releases the COM
                        ' object.
                        aResult = True

                    Finally

                        If CConADO IsNot Nothing Then

                            ' The COM object is released right away rather than left to the
                            ' garbage collector, before the files are deleted and moved.
                            Marshal.FinalReleaseComObject(CConADO)
                            CConADO = Nothing

                        End If

                    End Try

                    '
                    'Substitui o banco de dados original pela cópia compactada
                    '
                    If aResult Then

                        ' File.Move will not overwrite, so the original is deleted first. Until
                        ' the Move completes, only the compacted copy exists on disk.
                        IO.File.Delete(_databaseName)


                        IO.File.Move(tPathTmp, _databaseName)

                    End If

                    '
                    'Controle de segurança - Evento da compactação do banco de dados
                    RaiseEvent DatabaseCompacted()

                    ' The Return runs inside the Try, so the Finally still reopens the connection
                    ' if it was open before.
                    Return True

                Else

                    ' CompactQueries supplies the compaction statements for this driver. If it is
                    ' Nothing or empty, the method throws further down.
                    Dim tSqlList() As String = _driver.CompactQueries

                    '
                    'Se existe SQL de compactação para o driver, compacta, senão sai de cena
                    If tSqlList IsNot Nothing AndAlso tSqlList.Length > 0 Then

                        ' The SupportsSubqueries flag decides between running the statements once
                        ' per table or once for the whole database.
                        Dim tPerTable As Boolean = _driver.SupportsSubqueries

                        '
                        'Monta a string de conexão de destino
                        tDestConStr = BuildDriverConnectionString(_databaseName, _systemDatabaseName, String.Empty, False)

                        '
                        'Compacta tabela por tabela
                        If tPerTable Then

                            tTables = TablesList()  'todas as tabelas da base

                            For tI = 0 To tTables.Length - 1
                                '
                                'Para cada tabela, executa os SQLs de compactação
                                '
                                For tC = 0 To tSqlList.Length - 1
                                    '
                                    '
                                    Dim tParam As New System.Collections.Specialized.ListDictionary
                                    ' On this branch tPathTmp is still empty, because it is only
                                    ' assigned in the Access branch.
                                    tParam.Add(StringTable.ReadPackedString(85105), tPathTmp)
                                    tParam.Add(StringTable.ReadPackedString(84212), tTables(tI))
                                    tParam.Add(StringTable.ReadPackedString(84235), tDestConStr)
                                    tParam.Add(StringTable.ReadPackedString(84272), _databaseName)
                                    tParam.Add(StringTable.ReadPackedString(84301), _systemDatabaseName)
                                    tParam.Add(StringTable.ReadPackedString(84322), _userName)
                                    tParam.Add(StringTable.ReadPackedString(84343), _userPassword)
                                    '
                                    tSql = ApplyParameterList(tSqlList(tC), tParam)
                                    ' Exit For leaves only the statement loop, so compaction goes
                                    ' on with the next table.
                                    If String.IsNullOrEmpty(tSql) Then Exit For 'sai se não foi determinado o sql

                                    ' Text wrapped in these two markers is treated as code for
                                    ' CompileAndRun, not SQL. Only a True result moves on. Nothing
                                    ' or False returns tResult, which stays False, and the event
                                    ' is not raised.
                                    If tSql.StartsWith(StringTable.ReadPackedString(32722)) AndAlso tSql.EndsWith(StringTable.ReadPackedString(32725)) Then

                                        tRetorno = CompileAndRun(tSql, tParam)

                                        If tRetorno IsNot Nothing Then

                                            If CBool(tRetorno) Then Continue For

                                        End If
                                        '
                                        Return tResult

                                    Else

                                        ExecuteSqlCommand(tSql, True)

                                    End If
                                Next
                            Next

                        Else

                            '
                            'Compacta a base inteira de uma vez
                            '
                            Dim tParam As New System.Collections.Specialized.ListDictionary
                            tParam.Add(StringTable.ReadPackedString(85105), tPathTmp)
                            tParam.Add(StringTable.ReadPackedString(84235), tDestConStr)
                            tParam.Add(StringTable.ReadPackedString(84272), _databaseName)
                            tParam.Add(StringTable.ReadPackedString(84301), _systemDatabaseName)
                            tParam.Add(StringTable.ReadPackedString(84322), _userName)
                            tParam.Add(StringTable.ReadPackedString(84343), _userPassword)

                            '
                            For tC = 0 To tSqlList.Length - 1

                                tSql = ApplyParameterList(tSqlList(tC), tParam)
                                '
                                If String.IsNullOrEmpty(tSql) Then Exit For 'sai se não foi determinado o sql
                                '
                                If tSql.StartsWith(StringTable.ReadPackedString(32722)) AndAlso tSql.EndsWith(StringTable.ReadPackedString(32725)) Then
                                    tRetorno = CompileAndRun(tSql, tParam)
                                    '
                                    If tRetorno IsNot Nothing Then
                                        If CBool(tRetorno) Then Continue For
                                    End If
                                    '
                                    Return tResult
                                    '
                                Else
                                    ExecuteSqlCommand(tSql, True)
                                End If
                            Next


                        End If

                        '
                        'Controle de segurança - Evento da compactação do banco de dados
                        RaiseEvent DatabaseCompacted()

                        Return True

                    Else

                        '
                        'Não há SQL de compactação para este driver
                        '
                        Throw New Exception(StringTable.ReadPackedString(85126))

                    End If

                End If

            Finally

                '
                'Restaura a conexão, se estava aberta antes da compactação
                If tReopen Then
                    ' Open is called when the connection object is gone or is no longer open.
                    If _activeConnection Is Nothing Then

                        Open()

                    Else

                        If Not IsOpen Then

                            Open()

                        End If

                    End If

                End If

            End Try


        End Function

        Public Function DatabaseCreate(ByVal DBName As String) As Boolean

            ' The shorter overloads default the system and password to empty strings and
            ' OpenConnection to True.
            Return DatabaseCreate(DBName, String.Empty, String.Empty, True)

        End Function

        Public Function DatabaseCreate(ByVal DBName As String, ByVal DBSystem As String) As Boolean

            Return DatabaseCreate(DBName, DBSystem, String.Empty, True)

        End Function

        Public Function DatabaseCreate(ByVal DBName As String, ByVal OpenConnection As Boolean) As Boolean

            Return DatabaseCreate(DBName, String.Empty, String.Empty, OpenConnection)

        End Function

        Public Function DatabaseCreate(ByVal DBName As String, ByVal DBSystem As String, ByVal OpenConnection As Boolean) As Boolean

            Return DatabaseCreate(DBName, DBSystem, String.Empty, OpenConnection)

        End Function

        Public Function DatabaseCreate(ByVal DBName As String, ByVal DBSystem As String, ByVal DBPassword As String) As Boolean

            Return DatabaseCreate(DBName, DBSystem, DBPassword, True)

        End Function

        Public Function DatabaseCreate(ByVal DBName As String, ByVal DBSystem As String, ByVal DBPassword As String, ByVal OpenConnection As Boolean) As Boolean

            Dim pResult As Boolean = False
            Dim pEx As Exception = Nothing
            ' This checks only that a connection object exists, not that it is in the open state.
            Dim pCurrentDbWasOpen As Boolean = (_activeConnection IsNot Nothing)

            ' These values are saved because the server branch overwrites _databaseName, and every
            ' outcome below restores or replaces them.
            Dim tBkpDBName As String = _databaseName
            Dim tBkpPassword As String = _databasePassword
            Dim tBkpDBSystem As String = _systemDatabaseName

            If pCurrentDbWasOpen Then

                '
                'Close All recordset and the Connection
                ReleaseResources(False)

            End If

            Dim tDB As ADOX.Catalog = Nothing
            Dim tConThing As Object = Nothing   'conexão criada pelo catálogo ADOX

            '
            'Verifica se o tipo de banco é ACCESS ou OUTROS
            If ProviderType = ProviderTypeEnum.ACCESS Then

                Try

                    '
                    'Monta a string de conexão ABSOLUTA incluindo o nome e/ou senha
                    Dim tConStr As String = BuildDriverConnectionString(DBName, DBSystem, DBPassword, False)
                    ' This makes sure a separator precedes the extra parameter appended on the
                    ' next line.
                    If Not tConStr.EndsWith(StringTable.ReadPackedString(79)) Then tConStr &= StringTable.ReadPackedString(79)
                    tConStr &= StringTable.ReadPackedString(85247)

                    '
                    'Cria a base de dados com o catálogo ADOX
                    tDB = New ADOX.CatalogClass()
                    ' Create returns a live connection, which the Finally block closes and
                    ' releases.
                    tConThing = tDB.Create(tConStr)

                Catch ex As Exception

                    '
                    'Caso não consiga criar, retorna erro
                    pEx = ex

                Finally

                    '
                    'Fecha e libera a conexão
                    If tConThing IsNot Nothing Then

                        ' Only an ADODB.Connection gets an explicit Close. The COM reference is
                        ' released whatever its type.
                        If TypeOf tConThing Is ADODB.Connection Then

                            DirectCast(tConThing, ADODB.Connection).Close()

                        End If

                        Marshal.FinalReleaseComObject(tConThing)
                        tConThing = Nothing

                    End If

                    If tDB IsNot Nothing Then

                        Marshal.FinalReleaseComObject(tDB)
                        tDB = Nothing

                    End If

                End Try

            ElseIf ProviderType = ProviderTypeEnum.SQLite Then

                Dim tConSqlite As System.Data.Common.DbConnection = Nothing
                Try
                    Dim tConStr As String = BuildDriverConnectionString(DBName, DBSystem, DBPassword, False)
                    ' A parameter is stripped from the string before opening. Opening a SQLite
                    ' connection is what creates the file.
                    tConStr = ConnectionStringBuild.RemoveParameter(tConStr, StringTable.ReadPackedString(85294))

                    tConSqlite = DirectCast(CreateProviderInstance(ProviderDriver.ConnectionClassName), System.Data.Common.DbConnection)
                    '
                    tConSqlite.ConnectionString = tConStr
                    tConSqlite.Open()

                Catch ex As Exception
                    '
                    'Caso não consiga criar, retorna erro
                    pEx = ex

                Finally
                    '
                    'Fecha e libera a conexão
                    If tConSqlite IsNot Nothing Then

                        If tConSqlite.State <> ConnectionState.Closed Then
                            tConSqlite.Close()

                        End If

                        tConSqlite.Dispose()
                        tConSqlite = Nothing

                    End If
                End Try


            Else

                '
                'Obtém o SQL de criação do banco de dados para o driver
                Dim tSql As String = _driver.DatabaseCreateQuery

                ' Errors are stored in pEx instead of being thrown here, so the connection fields
                ' are restored before the rethrow at the end.
                Try

                    '
                    'Verifica se tem SQL a ser executado
                    If tSql.Length > 0 Then

                        ' _databaseName takes the driver's DefaultDatabaseName value as the base to
                        ' connect to while the database is created. An empty value skips opening.
                        ' The saved value is restored afterwards.
                        _databaseName = _driver.DefaultDatabaseName

                        '
                        'Verifica se foi definida uma base para a conexão
                        If _databaseName.Length > 0 Then

                            'Abre uma conexão com o banco
                            If Not Open() Then

                                ' A failed Open records this error, but the statement still runs.
                                ' A later failure in this block replaces pEx.
                                pEx = New Exception(StringTable.ReadPackedString(85321) & _driver.ProviderName & StringTable.ReadPackedString(85376) & DBName)

                            End If

                        End If

                        '
                        'Monta a string de conexão sem a senha
                        Dim tConStr As String = BuildDriverConnectionString(DBName, DBSystem, String.Empty, False)

                        Dim tParam As New System.Collections.Specialized.ListDictionary
                        tParam.Add(StringTable.ReadPackedString(85435), DBName)
                        tParam.Add(StringTable.ReadPackedString(85462), DBSystem)
                        tParam.Add(StringTable.ReadPackedString(84235), tConStr)
                        tParam.Add(StringTable.ReadPackedString(84322), _userName)
                        tParam.Add(StringTable.ReadPackedString(84343), _userPassword)

                        '
                        'Obtém o sql
                        tSql = ApplyParameterList(tSql, tParam)
                        If tSql.StartsWith(StringTable.ReadPackedString(32722)) AndAlso tSql.EndsWith(StringTable.ReadPackedString(32725)) Then

                            '
                            'Executa o SQL e obtém o retorno
                            Dim tRet As Object = CompileAndRun(tSql, tParam)
                            '
                            If tRet IsNot Nothing Then

                                If CBool(tRet) Then

                                    ' Exit Try with pEx still Nothing counts as a successful
                                    ' creation.
                                    Exit Try

                                End If

                            End If

                            '
                            'Trata os erros ocorridos na execução do SQL
                            pEx = New Exception(StringTable.ReadPackedString(85321) & _driver.ProviderName & StringTable.ReadPackedString(85376) & DBName)
                            ' A code statement that returns Nothing or False is reported with the
                            ' same error as a failed SQL command.
                            Exit Try

                        End If

                        '
                        'Cria a base de dados
                        If Not ExecuteSqlCommand(tSql, True) Then

                            pEx = New Exception(StringTable.ReadPackedString(85321) & _driver.ProviderName & StringTable.ReadPackedString(85376) & DBName)

                        End If

                    Else

                        '
                        'Tipo não identificado para criação
                        pEx = New Exception(StringTable.ReadPackedString(85489))

                    End If

                Catch ex As Exception

                    pEx = ex

                Finally

                    ' This closes the connection used for creation on every path, including
                    ' success, failure and Exit Try.
                    ReleaseResources(False)

                End Try

            End If
            '
            '
            If pEx Is Nothing Then

                '
                'Armazena o nome do banco de dados criado como atual
                If OpenConnection Then

                    ' With OpenConnection, the new database becomes the current one, and the
                    ' method returns the result of opening it.
                    _databaseName = DBName
                    _databasePassword = DBPassword
                    _systemDatabaseName = DBSystem

                    '
                    'Reestabelece a conexão atual
                    pResult = Open()

                Else

                    '
                    'Reestabelece os valores retirados
                    _databaseName = tBkpDBName
                    _databasePassword = tBkpPassword
                    _systemDatabaseName = tBkpDBSystem

                    ' When OpenConnection is False and nothing was open before, a successful
                    ' creation still returns False.
                    If pCurrentDbWasOpen Then pResult = Open()

                End If

            Else

                '
                'Retorna as variáveis de conexão que haviam sido alteradas no inicio da função
                _databaseName = tBkpDBName
                _databasePassword = tBkpPassword
                _systemDatabaseName = tBkpDBSystem

                ' The previous connection is reopened before the error is rethrown. If Open itself
                ' throws, that exception replaces pEx.
                If pCurrentDbWasOpen Then pResult = Open()

                '
                'Throw the exception
                Throw pEx

            End If

            Return pResult

        End Function

        Public Function DatabaseDelete(ByVal DBName As String) As Boolean

            Dim pResult As Boolean = False

            '
            'Bancos baseados em arquivo são excluídos diretamente
            If ProviderType = ProviderTypeEnum.ACCESS OrElse ProviderType = ProviderTypeEnum.SQLite Then

                ' For file-based engines, a missing file throws instead of returning False.
                If Not (System.IO.File.Exists(DBName)) Then Throw New Exception(StringTable.ReadPackedString(85606) & DBName & StringTable.ReadPackedString(1562))

                IO.File.Delete(DBName)

                pResult = True
                Return pResult

            Else

                ' DatabaseDeleteQuery holds this driver's drop statement. An empty value throws below.
                Dim tSql As String = _driver.DatabaseDeleteQuery

                '
                'Verifica se existe implementação de SQL para deletar o banco de dados
                If tSql.Length > 0 Then

                    '
                    'Monta a string de conexão do destino
                    Dim tDestConStr As String = BuildDriverConnectionString(DBName, _systemDatabaseName, String.Empty, False)

                    '
                    'Cria parâmetros para do SQL
                    Dim tParamSql As New System.Collections.Specialized.ListDictionary
                    tParamSql.Add(StringTable.ReadPackedString(85697), DBName)
                    tParamSql.Add(StringTable.ReadPackedString(84235), tDestConStr)
                    tParamSql.Add(StringTable.ReadPackedString(84272), _databaseName)
                    tParamSql.Add(StringTable.ReadPackedString(84301), _systemDatabaseName)
                    tParamSql.Add(StringTable.ReadPackedString(84322), _userName)
                    tParamSql.Add(StringTable.ReadPackedString(84343), _userPassword)

                    '
                    'Processa o SQL e executa 
                    tSql = ApplyParameterList(tSql, tParamSql)
                    If tSql.StartsWith(StringTable.ReadPackedString(32722)) AndAlso tSql.EndsWith(StringTable.ReadPackedString(32725)) Then

                        Dim tretorno As Object = CompileAndRun(tSql, tParamSql)
                        '
                        If tretorno IsNot Nothing Then

                            ' If the code statement returns Nothing, pResult stays False.
                            pResult = CBool(tretorno)

                        End If

                    Else

                        '
                        'Exclui a base de dados
                        pResult = ExecuteSqlCommand(tSql, True)

                    End If

                Else

                    '
                    '
                    Throw New Exception(StringTable.ReadPackedString(85726))

                End If
            End If

            Return pResult

        End Function

        Public Function DatabaseExist(ByVal DBName As String) As Boolean

            ' The lookup is a case-insensitive match against DatabasesList, where -1 means not
            ' found.
            Return (DataShared.IndexOfIgnoreCase(DatabasesList(), DBName) <> -1)

        End Function

        Public Function DatabaseRestore(ByVal DBName As String) As Boolean

            ' The source is the file the one-argument DatabaseBackup writes for this database.
            Return DatabaseRestore(DBName, IO.Path.Combine(GetSetting("BrareVia", DriverName, DataShared.KeyLastPathBackup, DataShared.GetExecutingDirectory()), IO.Path.GetFileNameWithoutExtension(DBName) & ".ndb"))

        End Function

    End Class

End Namespace
