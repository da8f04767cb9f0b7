' Adds capability checks and table creation to the Connection class. SqlYear and Supports read
' templates and flags from the active driver held in _driver. SupportClearPools builds a separate
' provider object by reflection, so it can answer about pooling without a connection. TableCreate
' picks its route by provider type: Access databases go to an ADOX catalog opened over the ADODB
' connection, and every other provider goes to TryCreateTable. The ADOX route maps each field to a
' column and appends the table. It then may grant table rights to users, and its Finally block
' releases the catalog, table, column and user objects it holds, on success or on an exception.
Namespace Brarevia.NetData

Partial Public NotInheritable Class Connection : Implements IDisposable

#Region "variables"

#End Region

#Region "Properties"

	''' <summary>
	''' Builds a year-extraction expression by putting the formatted expression in place of the
	''' column-name placeholder in the driver's SqlYear template. Every occurrence is replaced, so a
	''' template that uses the placeholder twice gets the expression twice.
	''' </summary>
	Public Function SqlYear(ByVal sExpression As String) As String
		Return _driver.SqlYear.Replace(SQL_WORD_COLUMN_NAME,
			FormatSQL(sExpression, True))
	End Function

	''' <summary>
	''' Diz se um provedor suporta o ClearPools.
	''' </summary>
	''' <param name="sDriverName">Nome do provedor junto à função ODBCConfig do Windows.</param>
	''' <returns>Se suporta ClearPools</returns>
	Public Shared Function SupportClearPools(ByVal sDriverName As String) As Boolean
		' An empty class name means no provider matches the driver, and the method answers False
		' without creating anything.
		Dim sProviderName As String = DataShared.FindProviderClassName(sDriverName)

		If sProviderName.Length = 0 Then Return False

		Dim oProvider As About.IConnectionSettings

		' The provider is created by name from the executing assembly, so the name must denote a
		' type there that implements IConnectionSettings. IsPooled is read only after SelectDriver
		' has set the driver on the new instance.
		oProvider = CType(Reflection.Assembly.GetExecutingAssembly.CreateInstance(sProviderName), About.IConnectionSettings)
		oProvider.SelectDriver(sDriverName, False)

		Return oProvider.IsPooled
	End Function

	''' <summary>
	''' Access and SQLite are treated as able to do most database-level operations on their own.
	''' Other providers qualify only when the driver has a non-empty query template for the
	''' operation. For example, a provider that is neither Access nor SQLite and has an empty
	''' BackupQueries gives False for DatabaseBackup.
	''' </summary>
	Public Function Supports(ByVal SupportOptions As SupportsEnum) As Boolean
		Select Case SupportOptions
			Case SupportsEnum.Authentication : Return _driver.SupportsAuthentication
			Case SupportsEnum.AsyncFetch : Return _driver.SupportsAsyncFetch
			Case SupportsEnum.DatabaseBackup : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite OrElse _driver.BackupQueries.Length > 0
			Case SupportsEnum.DatabaseCompact : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.CompactQueries.Length > 0
			Case SupportsEnum.DatabaseCreate : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite OrElse _driver.DatabaseCreateQuery.Length > 0
			Case SupportsEnum.DatabaseDelete : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite OrElse _driver.DatabaseDeleteQuery.Length > 0
			' Existence checking uses the same list query test as DatabasesList, so the two
			' options always give the same answer.
			Case SupportsEnum.DatabaseExist : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite OrElse _driver.DatabasesListQuery.Length > 0
			' Password support depends only on the provider type, with no query template that
			' could enable it for other providers.
			Case SupportsEnum.DatabasePassword : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite
			Case SupportsEnum.DatabaseRestore : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite OrElse _driver.RestoreQueries.Length > 0
			Case SupportsEnum.DatabasesList : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite OrElse _driver.DatabasesListQuery.Length > 0
			Case SupportsEnum.ForeignKeys : Return _driver.ForeignKeyCreateQuery.Length > 0
			Case SupportsEnum.Groups : Return _driver.GroupAddQuery.Length > 0 OrElse _driver.ProviderType = ProviderTypeEnum.Access
			Case SupportsEnum.GroupUsers : Return _driver.UserAddToGroupQueries.Length > 0 OrElse _driver.ProviderType = ProviderTypeEnum.Access
			Case SupportsEnum.OpenMode : Return _driver.ProviderType = ProviderTypeEnum.Access OrElse _driver.ProviderType = ProviderTypeEnum.SQLite
			Case SupportsEnum.OSAuthentication : Return _driver.SupportsOSAuthentication
			Case SupportsEnum.Procedures : Return _driver.ProcedureCreateQuery.Length > 0
			Case SupportsEnum.Schemas : Return _driver.SupportsSchemas
			Case SupportsEnum.Triggers : Return _driver.TriggerCreateQuery.Length > 0
			Case SupportsEnum.Users : Return _driver.UserAddQueries.Length > 0 OrElse _driver.ProviderType = ProviderTypeEnum.Access
			' This is the only case that checks the array for Nothing as well as for zero length,
			' and both give False.
			Case SupportsEnum.UserPasswordChange : Dim asColumns() As String = _driver.UserPasswordChangeQueries : Return Not (IsNothing(asColumns) OrElse asColumns.Length = 0)
			Case SupportsEnum.Views : Return _driver.ViewCreateQuery.Length > 0
			' Any option not listed above is reported as unsupported.
			Case Else : Return False
		End Select
	End Function

