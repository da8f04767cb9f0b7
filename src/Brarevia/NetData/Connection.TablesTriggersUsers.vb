Imports System.Collections.Specialized
Imports About

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
	Implements IDisposable
#Region "TRADUCTOR"
#End Region
#Region "RENOMBRAR TABLA"
	''' <summary>
	''' Renames a table in one of two ways. If the driver has a native rename template, it runs that
	''' template, first renaming the sequences of auto-increment fields that hold records when the
	''' driver supports it. Otherwise it rebuilds the table: create the new table, move the indexes,
	''' copy the rows, then drop the old table. Any failing step returns False. A missing old table
	''' or an empty field list throws instead.
	''' </summary>
	Public Function TableRename(ByVal OldTableName As String, ByVal NewTableName As String) As Boolean
		' The cache entry is evicted before any check, so even a call that later throws because
		' the old table is missing has already removed it from the cache.
		Me.RemoveTableFromCache(OldTableName)
		' --- Renombrar tabla
		Dim lDiccionario As New ListDictionary()
		' The old and new names go in under the keys the driver templates expect; this dictionary
		' is also what the final native rename query is filled from.
		lDiccionario.Add(StringTable.ReadPackedString(95916), OldTableName)
		lDiccionario.Add(StringTable.ReadPackedString(95945), NewTableName)
		' The existence check runs before any SQL is built or executed, so a missing table aborts
		' with no side effects beyond the cache eviction.
		If (Me.TableExist(OldTableName) = False) Then
			Throw New Exception(StringTable.ReadPackedString(95974) & OldTableName & StringTable.ReadPackedString(1562))
		End If
		' An empty TableRenameQuery means the driver has no native rename, which selects the
		' copy-based branch below.
		If (Me._driver.TableRenameQuery.Length > 0) Then
			Dim lSentenciaSQL As String = Me._driver.TableRenameSequenceQuery
			' Sequence renaming happens only when the driver defines both a sequence rename
			' template and an auto-increment existence query; otherwise the native rename runs
			' directly.
			If (lSentenciaSQL.Length > 0) Then
				If (Me._driver.AutoIncrementExistQuery.Length > 0) Then
					' A Nothing field list is treated as a failure and returns False, while an
					' empty list is treated as an error and throws.
					Dim lFields As Fields = Me.TableFieldsList(OldTableName, True, True)
					If (lFields Is Nothing) Then
						Return False
					End If
					If (lFields.Count = 0) Then
						Throw New Exception(StringTable.ReadPackedString(96061) & OldTableName & StringTable.ReadPackedString(1562))
					End If
					For Each lField As Field In lFields
						If (lField.AutoIncrement = True) Then
							' Only auto-increment fields for which RecordExists reports data get
							' their sequence renamed; other fields are skipped.
							If (Me.RecordExists(OldTableName, lField.Name) = True) Then
								' The dictionary is cleared and rebuilt for each field because
								' ListDictionary.Add throws on a duplicate key, so a second
								' auto-increment field could not add its two sequence entries on
								' top of the first one's.
								lDiccionario.Clear()
								lDiccionario.Add(StringTable.ReadPackedString(95916), OldTableName)
								lDiccionario.Add(StringTable.ReadPackedString(95945), NewTableName)
								' Each sequence entry is the formatted table name, a separator
								' piece and the formatted field name with a suffix, built once for
								' the old table name and once for the new one.
								lDiccionario.Add(StringTable.ReadPackedString(96152), Me.FormatSQL(OldTableName, False) & StringTable.ReadPackedString(81420) & Me.FormatSQL(lField.Name & StringTable.ReadPackedString(96187), False))
								lDiccionario.Add(StringTable.ReadPackedString(96196), Me.FormatSQL(NewTableName, False) & StringTable.ReadPackedString(81420) & Me.FormatSQL(lField.Name & StringTable.ReadPackedString(96187), False))
								' Each sequence rename executes immediately. A failure returns
								' False, and sequences renamed earlier in the loop stay renamed.
								lSentenciaSQL = Me.ApplyParameterValues(Me._driver.TableRenameSequenceQuery, lDiccionario)
								If (Me.ExecuteSqlCommand(lSentenciaSQL, True) = False) Then
									Return False
								End If
							End If
						End If
					Next
				End If
			End If
			' --- Renombramos
			lSentenciaSQL = Me.ApplyParameterList(Me._driver.TableRenameQuery, lDiccionario)
			' When the native rename statement fails, control falls through to the final Return
			' False.
			If (Me.ExecuteSqlCommand(lSentenciaSQL, True) = True) Then
				Return True
			End If
		Else
			' --- Alternativa
			Dim lFields As Fields = Me.TableFieldsList(OldTableName, True, True)
			If (lFields Is Nothing) Then
				Return False
			End If
			If (lFields.Count = 0) Then
				Throw New Exception(StringTable.ReadPackedString(96231) & OldTableName & StringTable.ReadPackedString(1562))
			End If
			' --- Obtenemos los campos
			Dim lStringFields As String = lFields.JoinFieldNames()
			' An existing table with the target name is dropped so that TableCreate can succeed;
			' if it cannot be dropped, the method returns False.
			If (Me.TableExist(NewTableName) = True) Then
				If (Me.TableDelete(NewTableName) = False) Then
					Return False
				End If
			End If
			' --- Creamos la tabla de campos
			If (Me.TableCreate(NewTableName, lFields) = False) Then
				Return False
			End If
			' --- Creamos los Indices
			Dim lTableIndexes As DataIndex() = Me.IndexesList(OldTableName)
			If (lTableIndexes.Length > 0) Then
				For lFixIndex As Integer = 0 To lTableIndexes.Length - 1
					Dim MyIndexFields As String() = Me.IndexFieldsList(OldTableName, lTableIndexes(lFixIndex).Name)
					' Indexes whose field list comes back empty are left untouched on the old
					' table.
					If (MyIndexFields.Length > 0) Then
						If (Me.IndexDelete(OldTableName, lTableIndexes(lFixIndex).Name) = False) Then
							Return False
						End If
						If (Me.IndexCreate(NewTableName, lTableIndexes(lFixIndex).Name, lTableIndexes(lFixIndex).Primaty, lTableIndexes(lFixIndex).Primaty, MyIndexFields) = False) Then
							Return False
						End If
					End If
				Next
			End If
			' --- Copiamos los datos
			If (Me.TableInsertSelect(OldTableName, lStringFields, NewTableName, lStringFields) = False) Then
				Return False
			End If
			' --- Eliminamos la tabla origen
			Return Me.TableDelete(OldTableName)
		End If
		' Reached only when the native rename statement fails to execute.
		Return False
    End Function
#End Region
#Region "LISTA DE TABLAS"
    ''' <summary>
    ''' Passes an empty schema name, so ParseTwoPartName receives empty input and the templates get
    ''' empty schema and owner values.
    ''' </summary>
    Public Function TablesList() As String()
        Return Me.TablesList(String.Empty)
    End Function
    ''' <summary>
    ''' Lists table names. The schema argument is split into schema and owner, which fill both the
    ''' column-name templates and the list query. The driver query is either a schema-collection
    ''' request, marked by a leading marker character, or plain SQL run through a command. The
    ''' Finally block disposes the table and the command on every path, including exceptions.
    ''' </summary>
    Public Function TablesList(ByVal SchemaName As String) As String()
		Dim lTablesList As String() = New String(-1) {}
		Dim MyCommand As Command = Nothing
		Dim MyTable As System.Data.DataTable = Nothing
        Dim MySchema As String = String.Empty
        Dim MyOwner As String = String.Empty
        Dim MyNameColumn As String = String.Empty
        Dim MyCatalogColumn As String = String.Empty
        Dim lCodigoSentencaSQL As String = String.Empty
        Dim Excludes As String() = Nothing
        Try
            Me.ParseTwoPartName(SchemaName, MySchema, MyOwner)
            Dim lDicionario = New ListDictionary()
            lDicionario.Add(StringTable.ReadPackedString(84272), MySchema)
            lDicionario.Add(StringTable.ReadPackedString(87820), MyOwner)
            MyNameColumn = Me.ApplyParameters(Me._driver.TablesNameColumn, lDicionario)
            ' The catalog column goes through ApplyOptionalParameters, while the name column goes
            ' through ApplyParameters.
            MyCatalogColumn = Me.ApplyOptionalParameters(Me._driver.TablesCatalogColumn, lDicionario)
            ' For SQLite, one name from the string table is passed to GetColumnValues as an
            ' exclusion, so it is left out of the result.
            If Me.ProviderType = ProviderTypeEnum.SQLite Then
                Excludes = New String() {StringTable.ReadPackedString(96322)}
            End If
            lCodigoSentencaSQL = Me._driver.TablesListQuery
            If (lCodigoSentencaSQL.StartsWith(StringTable.ReadPackedString(83876))) Then
                ' After the marker character is dropped, the text is split into a schema
                ' collection name (element 0) and parameter text (element 1). The template must
                ' therefore contain the separator, or reading element 1 fails.
                Dim lCodigoTabla As String() = Split(lCodigoSentencaSQL.Substring(1), StringTable.ReadPackedString(86124))
                Dim lParameters As Object() = New Object(-1) {}
                ' The named values are substituted into the parameter text. lParameters starts
                ' empty and is handed to ParseRecord with that text before OpenSchemaTable
                ' receives it.
                Dim lCodigoSentencia As String = Me.ReplaceNamedValues(lCodigoTabla(1), lDicionario)
                Me.ParseRecord(lCodigoSentencia, lParameters)
                MyTable = Me.OpenSchemaTable(lCodigoTabla(0), lParameters)
                lTablesList = Me.GetColumnValues(MyTable, MyOwner, MyNameColumn, MyCatalogColumn, Excludes)
            Else
                ' In the plain SQL path, the parameters are substituted into the SQL itself and
                ' the result set is loaded into a DataTable before the column values are read.
                lCodigoSentencaSQL = Me.ApplyParameterList(lCodigoSentencaSQL, lDicionario)
                MyCommand = Me.CreateCommand(lCodigoSentencaSQL, True)
                MyTable = Me.DataTable(MyCommand)
                lTablesList = Me.GetColumnValues(MyTable, MyOwner, MyNameColumn, MyCatalogColumn, Excludes)
            End If
            Return lTablesList
        Finally
            If (Not (MyTable) Is Nothing) Then
                MyTable.Dispose()
                MyTable = Nothing
            End If
            If (Not (MyCommand) Is Nothing) Then
                MyCommand.Dispose()
                MyCommand = Nothing
            End If
        End Try
    End Function
#End Region
#Region "CREAR TRIGGER"
    ''' <summary>
    ''' Builds a CREATE TRIGGER statement in four appended parts: the create template filled with
    ''' the table, trigger and procedure names, then the timing keyword, then the event list, then
    ''' the driver's procedure text. It throws when the provider does not report trigger support.
    ''' </summary>
    Public Function TriggerCreate(ByVal TableName As String, ByVal TriggerName As String, ByVal TriggerAction As TriggerActionEnum, ByVal InsertEvent As Boolean, ByVal UpdateEvent As Boolean, ByVal DeleteEvent As Boolean, ByVal TriggerProc As String) As Boolean
        ' --- Vemos si dispone de disparadores
        If (Me.Supports(SupportsEnum.Triggers) = False) Then
            Throw New Exception(StringTable.ReadPackedString(96333))
        End If
        Dim lSentenciaSQL = String.Empty
        Dim lDiccionario As ListDictionary = New ListDictionary
        lDiccionario.Add(StringTable.ReadPackedString(84212), TableName)
        lDiccionario.Add(StringTable.ReadPackedString(96434), TriggerName)
        lDiccionario.Add(StringTable.ReadPackedString(96461), TriggerProc)
        lSentenciaSQL = Me.ApplyParameterList(Me._driver.TriggerCreateQuery, lDiccionario)
        ' Each known timing appends the driver's keyword framed by the same string-table piece on
        ' both sides. Any other TriggerActionEnum value appends that piece only once, with no
        ' keyword.
        Select Case TriggerAction
            Case TriggerActionEnum.Before
                lSentenciaSQL &= StringTable.ReadPackedString(87661) & Me._driver.TriggerBeforeText & StringTable.ReadPackedString(87661)
            Case TriggerActionEnum.After
                lSentenciaSQL &= StringTable.ReadPackedString(87661) & Me._driver.TriggerAfterText & StringTable.ReadPackedString(87661)
            Case TriggerActionEnum.InsteadOf
                lSentenciaSQL &= StringTable.ReadPackedString(87661) & Me._driver.TriggerInsteadOfText & StringTable.ReadPackedString(87661)
            Case Else
                lSentenciaSQL &= StringTable.ReadPackedString(87661)
        End Select
        ' The first selected event sets the list to its own starting string. Each later event is
        ' appended as a piece, the driver's TriggerEventSeparator and a separate continuation
        ' string. For example, Insert and Delete give the insert start, then piece, separator and
        ' delete continuation. With no events selected, the list stays empty.
        Dim lOnTrigger As String = Me._driver.TriggerEventSeparator
        Dim lComas As String = String.Empty
        If (InsertEvent = True) Then
            If (lComas.Length = 0) Then
                lComas = StringTable.ReadPackedString(96488)
            Else
                lComas &= StringTable.ReadPackedString(87661) & lOnTrigger & StringTable.ReadPackedString(96501)
            End If
        End If
        If (UpdateEvent = True) Then
            If (lComas.Length = 0) Then
                lComas = StringTable.ReadPackedString(96516)
            Else
                lComas &= StringTable.ReadPackedString(87661) & lOnTrigger & StringTable.ReadPackedString(96529)
            End If
        End If
        If (DeleteEvent = True) Then
            If (lComas.Length = 0) Then
                lComas = StringTable.ReadPackedString(96544)
            Else
                lComas &= StringTable.ReadPackedString(87661) & lOnTrigger & StringTable.ReadPackedString(96557)
            End If
        End If
        ' The procedure text is filled from the same dictionary, with ApplyParameterList called
        ' with its third argument set to True.
        lSentenciaSQL &= lComas & StringTable.ReadPackedString(87661) & Me.ApplyParameterList(Me._driver.TriggerProcedureText, lDiccionario, True)
        Return Me.ExecuteSqlCommand(lSentenciaSQL, True)
    End Function
