Imports About

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable


    ' Stauta interno

#Region " Metodi Tabelle "

    ''' <summary>
    ''' Ritorna "True" se il campo esiste nella tabella.
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="FieldName"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldExist(
            TableName As String,
            FieldName As String) As Boolean

        Dim bRet As Boolean

        bRet = False

        Dim cmd As Command = Nothing
        Dim dtb As DataTable = Nothing

        ' There is no Catch, so a missing table or a failing query raises to the caller instead of
        ' returning False. Finally still disposes the table and the command.
        Try
            Dim sSQL As String

            sSQL = StringTable.ReadPackedString(83661) & FormatSQL(TableName, False)
            sSQL = DataShared.ApplyRowLimit(sSQL, ProviderType, 1)
            cmd = CreateCommand(sSQL, True)
            dtb = DataTable(cmd)
            ' Only the columns of the result are checked, not its rows, so a table with no records
            ' still reports its fields.
            bRet = Not (dtb.Columns.IndexOf(FieldName) = -1)

        Finally

            If dtb IsNot Nothing Then
                dtb.Dispose()
                dtb = Nothing
            End If

            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

        TableFieldExist = bRet

    End Function

    ''' <summary>
    ''' Ritorna la struttura di un campo della tabella specificata.
    '''
    ''' Il database deve supportare il comando seguente: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName">Nome della tabella</param>
    ''' <param name="FieldName">Nome del campo da analizzare</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldInfo(
            TableName As String,
            FieldName As String) As Field

        ' By default there is no full schema and no autoincrement detail.
        Return Me.TableFieldInfo(TableName, FieldName, False, False)

    End Function

    ''' <summary>
    ''' Ritorna la struttura di un campo della tabella specificata.
    '''
    ''' Il database deve supportare il comando seguente: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName">Nome della tabella</param>
    ''' <param name="FieldName">Nome del campo da analizzare</param>
    ''' <param name="FullSchema">Se true il controllo viene effettuato sull'intero schema SQL disponibile:
    ''' tutte le proprietà dei campi della tabella, includendo oltre i nomi e i tipi di
    ''' campi, anche tutte le costanti, le regole di integrità referenziale, i trigger e così via.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldInfo(
            TableName As String,
            FieldName As String,
            FullSchema As Boolean) As Field

        ' Autoincrement detail is left off.
        Return Me.TableFieldInfo(TableName, FieldName, FullSchema, False)

    End Function


    ''' <summary>
    ''' Ritorna la struttura di un campo della tabella specificata.
    '''
    ''' Il database deve supportare il comando seguente: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName">Nome della tabella</param>
    ''' <param name="FieldName">Nome del campo da analizzare</param>
    ''' <param name="FullSchema">Se true il controllo viene effettuato sull'intero schema SQL disponibile:
    ''' tutte le proprietà dei campi della tabella, includendo oltre i nomi e i tipi di
    ''' campi, anche tutte le costanti, le regole di integrità referenziale, i trigger e così via.</param>
    ''' <param name="IncludeAutoincrement">Consente di ritornare la thec dei Field comprendendo il parametro AutoIncrement.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldInfo(
            TableName As String,
            FieldName As String,
            FullSchema As Boolean,
            IncludeAutoincrement As Boolean) As Field

        Dim ret As Field = Nothing

        Dim Database As String = String.Empty
        Dim UserName As String = String.Empty
        Dim Name As String = String.Empty

        ' The database, owner and table parts are handed to Field.Create together with the column
        ' data.
        ParseThreePartName(TableName, Database, UserName, Name)

        If (ProviderType = ProviderTypeEnum.Access) Then

            Dim rs As ADODB.Recordset = Nothing

            Try
                Dim sSQL As String
                If (ProviderType = ProviderTypeEnum.Access) Then

                    rs = New ADODB.Recordset()

                    ' The query names FieldName before TableName, so the first column of the
                    ' result, read below, is the requested field.
                    sSQL = StringTable.ReadPackedString(83549) + FormatSQL(FieldName, False) + StringTable.ReadPackedString(83564) + FormatSQL(TableName, False)

                    ' This is a server-side, read-only keyset cursor. Only column metadata is
                    ' taken from it, and no rows are changed.
                    rs.CursorLocation = ADODB.CursorLocationEnum.adUseServer

                    rs.Open(sSQL, GetAdodbConnection(), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

                    ret = New Field()
                    ret.Create(Me, 0, rs.Fields(0), Database, UserName, Name, IncludeAutoincrement)

                Else

                    sSQL = DataShared.ApplyRowLimit(StringTable.ReadPackedString(83549) + FormatSQL(FieldName, False) + StringTable.ReadPackedString(83564) + FormatSQL(TableName, False), _driver.ProviderType, 1)

                    rs = New ADODB.Recordset()

                    rs.CursorLocation = ADODB.CursorLocationEnum.adUseServer

                    rs.Open(sSQL, GetAdodbConnection(), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If (FullSchema) Then

                        Using dtb As DataTable = DataShared.RecordsetSchemaTable(_driver, rs)

                            For i As Integer = 0 To dtb.Rows.Count - 1

                                Dim row As System.Data.DataRow = dtb.Rows(i)

                                If (row(StringTable.ReadPackedString(83690)).ToString().ToUpper() = FieldName.ToUpper()) Then

                                    ret = New Field()
                                    ret.Create(Me, row, Database, UserName, Name, IncludeAutoincrement)

                                    Exit For

                                End If

                            Next

                        End Using

                    Else

                        Dim fld As ADODB.Field = rs.Fields(FieldName)
                        Dim datatype As DataTypeEnum
                        datatype = DataShared.ToDataType(_driver, CInt(fld.Type), fld.DefinedSize, fld.Precision, fld.NumericScale)

                        ret = New Field()
                        ret.Create(Me, fld.Name, DataShared.ToClrType(datatype), fld.DefinedSize)

                    End If

                End If

            Finally

                ' Called on every exit, including when Open throws.
                DataShared.CloseRecordset(rs, False)

            End Try

        Else

            Dim cmd As System.Data.Common.DbCommand = Nothing
            Dim rs As System.Data.Common.DbDataReader = Nothing
            Dim dtb As DataTable = Nothing

            Try
                ' The command type is instantiated by name from the provider assembly. DirectCast
                ' throws if that type is not a DbCommand.
                cmd = DirectCast(_providerAssembly.CreateInstance(_driver.ProviderCommandClassName), System.Data.Common.DbCommand)

                cmd.Connection = GetDbConnection()

                ' The pending transaction is attached so the schema read runs inside it on the
                ' same connection.
                If (Not (Me._activeTransaction Is Nothing)) Then
                    cmd.Transaction = DirectCast(Me._activeTransaction, System.Data.Common.DbTransaction)
                End If

                cmd.CommandType = System.Data.CommandType.Text

                ' A value of -1 keeps the provider's default timeout.
                If (Me._commandTimeoutSeconds <> -1) Then
                    cmd.CommandTimeout = CInt(Me._commandTimeoutSeconds)
                End If

                If ProviderType = ProviderTypeEnum.Access Then

                    cmd.CommandText = StringTable.ReadPackedString(83549) + FormatSQL(FieldName, False) + StringTable.ReadPackedString(83564) + FormatSQL(TableName, False)

                Else

                    cmd.CommandText = DataShared.ApplyRowLimit(StringTable.ReadPackedString(83549) + FormatSQL(FieldName, False) + StringTable.ReadPackedString(83564) + FormatSQL(TableName, False), _driver.ProviderType, 1)

                End If

                If (FullSchema) Then
                    ' SchemaOnly returns column metadata without reading rows, and KeyInfo adds
                    ' key and base-table information to that metadata.
                    rs = cmd.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
                Else
                    rs = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                End If

                If (FullSchema) Then

                    ' The schema is copied first and the reader closed at once, because the loop
                    ' below needs only the table and an open reader would keep the connection
                    ' busy.
                    dtb = DataShared.ReaderSchemaTable(rs)

                    If (rs IsNot Nothing) Then
                        If (Not (rs.IsClosed)) Then
                            rs.Close()
                        End If
                        rs.Dispose()
                        rs = Nothing
                    End If

                    For i As Integer = 0 To dtb.Rows.Count - 1

                        Dim row As System.Data.DataRow = dtb.Rows(i)

                        ' Names are compared in upper case, so "Code" matches "CODE". If no row
                        ' matches, ret stays Nothing and the caller gets Nothing.
                        If (row(StringTable.ReadPackedString(83690)).ToString().ToUpper() = FieldName.ToUpper()) Then

                            ret = New Field()
                            ret.Create(Me, row, Database, UserName, Name, IncludeAutoincrement)

                            Exit For

                        End If

                    Next

                Else

                    ' Without full schema only the name and CLR type are known, so size is passed
                    ' as 0. If no column matches, ret stays Nothing.
                    For i As Integer = 0 To rs.FieldCount - 1

                        If (rs.GetName(i).ToUpper() = FieldName.ToUpper()) Then

                            ret = New Field()
                            ret.Create(Me, rs.GetName(i), rs.GetFieldType(i), 0)

                        End If

                    Next

                End If

            Finally

                ' This repeats the reader cleanup for paths that did not close it early. The
                ' Nothing check covers both the early close and a failure before ExecuteReader.
                If (rs IsNot Nothing) Then
                    If (Not (rs.IsClosed)) Then
                        rs.Close()
                    End If
                    rs.Dispose()
                    rs = Nothing
                End If

                If (dtb IsNot Nothing) Then
                    dtb.Dispose()
                    dtb = Nothing
                End If

                If (cmd IsNot Nothing) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If

            End Try

        End If

        TableFieldInfo = ret

    End Function

    ''' <summary>
    ''' Ritorna la collezione Field di tutti i campi della tabella.
    '''
    ''' Il database deve supportare il seguente comand: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <returns>Fields</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldsList(
            TableName As String) As Fields

        ' By default there is no full schema, no autoincrement detail and no NoLock.
        Return Me.TableFieldsList(TableName, False, False)

    End Function

    ''' <summary>
    ''' Ritorna la collezione Field di tutti i campi della tabella.
    '''
    ''' Il database deve supportare il seguente comand: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="FullSchema">Se true il controllo viene effettuato sull'intero schema SQL disponibile:
    ''' tutte le proprietà dei campi della tabella, includendo oltre i nomi e i tipi di
    ''' campi, anche tutte le costanti, le regole di integrità referenziale, i trigger e così via.</param>
    ''' <returns>Fields</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldsList(
            TableName As String,
            FullSchema As Boolean) As Fields

        ' Autoincrement detail and NoLock are left off.
        Return Me.TableFieldsList(TableName, FullSchema, False)

    End Function

    ''' <summary>
    ''' Ritorna la collezione Field di tutti i campi della tabella.
    '''
    ''' Il database deve supportare il seguente comand: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="FullSchema">Se true il controllo viene effettuato sull'intero schema SQL disponibile:
    ''' tutte le proprietà dei campi della tabella, includendo oltre i nomi e i tipi di
    ''' campi, anche tutte le costanti, le regole di integrità referenziale, i trigger e così via.</param>
    ''' <param name="IncludeAutoincrement">Consente di ritornare la thec dei Field comprendendo il parametro AutoIncrement.</param>
    ''' <returns>Fields</returns>
    Public Function TableFieldsList(
            TableName As String,
            FullSchema As Boolean,
            IncludeAutoincrement As Boolean) As Fields

        ' NoLock is left off.
        Return Me.TableFieldsList(TableName, FullSchema, IncludeAutoincrement, False)

    End Function

    ''' <summary>
    ''' Ritorna la collezione Field di tutti i campi della tabella.
    '''
    ''' Il database deve supportare il seguente comand: SET FMTONLY ON
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="FullSchema">Se true il controllo viene effettuato sull'intero schema SQL disponibile:
    ''' tutte le proprietà dei campi della tabella, includendo oltre i nomi e i tipi di
    ''' campi, anche tutte le costanti, le regole di integrità referenziale, i trigger e così via.</param>
    ''' <param name="IncludeAutoincrement">Consente di ritornare la thec dei Field comprendendo il parametro AutoIncrement.</param>
    ''' <param name="NoLock">Effettuare un lettura dei campi senza considerare eventuali blocchi
    ''' gestiti dallo stesso database (TYPE='MSSQL' solo with NOLOCK).</param>
    ''' <returns>Fields</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableFieldsList(
        TableName As String,
        FullSchema As Boolean,
        IncludeAutoincrement As Boolean,
        NoLock As Boolean) As Fields

        ' Created up front, so the caller gets an empty Fields, never Nothing, when the result has
        ' no columns.
        Dim ret As New Fields()

        Dim Database As String = String.Empty
        Dim UserName As String = String.Empty
        Dim Name As String = String.Empty

        ParseThreePartName(TableName, Database, UserName, Name)

        If (ProviderType = ProviderTypeEnum.Access) Then

            Dim rs As ADODB.Recordset = Nothing

            Try
                Dim sSQL As String
                If (ProviderType = ProviderTypeEnum.Access) Then

                    rs = New ADODB.Recordset()

                    ' With NoLock the table reference comes from SqlNoLock instead of FormatSQL,
                    ' and the rest of the query is unchanged.
                    sSQL = StringTable.ReadPackedString(83661) & If(NoLock, SqlNoLock(TableName), FormatSQL(TableName, False))

                    rs.CursorLocation = ADODB.CursorLocationEnum.adUseServer

                    rs.Open(sSQL, GetAdodbConnection(), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

                    ' One Field is made per result column, in result order, and i is passed as the
                    ' column position.
                    For i As Integer = 0 To rs.Fields.Count - 1

                        Dim itm As Field

                        itm = New Field()
                        itm.Create(Me, i, rs.Fields(i), Database, UserName, Name, IncludeAutoincrement)
                        ret.Add(itm)

                    Next

                Else

                    sSQL = DataShared.ApplyRowLimit(StringTable.ReadPackedString(83661) & If(NoLock, SqlNoLock(TableName), FormatSQL(TableName, False)), _driver.ProviderType, 1)

                    rs = New ADODB.Recordset()

                    rs.CursorLocation = ADODB.CursorLocationEnum.adUseServer

                    rs.Open(sSQL, GetAdodbConnection(), ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                    If (FullSchema) Then

                        Using dtb As DataTable = DataShared.RecordsetSchemaTable(_driver, rs)

                            For i As Integer = 0 To dtb.Rows.Count - 1

                                Dim itm As Field

                                Dim row As System.Data.DataRow = dtb.Rows(i)

                                itm = New Field()
                                itm.Create(Me, row, Database, UserName, Name, IncludeAutoincrement)
                                ret.Add(itm)

                            Next

                        End Using

                    Else

                        For i As Integer = 0 To rs.Fields.Count - 1

                            Dim itm As Field

                            Dim fld As ADODB.Field = rs.Fields(i)
                            Dim datatype As DataTypeEnum

                            datatype = DataShared.ToDataType(_driver, CInt(fld.Type), fld.DefinedSize, fld.Precision, fld.NumericScale)

                            itm = New Field()
                            itm.Create(Me, fld.Name, DataShared.ToClrType(datatype), fld.DefinedSize)
                            ret.Add(itm)

                        Next

                    End If

                End If

            Finally

                DataShared.CloseRecordset(rs, False)

            End Try

        Else

            Dim cmd As System.Data.Common.DbCommand = Nothing
            Dim rs As System.Data.Common.DbDataReader = Nothing
            Dim dtb As DataTable = Nothing

            Try
                cmd = DirectCast(_providerAssembly.CreateInstance(_driver.ProviderCommandClassName), System.Data.Common.DbCommand)

                cmd.Connection = GetDbConnection()

                If (Not (Me._activeTransaction Is Nothing)) Then
                    cmd.Transaction = DirectCast(Me._activeTransaction, System.Data.Common.DbTransaction)
                End If

                cmd.CommandType = System.Data.CommandType.Text

                If ProviderType = ProviderTypeEnum.Access Then
                    cmd.CommandText = StringTable.ReadPackedString(83661) & If(NoLock, SqlNoLock(TableName), FormatSQL(TableName, False))
                Else
                    cmd.CommandText = DataShared.ApplyRowLimit(StringTable.ReadPackedString(83661) & If(NoLock, SqlNoLock(TableName), FormatSQL(TableName, False)), _driver.ProviderType, 1)
                End If

                If (Me._commandTimeoutSeconds <> -1) Then
                    cmd.CommandTimeout = CInt(Me._commandTimeoutSeconds)
                End If

                If (FullSchema) Then
                    rs = cmd.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
                Else
                    rs = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                End If

                If (FullSchema) Then

                    dtb = DataShared.ReaderSchemaTable(rs)

                    If (rs IsNot Nothing) Then
                        If (Not (rs.IsClosed)) Then
                            rs.Close()
                        End If
                        rs.Dispose()
                        rs = Nothing
                    End If

                    For i As Integer = 0 To dtb.Rows.Count - 1

                        Dim itm As Field

                        Dim row As System.Data.DataRow = dtb.Rows(i)

                        itm = New Field()
                        itm.Create(Me, row, Database, UserName, Name, IncludeAutoincrement)
                        ret.Add(itm)

                    Next

                Else

                    ' As in TableFieldInfo, only name and CLR type are known here, so size is 0.
                    For i As Integer = 0 To rs.FieldCount - 1

                        Dim itm As Field

                        itm = New Field()
                        itm.Create(Me, rs.GetName(i), rs.GetFieldType(i), 0)
                        ret.Add(itm)

                    Next

                End If

            Finally

                If (rs IsNot Nothing) Then
                    If (Not (rs.IsClosed)) Then
                        rs.Close()
                    End If
                    rs.Dispose()
                    rs = Nothing
                End If

                If (dtb IsNot Nothing) Then
                    dtb.Dispose()
                    dtb = Nothing
                End If

                If (cmd IsNot Nothing) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If

            End Try

        End If

        TableFieldsList = ret

    End Function

    ''' <summary>
    ''' Ritorma "True" se la tabella contiene almenos un campo binario.
    ''' </summary>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableHasBinaryFields(
        TableName As String) As Boolean

        ' This uses the plain column list without full schema. A table with no dtBinary column, or
        ' with no columns at all, gives False.
        Dim flds As Fields = Me.TableFieldsList(TableName)

        For Each fld As Field In flds

            If (fld.DataType = DataTypeEnum.dtBinary) Then

                Return True

            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Esegue la copia di una parte dei dati tra una tabella e un'altra.
    ''' </summary>
    ''' <returns>True/False (Con Throw se Test=True)</returns>
    ''' <param name="TableSource">Tabella sorgente</param>
    ''' <param name="FieldsSource">Lista dei campi sorgenti</param>
    ''' <param name="TableDestination">Tabella destinazione</param>
    ''' <param name="FieldsDestination">Lista dei campi di destinazione</param>
    Public Function TableInsertSelect(
            TableSource As String,
            FieldsSource As String,
            TableDestination As String,
            FieldsDestination As String) As Boolean

        ' No filter and no table creation.
        Return TableInsertSelect(TableSource, FieldsSource, TableDestination, FieldsDestination, String.Empty, False)

    End Function

    ''' <summary>
    ''' Esegue la copia di una parte dei dati tra una tabella e un'altra.
    ''' </summary>
    ''' <returns>True/False (Con Throw se Test=True)</returns>
    ''' <param name="TableSource">Tabella sorgente</param>
    ''' <param name="FieldsSource">Lista dei campi sorgenti</param>
    ''' <param name="TableDestination">Tabella destinazione</param>
    ''' <param name="FieldsDestination">Lista dei campi di destinazione</param>
    ''' <param name="Where">Condizioni di copia</param>
    Public Function TableInsertSelect(
            TableSource As String,
            FieldsSource As String,
            TableDestination As String,
            FieldsDestination As String,
            Where As String) As Boolean

        ' No table creation.
        Return TableInsertSelect(TableSource, FieldsSource, TableDestination, FieldsDestination, Where, False)

    End Function

    ''' <summary>
    ''' Esegue la copia di una parte dei dati tra una tabella e un'altra.
    ''' </summary>
    ''' <returns>True/False (Con Throw se Test=True)</returns>
    ''' <param name="TableSource">Tabella sorgente</param>
    ''' <param name="FieldsSource">Lista dei campi sorgenti</param>
    ''' <param name="TableDestination">Tabella destinazione</param>
    ''' <param name="FieldsDestination">Lista dei campi di destinazione</param>
    ''' <param name="Where">Condizioni di copia</param>
    ''' <param name="CreateTable">Crea la tabella di destinazione se questa non esiste</param>
    Public Function TableInsertSelect(
            TableSource As String,
            FieldsSource As String,
            TableDestination As String,
            FieldsDestination As String,
            Where As String,
            CreateTable As Boolean) As Boolean

        Dim param As New System.Collections.Specialized.ListDictionary()

        ' The destination is built from the source's full schema with autoincrement detail. An
        ' existing destination is left as it is, and its layout is not compared with the source.
        If (CreateTable) Then

            If (Not (TableExist(TableDestination))) Then

                Dim fields As Fields

                fields = TableFieldsList(TableSource, True, True)

                TableCreate(TableDestination, fields)

            End If

        End If


        ' The template values are the source table and fields, the destination table and fields,
        ' and the filter.
        param = New System.Collections.Specialized.ListDictionary()

        param.Add(StringTable.ReadPackedString(95581), TableSource)
        param.Add(StringTable.ReadPackedString(88568), FieldsSource)

        param.Add(StringTable.ReadPackedString(95608), TableDestination)
        param.Add(StringTable.ReadPackedString(88597), FieldsDestination)

        param.Add(StringTable.ReadPackedString(23967), Where)

        Dim sSQL As String
        Dim sWHERE As String

        ' InsertSelectQuery supplies the main statement, while InsertSelectWhere builds an optional tail
        ' from the same values that may come back empty.
        sSQL = ApplyParameterList(_driver.InsertSelectQuery, param)
        sWHERE = ApplyOptionalParameters(_driver.InsertSelectWhere, param)

        ' The tail is appended only when it is not empty.
        If (sWHERE.Length > 0) Then
            sSQL = sSQL & StringTable.ReadPackedString(83577) & sWHERE
        End If

        ' The statement's result is the return value. This overload has no autoincrement or index
        ' handling.
        TableInsertSelect = ExecuteSqlCommand(sSQL, True)

    End Function

    ''' <summary>
    ''' Effettua la scrittura dei dati in una tabella.
    ''' L'operazione effettuata e' la creazione e l'inserimento dei dati
    ''' ogni chiamata aggiunge cio' che viene creato al contenuto
    ''' della tabella
    ''' </summary>
    ''' <param name="ConnectionSource"></param>
    ''' <param name="TableSource"></param>
    ''' <param name="FieldsSource"></param>
    ''' <param name="TableDestination"></param>
    ''' <param name="FieldsDestination"></param>
    ''' <param name="Where"></param>
    ''' <param name="CreateTable"></param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableInsertSelect(
            ConnectionSource As Connection,
            TableSource As String,
            FieldsSource As String,
            TableDestination As String,
            FieldsDestination As String,
            Where As String,
            CreateTable As Boolean) As Boolean

        ' Indexes are not copied.
        Return Me.TableInsertSelect(ConnectionSource, TableSource, FieldsSource, TableDestination, FieldsDestination, Where, CreateTable, False, False)

    End Function

    ''' <summary>
    ''' Effettua la scrittura dei dati in una tabella.
    ''' L'operazione effettuata e' la creazione e l'inserimento dei dati
    ''' ogni chiamata aggiunge cio' che viene creato al contenuto
    ''' della tabella
    ''' </summary>
    ''' <param name="ConnectionSource"></param>
    ''' <param name="TableSource"></param>
    ''' <param name="FieldsSource"></param>
    ''' <param name="TableDestination"></param>
    ''' <param name="FieldsDestination"></param>
    ''' <param name="Where"></param>
    ''' <param name="CreateTable"></param>
    ''' <param name="CreateIndexes">Effettua la creazione degli stessi indici presenti sulla tabella sorgente.</param>
    ''' <param name="IgnoreCreateIndexErrors">Ignora qualsiasi errore relativo alla creazione degli indici.</param>
    ''' <returns>True/False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableInsertSelect(
            ConnectionSource As Connection,
            TableSource As String,
            FieldsSource As String,
            TableDestination As String,
            FieldsDestination As String,
            Where As String,
            CreateTable As Boolean,
            CreateIndexes As Boolean,
            IgnoreCreateIndexErrors As Boolean) As Boolean

        Dim bRet As Boolean

        bRet = False

        Dim param As New System.Collections.Specialized.ListDictionary()

        ' This is True only between the opening statement for autoincrement columns and its
        ' closing counterpart. Finally uses it to issue the closing statement when the method
        ' leaves early.
        Dim bIdentityOpen As Boolean

        bIdentityOpen = False

        Try

            ' Only MSSQL and MySQL sources pass. Any other source throws before anything is read
            ' or created, and Finally then has nothing to close.
            Select Case (ConnectionSource.ProviderType)

                Case ProviderTypeEnum.MSSQL, ProviderTypeEnum.MySQL

                Case Else

                    Throw New NotSupportedException(StringTable.ReadPackedString(95645))

            End Select

            Dim flds As Fields

            ' The schema is read through the source connection with full schema and autoincrement
            ' detail. The same list builds the destination and tells whether any column is
            ' autoincrement.
            flds = ConnectionSource.TableFieldsList(TableSource, True, True)

            If (CreateTable) Then

                If (Not (TableExist(TableDestination))) Then

                    ' If creation fails, Exit Try skips the copy and the method returns False.
                    If (Not TableCreate(TableDestination, flds)) Then

                        Exit Try

                    End If

                End If

            End If

            ' This runs only for an MSSQL destination, and the opening statement is issued at most
            ' once, at the first autoincrement column found.
            If (ProviderType = ProviderTypeEnum.MSSQL) Then

                For Each fld As Field In flds

                    If (fld.AutoIncrement) Then

                        ExecuteSQL(StringTable.ReadPackedString(95758) & FormatSQL(TableDestination, False) & StringTable.ReadPackedString(95799))
                        ' The flag is set only after the statement has run, so a failure in it
                        ' does not trigger the closing statement.
                        bIdentityOpen = True

                        Exit For

                    End If

                Next

            End If

            Dim sTableSource As String

            sTableSource = TableSource

            ' The statement runs on this connection, so the source table is qualified with the
            ' source connection's database name, and each engine uses its own separator. The
            ' source must therefore be reachable from this connection under that name.
            If (ConnectionSource.ProviderType = ProviderTypeEnum.MSSQL) Then
                sTableSource = ConnectionSource.DatabaseName & StringTable.ReadPackedString(95806) & TableSource
            ElseIf (ConnectionSource.ProviderType = ProviderTypeEnum.MySQL) Then
                sTableSource = ConnectionSource.DatabaseName & StringTable.ReadPackedString(87845) & TableSource
            End If

            param = New System.Collections.Specialized.ListDictionary()

            param.Add(StringTable.ReadPackedString(95581), sTableSource)
            param.Add(StringTable.ReadPackedString(88568), FieldsSource)

            param.Add(StringTable.ReadPackedString(95608), TableDestination)
            param.Add(StringTable.ReadPackedString(88597), FieldsDestination)

            param.Add(StringTable.ReadPackedString(23967), Where)

            Dim sSQL As String
            Dim sWHERE As String

            sSQL = ApplyParameterList(_driver.InsertSelectQuery, param)
            sWHERE = ApplyOptionalParameters(_driver.InsertSelectWhere, param)

            If (Not (String.IsNullOrEmpty(sWHERE))) Then
                sSQL = sSQL & StringTable.ReadPackedString(83577) & sWHERE
            End If

            Dim bCopied As Boolean
            bCopied = ExecuteSqlCommand(sSQL, True)

            ' A failed copy returns False, and Finally still issues the closing statement.
            If Not (bCopied) Then
                Exit Try
            End If

            ' The closing statement is issued right after the copy, before index creation, and the
            ' flag is cleared so Finally does not issue it a second time.
            If (bIdentityOpen) Then

                bRet = ExecuteSQL(StringTable.ReadPackedString(95758) & FormatSQL(TableDestination, False) & StringTable.ReadPackedString(95811))
                bIdentityOpen = False

            End If

            ' Indexes are copied only when CreateTable is set, and then even if the destination
            ' already existed and may already hold indexes with the same names.
            ' IgnoreCreateIndexErrors lets such failures pass.
            If (CreateTable) Then

                If (CreateIndexes = True) Then

                    Dim idxs() As DataIndex
                    idxs = ConnectionSource.IndexesList(TableSource)

                    For i As Integer = 0 To idxs.Length - 1

                        Dim sFields() As String
                        ' For each index, its fields are read from the source by name, and it is
                        ' created on the destination under the same name with the same primary and
                        ' unique flags.
                        sFields = ConnectionSource.IndexFieldsList(TableSource, idxs(i).Name)

                        Try

                            bRet = IndexCreate(TableDestination, idxs(i).Name, idxs(i).Primaty, idxs(i).Unique, sFields)

                        Catch ex As Exception

                            ' Without IgnoreCreateIndexErrors the first failing index stops the
                            ' loop. Later indexes are not created, but the copied rows stay.
                            If (Not (IgnoreCreateIndexErrors)) Then

                                Throw ex

                            End If

                        End Try

                    Next

                End If

            End If

            ' This is reached only after a successful copy. The results of the closing statement
            ' and of IndexCreate do not change the returned True.
            bRet = True

        Finally

            ' This runs on every exit, whether by exception, failed create or failed copy, so this
            ' method does not leave the destination in the opened state.
            If (bIdentityOpen) Then
                ExecuteSQL(StringTable.ReadPackedString(95758) & FormatSQL(TableDestination, False) & StringTable.ReadPackedString(95811))
                bIdentityOpen = False
            End If

        End Try

        TableInsertSelect = bRet

    End Function

    ''' <summary>
    ''' Ritorna il numero di records presenti nella tabela specificata.
    '''
    ''' La funzione viene eseguita senza la gestione degli errori.
    ''' </summary>
    ''' <param name="TableName">Nome tabella</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableRecordCount(
            TableName As String) As Integer

        Dim rds As Recordset = Nothing

        TableRecordCount = 0

        ' There is no Catch, so query errors reach the caller. Finally only disposes the
        ' recordset.
        Try
            ' TableName is appended as given, without FormatSQL, so a name that needs quoting must
            ' arrive already quoted.
            rds = Me.Recordset(StringTable.ReadPackedString(95820) & TableName)

            ' An invalid result leaves the count at 0, the same as an empty table.
            If (rds.IsValid()) Then

                TableRecordCount = rds.GetInteger(StringTable.ReadPackedString(95893))

            End If

        Finally

            If (rds IsNot Nothing) Then
                rds.Dispose()
                rds = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Ritorna il numero di records presenti nella tabela specificata.
    '''
    ''' La funzione viene eseguita senza la gestione degli errori.
    ''' </summary>
    ''' <param name="TableName">Nome tabella</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function TableRecordCountLong(
           TableName As String) As Long

        Dim rds As Recordset = Nothing

        TableRecordCountLong = 0

        Try
            ' This is the same query as TableRecordCount, read as Long so counts above
            ' 2,147,483,647, the Integer maximum, fit.
            rds = Me.Recordset(StringTable.ReadPackedString(95820) & TableName)

            If (rds.IsValid()) Then

                TableRecordCountLong = rds.GetLong(StringTable.ReadPackedString(95893))

            End If

        Finally

            If (rds IsNot Nothing) Then
                rds.Dispose()
                rds = Nothing
            End If

        End Try

    End Function

#End Region

End Class
End Namespace
