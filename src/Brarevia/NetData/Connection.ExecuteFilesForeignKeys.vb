' Partial Connection code that runs SQL statements and scalar queries, moves file bytes between
' disk and a binary column, manages foreign keys, and compiles and runs generated code against the
' open connection. Every provider except Access runs SQL through a DbCommand created by class name
' from _providerAssembly, while Access goes through ADODB. The commands share _activeTransaction
' and _commandTimeoutSeconds with the rest of the class. The foreign key methods fill
' driver-supplied SQL templates through ApplyParameterList and hand the text to ExecuteSqlCommand.
' ForeignKeyDelete and ForeignKeyExist first read the table's keys through ForeignKeysList.
Option Strict Off
Option Explicit On


Imports Brarevia.NetData
Imports Microsoft.VisualBasic.ControlChars
Imports System.Reflection.MethodBase
Imports System.Collections.Specialized
Imports System.IO

Imports System.Data
Imports System.Data.Common

Namespace Brarevia.NetData
Partial Public NotInheritable Class Connection
    Implements IDisposable


#Region " Properties (Private) "

#End Region

#Region " Properties (Shared) "

    ''' <summary>
    ''' Declared with Dim and without Shared, so each Connection has its own value despite the
    ''' region name. When it is not Nothing, the DbCommand paths cast it to DbTransaction and enlist
    ''' each command in it. The Access paths never read it.
    ''' </summary>
    Dim _activeTransaction As Object

#End Region

#Region " .NET Methods "

    'Cria um manager para um Assembly desconhecido (em compilação)
    Private Function CompileAndRun(ByVal sourceCode As String, _
                                   ByVal replacements As ListDictionary) As Object

        ' Builds a source text from fixed header strings, the caller's code lines and fixed
        ' trailer strings, then compiles it in memory. It creates an instance of a fixed type from
        ' the new assembly and invokes a fixed method on it with _activeConnection as the only
        ' argument. Whatever that method returns is passed back to the caller.
        Dim codeProvider As New Microsoft.VisualBasic.VBCodeProvider
        Dim compilerParameters As New System.CodeDom.Compiler.CompilerParameters
        Dim compilerResults As System.CodeDom.Compiler.CompilerResults = Nothing
        Dim sourceBuilder As System.Text.StringBuilder = Nothing

        Dim instance As Object = Nothing
        Dim compilerError As CodeDom.Compiler.CompilerError = Nothing
        Dim parameterEntry As DictionaryEntry = Nothing

		Dim codeLine As String = String.Empty
		Dim headerLineCount As Integer = 0
        Dim index As Integer = 0

        Try

            '  adiciona as assemblies necessarias
            compilerParameters.ReferencedAssemblies.Add(About.StringTable.ReadPackedString(86586))
            compilerParameters.ReferencedAssemblies.Add(About.StringTable.ReadPackedString(86607))
            compilerParameters.ReferencedAssemblies.Add(About.StringTable.ReadPackedString(86636))
            ' The provider's own assembly is referenced so the generated code can use the provider
            ' types.
            compilerParameters.ReferencedAssemblies.Add(_providerAssembly.Location)

            ' define as librarias necessarias da função
            Dim assemblyNames() As String = _driver.RequiredAssemblies(sourceCode)
            For index = 0 To assemblyNames.Length - 1
                compilerParameters.ReferencedAssemblies.Add(assemblyNames(index))
            Next


            compilerParameters.CompilerOptions = About.StringTable.ReadPackedString(86667)

            compilerParameters.GenerateInMemory = True
            sourceBuilder = New Text.StringBuilder(String.Empty)

            sourceBuilder.Append(About.StringTable.ReadPackedString(86688))

            sourceBuilder.Append(About.StringTable.ReadPackedString(86721))
            sourceBuilder.Append(About.StringTable.ReadPackedString(86762))
            headerLineCount += 3

            sourceBuilder.Append(About.StringTable.ReadPackedString(86805))

            sourceBuilder.Append(About.StringTable.ReadPackedString(86870))
            sourceBuilder.Append(About.StringTable.ReadPackedString(86909))
            headerLineCount += 3


            ' Substring(1, Length - 2) drops the first and last characters, so a 10-character
            ' source yields its 8 inner characters. A source shorter than two characters makes
            ' Substring throw ArgumentOutOfRangeException.
            Dim codeLines() As String = _driver.SplitLines(sourceCode.Substring(1, sourceCode.Length - 2))
            For index = 0 To codeLines.Length - 1

                codeLine = codeLines(index)

                ' Processing stops at the first empty line, so any lines after it never reach the
                ' compiled source.
                If codeLine.Length = 0 Then Exit For


                ' Each connection setting replaces its placeholder in the line. The same substring
                ' substitution is applied to the setting's value first, as it is for caller
                ' replacements.
                codeLine = codeLine.Replace(About.StringTable.ReadPackedString(87063), _dataSource.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))
                codeLine = codeLine.Replace(About.StringTable.ReadPackedString(84272), _databaseName.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))
                codeLine = codeLine.Replace(About.StringTable.ReadPackedString(84301), _systemDatabaseName.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))
                codeLine = codeLine.Replace(About.StringTable.ReadPackedString(87093), _databasePassword.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))
                codeLine = codeLine.Replace(About.StringTable.ReadPackedString(84322), _userName.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))
                codeLine = codeLine.Replace(About.StringTable.ReadPackedString(84343), _userPassword.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))

                ' Substitui as variaveis
                If replacements IsNot Nothing Then
                    ' Entries are applied in the ListDictionary's order, so a later key also
                    ' matches text inserted by an earlier value. A Nothing value fails on ToString
                    ' with NullReferenceException.
                    For Each entryObject As Object In replacements
                        parameterEntry = DirectCast(entryObject, DictionaryEntry)

                        codeLine = codeLine.Replace(parameterEntry.Key.ToString _
                                                    , parameterEntry.Value.ToString.Replace(About.StringTable.ReadPackedString(58860), About.StringTable.ReadPackedString(87088)))
                    Next
                End If


                ' Each user line is terminated here, which keeps the line offset from
                ' headerLineCount stable.
                sourceBuilder.Append(codeLine & About.StringTable.ReadPackedString(87130))
            Next


            sourceBuilder.Append(About.StringTable.ReadPackedString(87135))

            sourceBuilder.Append(About.StringTable.ReadPackedString(87166))
            sourceBuilder.Append(About.StringTable.ReadPackedString(87191))

            ' compila o codigo
            compilerResults = codeProvider.CompileAssemblyFromSource(compilerParameters, New String() {sourceBuilder.ToString})

            ' With Option Strict Off, a nonzero Count converts to True. Warnings are part of
            ' Errors too, so warnings alone also abort the run with an exception.
            If compilerResults.Errors.Count Then

                Dim errorMessage As String = String.Empty
                For Each errorObject As Object In compilerResults.Errors
                    compilerError = DirectCast(errorObject, CodeDom.Compiler.CompilerError)

                    If compilerError.IsWarning Then
                        errorMessage = errorMessage + About.StringTable.ReadPackedString(87222) + compilerError.ErrorNumber.ToString + About.StringTable.ReadPackedString(87130)
                    Else
                        errorMessage = errorMessage + About.StringTable.ReadPackedString(87257) + compilerError.ErrorNumber.ToString + About.StringTable.ReadPackedString(87130)
                    End If
                    ' Line and column are reported only when the compiler gave a positive line.
                    ' The column is added only under that same condition.
                    If compilerError.Line > 0 Then
                        errorMessage = errorMessage + About.StringTable.ReadPackedString(87288) + (compilerError.Line - headerLineCount).ToString + About.StringTable.ReadPackedString(87130)
                        If compilerError.Column > 0 Then
                            errorMessage = errorMessage + About.StringTable.ReadPackedString(87301) + compilerError.Column.ToString + About.StringTable.ReadPackedString(87130)
                        End If
                    End If
                    errorMessage = errorMessage + About.StringTable.ReadPackedString(87130) + compilerError.ErrorText
                Next
                Throw New Exception(errorMessage)

            End If

			' If the compiled assembly lacks the expected type, CreateInstance returns Nothing and
			' the following GetType call throws.
			instance = compilerResults.CompiledAssembly.CreateInstance(About.StringTable.ReadPackedString(87318))
			Return instance.GetType.GetMethod(About.StringTable.ReadPackedString(87383)).Invoke(instance, New Object() {_activeConnection})


		Finally
			' Runs whether compilation succeeded or threw, so the provider is always disposed.
			If codeProvider IsNot Nothing Then
				codeProvider.Dispose()
				codeProvider = Nothing
			End If
			If sourceBuilder IsNot Nothing Then
				sourceBuilder = Nothing
			End If
		End Try

	End Function

	'Executes SQL statement
	Public Function ExecuteSQL(ByVal SQL As String) As Boolean
		' Always passes the text through SQLParse because conditionalParse is False.
		Return ExecuteSqlCommand(SQL, False)
	End Function

	''' <summary>
	''' With conditionalParse True, SQLParse runs only when the text starts with a fixed prefix;
	''' otherwise it always runs. The function returns True or throws, because every failure is
	''' rethrown after AddErrorContext attaches the SQL text.
	''' </summary>
	Friend Function ExecuteSqlCommand(ByVal sqlText As String, ByVal conditionalParse As Boolean) As Boolean

		Dim succeeded As Boolean = False

		' Parse
		If conditionalParse Then
			If sqlText.StartsWith(About.StringTable.ReadPackedString(83494)) Then
				sqlText = SQLParse(sqlText)
			End If
		Else
			sqlText = SQLParse(sqlText)
		End If

		Try

			If Me.ProviderType = ProviderTypeEnum.Access Then


				' Access statements run directly on the ADODB connection with the no-records
				' option, so no recordset is built.
				GetAdodbConnection().Execute(sqlText, System.Reflection.Missing.Value, ADODB.ExecuteOptionEnum.adExecuteNoRecords Or ADODB.CommandTypeEnum.adCmdText)

			Else


				Using command As DbCommand = DirectCast(Me._providerAssembly.CreateInstance(_driver.ProviderCommandClassName), DbCommand)

					command.Connection = GetDbConnection()

					If Me._activeTransaction IsNot Nothing Then
						command.Transaction = DirectCast(Me._activeTransaction, DbTransaction)
					End If

					command.CommandType = CommandType.Text

					' -1 means the provider's default timeout is left untouched.
					If Me._commandTimeoutSeconds <> -1 Then command.CommandTimeout = Me._commandTimeoutSeconds

					command.CommandText = sqlText

					'Executa o SQL
					command.ExecuteNonQuery()

				End Using

			End If

			succeeded = True

		Catch ex As Exception
			DataShared.AddErrorContext(ex, sqlText)
			Throw ex
		End Try

		Return succeeded

	End Function


    'Executes SQL statement and returns the first value
    Public Function ExecuteSQLScalar(ByVal SQL As String) As Object
        Return ExecuteScalarInternal(SQL, False, False)
    End Function

    ''' <summary>
    ''' Uses the same parse rule as ExecuteSqlCommand. Results are normalised so that no row and a
    ''' null value both come back as DBNull.Value.
    ''' </summary>
    Friend Function ExecuteScalarInternal(ByVal sqlText As String, _
                                          ByVal conditionalParse As Boolean, _
                                          ByVal isFunction As Boolean) As Object

        Dim result As Object = DBNull.Value

        ' Parse
        If conditionalParse Then
            If sqlText.StartsWith(About.StringTable.ReadPackedString(83494)) Then
                sqlText = SQLParse(sqlText)
            End If
        Else
            sqlText = SQLParse(sqlText)
        End If

        ' Não formata funções
        If Not isFunction Then
            sqlText = DataShared.ApplyRowLimit(sqlText, Me.ProviderType, 1)
        End If


		' The Access branch returns from inside this block, so the DbCommand code below runs only
		' for other providers. It opens its recordset on _activeConnection rather than through
		' GetAdodbConnection.
		If Me.ProviderType = ProviderTypeEnum.Access Then

			Dim recordset As New ADODB.Recordset

			Try

				recordset.CursorLocation = ADODB.CursorLocationEnum.adUseClient
				recordset.Open(Source:=sqlText, ActiveConnection:=Me._activeConnection, CursorType:=ADODB.CursorTypeEnum.adOpenStatic, LockType:=ADODB.LockTypeEnum.adLockReadOnly, Options:=-1)

				'O FIRST pode ferrar muita coisa, principalmente objetos de conexao
				If Not recordset.BOF AndAlso Not recordset.EOF Then
					Dim fieldValue As Object = recordset.Fields(0).Value
					If IsNothing(fieldValue) Then
						result = DBNull.Value
					Else
						result = fieldValue
					End If
				End If

			Catch ex As Exception
				DataShared.AddErrorContext(ex, sqlText)
				Throw ex

			Finally
				' Runs on success and on failure, so the recordset is closed even when Open
				' throws.
				DataShared.CloseRecordset(recordset, False)
			End Try

			Return result

		End If

		Try

			Using command As DbCommand = DirectCast(Me._providerAssembly.CreateInstance(_driver.ProviderCommandClassName), DbCommand)

				command.Connection = GetDbConnection()

				If Me._activeTransaction IsNot Nothing Then
					command.Transaction = DirectCast(Me._activeTransaction, DbTransaction)
				End If

				command.CommandType = CommandType.Text

				If Me._commandTimeoutSeconds <> -1 Then
					command.CommandTimeout = Me._commandTimeoutSeconds
				End If

				command.CommandText = sqlText

				'Executa o SQL
				Dim scalarValue As Object = command.ExecuteScalar()

				' ExecuteScalar returns Nothing when the query yields no rows. Mapping that to
				' DBNull gives callers a single empty value to test.
				If IsNothing(scalarValue) Then
					result = DBNull.Value
				Else
					result = scalarValue
				End If

			End Using

		Catch ex As Exception
			DataShared.AddErrorContext(ex, sqlText)
			Throw ex
		End Try

		Return result

	End Function


	'FileExport - Exports a file from a connection
	Public Function FileExport(ByVal TableName As String, _
										ByVal FieldName As String, _
										ByVal Where As String, _
										ByVal FileName As String) As Boolean

		' The file is written only when BinaryRead returns True, using the array as it stands
		' after the call. Otherwise nothing touches the disk and the function returns False.
		' WriteAllBytes replaces any existing file.
		Dim fileBytes() As Byte = {}

		Dim exported As Boolean = False
		Try
			If Me.BinaryRead(TableName, FieldName, Where, fileBytes) Then
				File.WriteAllBytes(FileName, fileBytes)
				exported = True
			End If
		Finally
			fileBytes = Nothing
		End Try

		Return exported

	End Function


	Public Function FileExtension() As String
		Return _driver.FileExtension
	End Function


	' FileImport - Imports a file intro a table
	Public Function FileImport(ByVal TableName As String, ByVal SelectFields() As String, _
									   ByVal BinaryFieldName As String, _
									   ByVal Where As String, _
									   ByVal FileName As String) As Boolean

		' ReadAllBytes errors such as a missing file propagate to the caller. The result is
		' whatever BinaryWrite reports.
		Dim fileBytes() As Byte = {}

		Dim imported As Boolean = False
		Try

			'Lê o arquivo do disco
			fileBytes = File.ReadAllBytes(FileName)

			'Grava o valor no banco de dados
			imported = Me.BinaryWrite(TableName, BinaryFieldName, Where, fileBytes)

		Finally
			fileBytes = Nothing
		End Try

		Return imported

	End Function