#End Region
#Region "BORRAR TRIGGER"
    ''' <summary>
    ''' Drops a trigger through the driver's delete template, filled with only the table and trigger
    ''' names, after the same trigger-support check as TriggerCreate.
    ''' </summary>
    Public Function TriggerDelete(ByVal TableName As String, ByVal TriggerName As String) As Boolean
        ' --- Vemos si dispone de disparadores
        If (Me.Supports(SupportsEnum.Triggers) = False) Then
            Throw New Exception(StringTable.ReadPackedString(96572))
        End If
        Dim lDiccionario As New ListDictionary
        lDiccionario.Add(StringTable.ReadPackedString(84212), TableName)
        lDiccionario.Add(StringTable.ReadPackedString(96434), TriggerName)
        Dim lSentenciaSQL = Me.ApplyParameterList(Me._driver.TriggerDeleteQuery, lDiccionario)
        Return Me.ExecuteSqlCommand(lSentenciaSQL, True)
    End Function
#End Region
#Region "EXISTE DISPARADOR"
    ''' <summary>
    ''' Matches case-insensitively against TriggersList. Because TriggersList throws when the driver
    ''' has no list query, this check throws in that case instead of returning False.
    ''' </summary>
    Public Function TriggerExist(ByVal TableName As String, ByVal TriggerName As String) As Boolean
		Return DataShared.IndexOfIgnoreCase(Me.TriggersList(TableName), TriggerName) <> -1
	End Function
