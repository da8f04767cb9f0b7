Imports System.Data.Common
Imports Microsoft.Win32

Namespace Brarevia.NetData

    Partial Public NotInheritable Class Connection

        Public Event ConnectionOpened As ConnectionOpenedEventHandler

        ''' <summary>
        ''' Opens the database set on this connection through the loaded driver, releasing any earlier
        ''' connection object first. Provider errors reach the caller; the result is IsOpen.
        ''' </summary>
        Public Function Open() As Boolean
            If _activeConnection IsNot Nothing Then ReleaseResources(False)

            If ProviderType = ProviderTypeEnum.Access Then
                Dim oAdoConnection As New ADODB.Connection
                _activeConnection = oAdoConnection
                oAdoConnection.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' ADO takes the isolation level only while closed.
                oAdoConnection.IsolationLevel = DataShared.ToAdoIsolationLevel(_driver.TransactionIsolation)
                oAdoConnection.Open(ConnectionStringDriver())
            Else
                Dim oDbConnection As DbConnection = DirectCast(CreateProviderInstance(_driver.ConnectionClassName), DbConnection)
                _activeConnection = oDbConnection
                oDbConnection.ConnectionString = ConnectionStringDriver()
                oDbConnection.Open()
            End If

            If Not _powerHookRegistered Then
                AddHandler SystemEvents.PowerModeChanged, AddressOf OnPowerModeChanged
                _powerHookRegistered = True
            End If

            RaiseEvent ConnectionOpened()
            Return IsOpen
        End Function

        ''' <summary>
        ''' Puts the driver's identifier quotes around one name part that is a reserved word or holds
        ''' characters a plain name cannot have; any other part is returned as it is.
        ''' </summary>
        Private Function QuoteIdentifier(ByVal sName As String, ByVal bReserved As Boolean, ByVal bInvalidChars As Boolean) As String
            If bReserved OrElse bInvalidChars Then
                Return QuoteIdentifierLeft & sName & QuoteIdentifierRight
            End If
            Return sName
        End Function

        ''' <summary>
        ''' Reads the binary field of the first row that Where selects. False when there is no such
        ''' row or the field is NULL.
        ''' </summary>
        Private Function BinaryRead(ByVal TableName As String, ByVal FieldName As String, ByVal Where As String, ByRef Value() As Byte) As Boolean
            Dim sSQL As String = "SELECT " & FormatSQL(FieldName, False) & " FROM " & FormatSQL(TableName, False)
            If Where.Length > 0 Then sSQL &= " WHERE " & Where
            Using oCommand As Command = CreateCommand(sSQL, True)
                Dim oValue As Object = oCommand.ExecuteScalar()
                If oValue Is Nothing OrElse IsDBNull(oValue) Then Return False
                Value = DirectCast(oValue, Byte())
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Stores Value, passed as a parameter, in the binary field of the rows that Where selects.
        ''' True when at least one row was updated.
        ''' </summary>
        Private Function BinaryWrite(ByVal TableName As String, ByVal FieldName As String, ByVal Where As String, ByVal Value() As Byte) As Boolean
            Dim sParameter As String = ParameterChar & "Value"
            Dim sSQL As String = "UPDATE " & FormatSQL(TableName, False) & " SET " & FormatSQL(FieldName, False) & " = " & sParameter
            If Where.Length > 0 Then sSQL &= " WHERE " & Where
            Using oCommand As Command = CreateCommand(sSQL, True)
                oCommand.Parameters.Add(sParameter, ParameterDirection.Input, DbType.Binary, Value, Value.Length)
                Return oCommand.ExecuteNonQuery() > 0
            End Using
        End Function

    End Class

End Namespace