#End Region

#Region " Foreign Key "

	''' <summary>
	''' Defaults to no referenced columns and NoAction for both update and delete.
	''' </summary>
	Public Function ForeignKeyCreate(ByVal TableName As String, ByVal ForeignKeyName As String, ByVal ForeignKeyFields As String, ByVal ReferenceTable As String) As Boolean
		Return Me.ForeignKeyCreate(TableName, ForeignKeyName, ForeignKeyFields, ReferenceTable, String.Empty, ForeignKeyActionEnum.NoAction, ForeignKeyActionEnum.NoAction)
	End Function

	''' <summary>
	''' Defaults both actions to NoAction.
	''' </summary>
	Public Function ForeignKeyCreate(ByVal TableName As String, ByVal ForeignKeyName As String, ByVal ForeignKeyFields As String, ByVal ReferenceTable As String, ByVal ReferenceFields As String) As Boolean
		Return Me.ForeignKeyCreate(TableName, ForeignKeyName, ForeignKeyFields, ReferenceTable, ReferenceFields, ForeignKeyActionEnum.NoAction, ForeignKeyActionEnum.NoAction)
	End Function

	''' <summary>
	''' Defaults the delete action to NoAction.
	''' </summary>
	Public Function ForeignKeyCreate(ByVal TableName As String, ByVal ForeignKeyName As String, ByVal ForeignKeyFields As String, ByVal ReferenceTable As String, ByVal ReferenceFields As String, ByVal OnUpdateAction As ForeignKeyActionEnum) As Boolean
		Return Me.ForeignKeyCreate(TableName, ForeignKeyName, ForeignKeyFields, ReferenceTable, ReferenceFields, OnUpdateAction, ForeignKeyActionEnum.NoAction)
	End Function


	''' <summary>
	''' Assembles the statement from driver fragments joined by a fixed separator: the base query,
	''' then the column clause only when ForeignKeyFields is not empty, then the reference clause
	''' always, then the referenced columns only when ReferenceFields is not empty. A Nothing field
	''' list throws at Length.
	''' </summary>
	Public Function ForeignKeyCreate(ByVal TableName As String, ByVal ForeignKeyName As String, ByVal ForeignKeyFields As String, ByVal ReferenceTable As String, ByVal ReferenceFields As String, ByVal OnUpdateAction As ForeignKeyActionEnum, ByVal OnDeleteAction As ForeignKeyActionEnum) As Boolean

		If Not Me.Supports(SupportsEnum.ForeignKeys) Then Throw New Exception(About.StringTable.ReadPackedString(87408))

		' All five values are in the dictionary for every fragment, so each template can use any
		' of the placeholders.
		Dim parameters As New ListDictionary
		With parameters
			.Add(About.StringTable.ReadPackedString(84212), TableName)
			.Add(About.StringTable.ReadPackedString(87523), ForeignKeyName)
			.Add(About.StringTable.ReadPackedString(87556), ReferenceTable)
			.Add(About.StringTable.ReadPackedString(87589), ReferenceFields)
			.Add(About.StringTable.ReadPackedString(87624), ForeignKeyFields)
		End With

		Dim sqlText As String = ApplyParameterList(_driver.ForeignKeyCreateQuery, parameters)
		If ForeignKeyFields.Length > 0 Then
			sqlText = sqlText & About.StringTable.ReadPackedString(87661) & ApplyParameterList(_driver.ForeignKeyCreateColumns, parameters)
		End If

		sqlText = sqlText & About.StringTable.ReadPackedString(87661) & ApplyParameterList(_driver.ForeignKeyCreateReference, parameters)
		If ReferenceFields.Length > 0 Then
			sqlText = sqlText & About.StringTable.ReadPackedString(87661) & ApplyParameterList(_driver.ForeignKeyCreateReferenceColumns, parameters)

		End If

		' Only Cascade and SetNull add text; NoAction appends nothing. Cascade on update with
		' NoAction on delete therefore appends just the update cascade fragment.
		Select Case OnUpdateAction
			Case ForeignKeyActionEnum.Cascade : sqlText += About.StringTable.ReadPackedString(87661) & _driver.ForeignKeyOnUpdateCascade
			Case ForeignKeyActionEnum.SetNull : sqlText += About.StringTable.ReadPackedString(87661) & _driver.ForeignKeyOnUpdateSetNull
		End Select
		Select Case OnDeleteAction
			Case ForeignKeyActionEnum.Cascade : sqlText += About.StringTable.ReadPackedString(87661) & _driver.ForeignKeyOnDeleteCascade
			Case ForeignKeyActionEnum.SetNull : sqlText += About.StringTable.ReadPackedString(87661) & _driver.ForeignKeyOnDeleteSetNull
		End Select

		' Parsed conditionally, so SQLParse runs only when the generated text starts with the
		' fixed prefix.
		Return Me.ExecuteSqlCommand(sqlText, True)


	End Function


	''' <summary>
	''' Looks up the key's referenced table first, because the driver's delete template may need it.
	''' </summary>
	Public Function ForeignKeyDelete(ByVal TableName As String, ByVal ForeignKeyName As String) As Boolean

		If Not Me.Supports(SupportsEnum.ForeignKeys) Then Throw New Exception(About.StringTable.ReadPackedString(87664))

		Dim foreignKeys() As DataForeignKey = Me.ForeignKeysList(TableName)
		Dim referencedTable As String = String.Empty
		' Names are compared case-insensitively and the first match wins. When no key matches,
		' referencedTable stays empty and the delete statement still runs.
		For index As Integer = 0 To foreignKeys.Length - 1
			If foreignKeys(index).Name.ToUpper = ForeignKeyName.ToUpper Then
				referencedTable = foreignKeys(index).ReferencedTable
				Exit For
			End If
		Next

		Dim parameters As New ListDictionary
		With parameters
			.Add(About.StringTable.ReadPackedString(84212), TableName)
			.Add(About.StringTable.ReadPackedString(87523), ForeignKeyName)
			.Add(About.StringTable.ReadPackedString(87779), referencedTable)
		End With

		Dim sqlText As String = ApplyParameterList(_driver.ForeignKeyDeleteQuery, parameters)

		Return Me.ExecuteSqlCommand(sqlText, True)

	End Function


	''' <summary>
	''' Returns True on the first case-insensitive name match among the table's keys, and False when
	''' the list holds no match, including when it is empty.
	''' </summary>
	Public Function ForeignKeyExist(ByVal TableName As String, ByVal ForeignKeyName As String) As Boolean
		Dim foreignKeys() As DataForeignKey = Me.ForeignKeysList(TableName)
		For index As Integer = 0 To foreignKeys.Length - 1
			If foreignKeys(index).Name.ToUpper = ForeignKeyName.ToUpper Then
				Return True
			End If
		Next
		Return False
	End Function

#End Region


End Class
End Namespace