#End Region
#Region "LISTA DE DISPARADORES"
    ''' <summary>
    ''' Lists trigger names for a table. The argument is parsed as a three-part name, and the result
    ''' rows are filtered so only those whose table column equals the bare table name are kept. The
    ''' query comes from a schema collection or from SQL, exactly as in TablesList. An empty driver
    ''' query throws, and the table and command are disposed in every case.
    ''' </summary>
    Public Function TriggersList(ByVal TableName As String) As String()
        Dim MyCommand As Command = Nothing
        Dim MyTable As System.Data.DataTable = Nothing
        Dim MyRows As DataRow() = New DataRow(-1) {}
        Dim MySchema As String = String.Empty
        Dim MyOwner As String = String.Empty
        Dim lTableName As String = String.Empty
        Dim lTriggersList As String() = New String(-1) {}
        Dim MyNameColumn As String = String.Empty
        Dim MyTableColumn As String = String.Empty
        Dim MyCatalogColumn As String = String.Empty
        Dim lSentencia As String = String.Empty
        Try
            lSentencia = Me._driver.TriggersListQuery
            If (lSentencia.Length > 0) Then
                Me.ParseThreePartName(TableName, MySchema, MyOwner, lTableName)
                Dim lDiccionario = New ListDictionary()
                lDiccionario.Add(StringTable.ReadPackedString(84272), MySchema)
                lDiccionario.Add(StringTable.ReadPackedString(84212), lTableName)
                lDiccionario.Add(StringTable.ReadPackedString(87820), MyOwner)
                MyNameColumn = Me._driver.TriggersNameColumn
                MyTableColumn = Me._driver.TriggersTableColumn
                MyCatalogColumn = Me._driver.TriggersCatalogColumn
                If (lSentencia.StartsWith(StringTable.ReadPackedString(83876))) Then
                    Dim lCodigoTabla As String() = Split(lSentencia.Substring(1), StringTable.ReadPackedString(86124))
                    Dim lParameters As Object() = New Object(-1) {}
                    Dim lCodigoSentencia As String = Me.ReplaceNamedValues(lCodigoTabla(1), lDiccionario)
                    Me.ParseRecord(lCodigoSentencia, lParameters)
                    MyTable = Me.OpenSchemaTable(lCodigoTabla(0), lParameters)
                    ' The filter compares against the bare table name from ParseThreePartName, not
                    ' the qualified argument, so the schema and owner parts play no role in the
                    ' match.
                    MyRows = MyTable.Select(MyTableColumn & StringTable.ReadPackedString(96673) & lTableName & StringTable.ReadPackedString(78539))
                    ' No exclusion list is applied to trigger names, unlike the SQLite case in
                    ' TablesList.
                    lTriggersList = Me.GetColumnValues(MyRows, MyOwner, MyNameColumn, MyCatalogColumn, Nothing)
                Else
                    lSentencia = Me.ApplyParameterList(lSentencia, lDiccionario)
                    MyCommand = Me.CreateCommand(lSentencia, True)
                    MyTable = Me.DataTable(MyCommand)
                    MyRows = MyTable.Select(MyTableColumn & StringTable.ReadPackedString(96673) & lTableName & StringTable.ReadPackedString(78539))
                    lTriggersList = Me.GetColumnValues(MyRows, MyOwner, MyNameColumn, MyCatalogColumn, Nothing)
                End If
                Return lTriggersList
            End If
            ' --- No dispone
            Throw New Exception(StringTable.ReadPackedString(96678))
        Finally
            If (Not (MyTable) Is Nothing) Then
                MyTable.Dispose()
                MyTable = Nothing
            End If
            If (Not (MyCommand) Is Nothing) Then
                MyCommand.Dispose()
                MyCommand = Nothing
            End If
        End Try
    End Function