#End Region

#Region "Methods"

	''' <summary>
	''' Access tables are built through ADOX, and every other provider is handed to TryCreateTable.
	''' </summary>
	Public Function TableCreate(ByVal TableName As String, ByVal oFields As Fields) As Boolean
		If ProviderType = ProviderTypeEnum.Access Then
			Return CreateTableWithAdox(TableName, oFields)
		Else
			Return TryCreateTable(TableName, oFields)
		End If
	End Function

	Private Function CreateTableWithAdox(ByVal sTableName As String, ByVal oFields As Fields) As Boolean
		Dim oCatalog As ADOX.Catalog = Nothing
		Dim oTable As ADOX.Table = Nothing
		Dim oTables As ADOX.Tables = Nothing
		Dim oColumns As ADOX.Columns = Nothing
		Dim oColumn As ADOX.Column = Nothing
		Dim oUsers As ADOX.Users = Nothing
		Dim oUser As ADOX.User = Nothing

		' The function value starts as False, but every path through the Try either returns True
		' or throws. Callers on the Access path therefore see True or an exception, never False.
		CreateTableWithAdox = False
		Try
			' An empty field collection raises an exception rather than giving False. Finally
			' still runs and has nothing to release.
			If oFields.Count = 0 Then
				Throw New Exception("Não foram definidos os atributos para a criação da tabela " & sTableName & ".")
			Else
				oCatalog = New ADOX.Catalog
				oCatalog.ActiveConnection = GetAdodbConnection()

				oTables = oCatalog.Tables

				oTable = New ADOX.Table
				' ParentCatalog is set before any provider-specific property is used, because ADOX
				' exposes Properties entries such as AutoIncrement only for objects attached to a
				' catalog.
				oTable.ParentCatalog = oCatalog
				oTable.Name = sTableName

				oColumns = oTable.Columns

				For iIndex As Integer = 0 To oFields.Count - 1
					oColumn = New ADOX.Column
					oColumn.ParentCatalog = oCatalog
					oColumn.Name = oFields.Item(iIndex).Name

					Select Case oFields.Item(iIndex).DataType
						Case DataTypeEnum.dtShort, DataTypeEnum.dtInteger, DataTypeEnum.dtSingle, DataTypeEnum.dtDouble, DataTypeEnum.dtDecimal, DataTypeEnum.dtDate, DataTypeEnum.dtTime, DataTypeEnum.dtBoolean, DataTypeEnum.dtLong
							If oFields.Item(iIndex).DataType = DataTypeEnum.dtBoolean Then
								oColumn.Type = ADOX.DataTypeEnum.adBoolean
								' Boolean columns are always fixed and never get the nullable
								' flag, whatever AllowDBNull says.
								oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtShort Then
								oColumn.Type = ADOX.DataTypeEnum.adSmallInt
								oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
								If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtInteger Then
								oColumn.Type = ADOX.DataTypeEnum.adInteger
								' An auto-increment integer sets only the AutoIncrement property
								' and keeps the default attributes, so AllowDBNull is not applied
								' to it.
								If oFields.Item(iIndex).AutoIncrement Then
									oColumn.Properties("AutoIncrement").Value = True
								Else
									oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
									If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
								End If
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtLong Then
								' On the route from TableCreate the provider is already Access, so
								' this branch depends only on AutoIncrement. An auto-increment
								' long becomes an integer counter, and any other long is stored as
								' a double.
								If ProviderType = ProviderTypeEnum.Access AndAlso oFields.Item(iIndex).AutoIncrement Then
									oColumn.Type = ADOX.DataTypeEnum.adInteger
									oColumn.Properties("AutoIncrement").Value = True
								Else
									oColumn.Type = ADOX.DataTypeEnum.adDouble
									oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
									If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
								End If
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtSingle Then
								oColumn.Type = ADOX.DataTypeEnum.adSingle
								oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
								If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtDouble Then
								oColumn.Type = ADOX.DataTypeEnum.adDouble
								oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
								If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtDecimal Then
								' Decimal fields are stored with the currency type.
								oColumn.Type = ADOX.DataTypeEnum.adCurrency
								oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
								If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
							ElseIf oFields.Item(iIndex).DataType = DataTypeEnum.dtTime OrElse oFields.Item(iIndex).DataType = DataTypeEnum.dtDate Then
								' Date fields and time fields share the single ADOX date type.
								oColumn.Type = ADOX.DataTypeEnum.adDate
								oColumn.Attributes = ADOX.ColumnAttributesEnum.adColFixed
								If oFields.Item(iIndex).AllowDBNull Then oColumn.Attributes = oColumn.Attributes Or ADOX.ColumnAttributesEnum.adColNullable
							End If
						Case DataTypeEnum.dtText
							oColumn.Type = ADOX.DataTypeEnum.adVarWChar
							oColumn.DefinedSize = oFields.Item(iIndex).DefinedSize
							oColumn.Properties("Fixed Length").Value = True
							' Text columns always accept nulls, and AllowDBNull decides only
							' whether empty strings are allowed.
							oColumn.Properties("Nullable").Value = True
							oColumn.Properties("Jet OLEDB:Allow Zero Length").Value = oFields.Item(iIndex).AllowDBNull
						Case DataTypeEnum.dtMemo
							oColumn.Type = ADOX.DataTypeEnum.adLongVarWChar
							' Memo columns take no length, so DefinedSize is zero.
							oColumn.DefinedSize = 0
							oColumn.Properties("Fixed Length").Value = True
							oColumn.Properties("Nullable").Value = True
							oColumn.Properties("Jet OLEDB:Allow Zero Length").Value = oFields.Item(iIndex).AllowDBNull
						Case DataTypeEnum.dtGuid
							oColumn.Type = ADOX.DataTypeEnum.adGUID
							oColumn.Properties("Jet OLEDB:Allow Zero Length").Value = oFields.Item(iIndex).AllowDBNull
						Case DataTypeEnum.dtBinary
							oColumn.Type = ADOX.DataTypeEnum.adLongVarBinary
							oColumn.Properties("Jet OLEDB:Allow Zero Length").Value = oFields.Item(iIndex).AllowDBNull
						Case Else
							' Any other data type stops the whole creation before the table is
							' appended, so no table is written.
							Throw New Exception("Tipo não suportado. Campo: " & oFields.Item(iIndex).Name & ".")
					End Select

					' A Default property is set only for a field whose DefaultValue is not
					' DBNull.Value.
					If oFields.Item(iIndex).DefaultValue IsNot DBNull.Value Then
						oColumn.Properties("Default").Value = oFields.Item(iIndex).DefaultValue
					End If

					oColumns.Append(oColumn, ADOX.DataTypeEnum.adVarWChar)

					If Not oColumn Is Nothing Then
						' Each column is released as soon as it is appended and then set to
						' Nothing, so Finally does not release it a second time.
						System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oColumn)
						oColumn = Nothing
					End If
				Next iIndex

				' The table reaches the database only here, after all of its columns have been
				' added.
				oTables.Append(oTable)
				oTables.Refresh()

				' Rights are granted only when a user id is set and the connected user name
				' differs from DefaultUserName, compared case-insensitively.
				If _systemDatabaseName.Length > 0 Then
					If _userName.ToLower <> DefaultUserName.ToLower Then
						oUsers = oCatalog.Users

						For iUser As Integer = 0 To oUsers.Count - 1
							oUser = oUsers(iUser)
							' Users named ADMIN or ADMINISTRADOR, in any letter case, are skipped,
							' and every other user is given the full set of rights listed below.
							If oUser.Name.ToUpper <> "ADMIN" AndAlso oUser.Name.ToUpper <> "ADMINISTRADOR" Then
								Try
									' A failure for one user is swallowed, so the remaining users
									' are still processed and the method still returns True.
									oUser.SetPermissions(sTableName, ADOX.ObjectTypeEnum.adPermObjTable, ADOX.ActionEnum.adAccessSet, ADOX.RightsEnum.adRightRead Or ADOX.RightsEnum.adRightUpdate Or ADOX.RightsEnum.adRightFull Or ADOX.RightsEnum.adRightWriteOwner Or ADOX.RightsEnum.adRightWritePermissions Or ADOX.RightsEnum.adRightReadPermissions Or ADOX.RightsEnum.adRightDelete Or ADOX.RightsEnum.adRightInsert Or ADOX.RightsEnum.adRightCreate Or ADOX.RightsEnum.adRightWriteDesign Or ADOX.RightsEnum.adRightReadDesign Or ADOX.RightsEnum.adRightDrop)
								Catch ex As Exception
								End Try
							End If

							If Not oUser Is Nothing Then
								System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oUser)
								oUser = Nothing
							End If
						Next iUser

						' The user collection is refreshed only after every user has been
						' processed.
						oUsers.Refresh()
					End If
				End If

				Return True
			End If
		Finally
			' Objects are released in the reverse order of acquisition. Each variable is tested
			' first because the loop may already have released it or the code may never have
			' reached it.
			If Not oUser Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oUser)
				oUser = Nothing
			End If
			If Not oUsers Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oUsers)
				oUsers = Nothing
			End If
			If Not oColumn Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oColumn)
				oColumn = Nothing
			End If
			If Not oColumns Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oColumns)
				oColumns = Nothing
			End If
			If Not oTable Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oTable)
				oTable = Nothing
			End If
			If Not oTables Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oTables)
				oTables = Nothing
			End If
			If Not oCatalog Is Nothing Then
				System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oCatalog)
				oCatalog = Nothing
			End If
		End Try
	End Function

#End Region

End Class

End Namespace