#End Region
#Region "USUARIO AÑADIR"
    ''' <summary>
    ''' Adds the user without a group, which selects the driver's plain user-add query list.
    ''' </summary>
    Public Function UserAdd(ByVal sUserName As String, ByVal sUserPassword As String) As Boolean
        Return Me.UserAdd(sUserName, sUserPassword, String.Empty)
    End Function
    ''' <summary>
    ''' Adds a user by running the driver's ordered query list. Naming a group also requires group
    ''' and group-user support. An empty password is replaced by the driver default. The dictionary
    ''' carries the new user's data plus this connection's credentials, system database, database
    ''' password and a rebuilt connection string, so any template can reference them.
    ''' </summary>
    Public Function UserAdd(ByVal sUserName As String, ByVal sUserPassword As String, ByVal sGroupName As String) As Boolean
        If (Me.Supports(SupportsEnum.Users) = False) Then
            Throw New Exception(StringTable.ReadPackedString(96777))
        End If
        If (sGroupName.Length > 0) Then
            If (Me.Supports(SupportsEnum.Groups) = False) Then
                Throw New Exception(StringTable.ReadPackedString(96864))
            End If
            If (Me.Supports(SupportsEnum.GroupUsers) = False) Then
                Throw New Exception(StringTable.ReadPackedString(96953))
            End If
        End If
        Dim lUserPasword As String = sUserPassword
        If (lUserPasword.Length = 0) Then
            lUserPasword = Me._driver.DefaultUserPassword
        End If
        ' The connection string is rebuilt from the stored database settings, with the final
        ' argument False, and is passed to the templates as a value.
        Dim lConnectionString As String = Me.BuildDriverConnectionString(Me._databaseName, Me._systemDatabaseName, Me._databasePassword, False)
        Dim lDiccionario As ListDictionary = New ListDictionary
        If (sGroupName.Length > 0) Then
            lDiccionario.Add(StringTable.ReadPackedString(88864), sGroupName)
        End If
        lDiccionario.Add(StringTable.ReadPackedString(97052), sUserName)
        lDiccionario.Add(StringTable.ReadPackedString(88636), lUserPasword)
        lDiccionario.Add(StringTable.ReadPackedString(84322), Me._userName)
        lDiccionario.Add(StringTable.ReadPackedString(84343), Me._userPassword)
        lDiccionario.Add(StringTable.ReadPackedString(84301), Me._systemDatabaseName)
        lDiccionario.Add(StringTable.ReadPackedString(87093), Me._databasePassword)
        lDiccionario.Add(StringTable.ReadPackedString(84235), lConnectionString)
        Dim Result As String = String.Empty
        Dim sCodiSQL As String()
        If (sGroupName.Length > 0) Then
            sCodiSQL = Me._driver.UserAddToGroupQueries
        Else
            sCodiSQL = Me._driver.UserAddQueries
        End If
        ' Templates run in order. The first one that formats to an empty string ends the loop, and
        ' the method then reports success.
        For MyIndex = 0 To sCodiSQL.Length - 1
            Result = Me.ApplyFormattedParameters(sCodiSQL(MyIndex), lDiccionario)
            If (Result.Length <= 0) Then
                Exit For
            End If
            ' A template wrapped in the start and end markers is compiled and run with the
            ' dictionary. Its return value, converted to Boolean, becomes the method's result at
            ' once, so later templates never run. A Nothing result gives False.
            If (Result.StartsWith(StringTable.ReadPackedString(32722)) = True) Then
                If (Result.EndsWith(StringTable.ReadPackedString(32725)) = True) Then
                    Dim lReturn = Me.CompileAndRun(Result, lDiccionario)
                    If (Not (lReturn) Is Nothing) Then
                        Return lReturn
                    End If
                    Return False
                End If
            End If
            ' A leading marker character, the same one TablesList uses for schema templates, is
            ' stripped, and the rest is executed as SQL.
            If (Result.StartsWith(StringTable.ReadPackedString(83876)) = True) Then
                Result = Result.Substring(1)
            End If
            If (Me.ExecuteSqlCommand(Result, True) = False) Then
                Return False
            End If
            Result = String.Empty
        Next
        Return True
    End Function
#End Region
#Region "USUARIO BORRAR"
	''' <summary>
	''' Deletes the user with no group, so the existence check uses UserExist and the plain delete
	''' query list.
	''' </summary>
	Public Function UserDelete(ByVal sUserName As String) As Boolean
		Return Me.UserDelete(sUserName, String.Empty)
	End Function
	''' <summary>
	''' Mirrors UserAdd but removes a user, and returns True without running anything when the
	''' target is absent. With a group, the check is GroupExist on the group rather than membership
	''' of the user; without one, it is UserExist. The dictionary has no new-password entry, and the
	''' user name is stored under a different key than UserAdd uses.
	''' </summary>
	Public Function UserDelete(ByVal sUserName As String, ByVal sGroupName As String) As Boolean
		If (Me.Supports(SupportsEnum.Users) = False) Then
			Throw New Exception(StringTable.ReadPackedString(97071))
		End If
		If (sGroupName.Length > 0) Then
			If (Me.Supports(SupportsEnum.Groups) = False) Then
				Throw New Exception(StringTable.ReadPackedString(97178))
			End If
			If (Me.Supports(SupportsEnum.GroupUsers) = False) Then
				Throw New Exception(StringTable.ReadPackedString(97273))
			End If
		End If
		If (sGroupName.Length > 0) Then
			If (Me.GroupExist(sGroupName) = False) Then
				Return True
			End If
		Else
			If (Me.UserExist(sUserName) = False) Then
				Return True
			End If
		End If
		Dim lConnectionString As String = Me.BuildDriverConnectionString(Me._databaseName, Me._systemDatabaseName, Me._databasePassword, False)
		Dim lDiccionario As ListDictionary = New ListDictionary()
		If (sGroupName.Length > 0) Then
			lDiccionario.Add(StringTable.ReadPackedString(88864), sGroupName)
		End If
		lDiccionario.Add(StringTable.ReadPackedString(97378), sUserName)
		lDiccionario.Add(StringTable.ReadPackedString(84322), Me._userName)
		lDiccionario.Add(StringTable.ReadPackedString(84343), Me._userPassword)
		lDiccionario.Add(StringTable.ReadPackedString(84301), Me._systemDatabaseName)
		lDiccionario.Add(StringTable.ReadPackedString(87093), Me._databasePassword)
		lDiccionario.Add(StringTable.ReadPackedString(84235), lConnectionString)
		Dim Result As String = String.Empty
		Dim sCodiSQL As String()
		If (sGroupName.Length > 0) Then
			sCodiSQL = Me._driver.UserDeleteFromGroupQueries
		Else
			sCodiSQL = Me._driver.UserDeleteQueries
		End If
		' This loop follows the same rules as in UserAdd: an empty template stops with success, a
		' wrapped template returns its compiled result, and any failed statement returns False.
		For MyIndex = 0 To sCodiSQL.Length - 1
			Result = Me.ApplyFormattedParameters(sCodiSQL(MyIndex), lDiccionario)
			If (Result.Length <= 0) Then
				Exit For
			End If
			If (Result.StartsWith(StringTable.ReadPackedString(32722)) = True) Then
				If (Result.EndsWith(StringTable.ReadPackedString(32725)) = True) Then
					Dim lReturn = Me.CompileAndRun(Result, lDiccionario)
					If (Not (lReturn) Is Nothing) Then
						Return lReturn
					End If
					Return False
				End If
			End If
			If (Result.StartsWith(StringTable.ReadPackedString(83876)) = True) Then
				Result = Result.Substring(1)
			End If
			If (Me.ExecuteSqlCommand(Result, True) = False) Then
				Return False
			End If
			Result = String.Empty
		Next
		Return True
	End Function
#End Region
#Region "EXISTE USUARIO"
    Public Function UserExist(ByVal sUserName As String) As Boolean
        Return Me.UserExist(sUserName, String.Empty)
    End Function
    ''' <summary>
    ''' An empty group name is passed straight to UsersList, and the user name is matched
    ''' case-insensitively against whatever list it returns.
    ''' </summary>
    Public Function UserExist(ByVal sUserName As String, ByVal sGroupName As String) As Boolean
        Return DataShared.IndexOfIgnoreCase(Me.UsersList(sGroupName), sUserName) <> -1
    End Function
#End Region
End Class
End Namespace
