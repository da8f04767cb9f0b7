Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports ADODB
Imports System.Data.Common
Imports System.Runtime.InteropServices

Namespace Brarevia.NetData
''' <summary>
''' Wraps either an ADO command for the Access provider or an ADO.NET DbCommand for every other
''' provider. Exactly one of moCommand and moNetCommand is set, and every member branches on
''' moNetCommand. After Dispose both are Nothing, so the command must not be used again.
''' </summary>
Public NotInheritable Class Command
    Implements IDisposable

    'Private Variables
    Private moCommand As ADODB.Command
    Private moConnection As Connection
    Private moNetCommand As DbCommand
    Private moParameters As Parameters
    Private mbDisposed As Boolean = False
    Private mbAsyncFetch As Boolean

    'Private Empty Constructor
    Private Sub New()

    End Sub

    'Internal Constructor
    Friend Sub New(ByVal poConnection As Connection, ByVal ps_sql As String, ByVal pCommandType As System.Data.CommandType, ByVal pcParse As Boolean)
        'Assign the Connection object
        moConnection = poConnection

        'Create a new Parameters collection
        moParameters = New Parameters(Me)

        'If ADO we assign the ADO Connection
        If poConnection.ProviderType = ProviderTypeEnum.Access Then
            moCommand = New ADODB.CommandClass

            moCommand.ActiveConnection = CType(poConnection.GetDBConnection, ADODB.Connection)
            'Based on the CommandType use an appropriate
            'Command Type and Command
            Select Case pCommandType
                Case CommandType.StoredProcedure
                    moCommand.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                Case CommandType.TableDirect
                    moCommand.CommandType = ADODB.CommandTypeEnum.adCmdTableDirect
                Case Else
                    moCommand.CommandType = ADODB.CommandTypeEnum.adCmdText
            End Select

            ' -1 means keep the driver's default timeout.
            If poConnection.CommandTimeout <> -1 Then
                moCommand.CommandTimeout = CInt(poConnection.CommandTimeout)
            End If

            If pcParse Then
                ' When pcParse is set, the text goes through SQLParse only if it starts with the
                ' packed prefix string and is stored unchanged otherwise. When pcParse is not set,
                ' the text is always parsed.
                If ps_sql.StartsWith(About.StringTable.ReadPackedString(83494)) Then
                    moCommand.CommandText = poConnection.SQLParse(ps_sql)
                Else
                    moCommand.CommandText = ps_sql
                End If
            Else
                moCommand.CommandText = poConnection.SQLParse(ps_sql)
            End If
        Else
            'If .NET we create a new Command
            'based on the underlying connection
            moNetCommand = CType(poConnection.DriverAssembly.CreateInstance(poConnection.ProviderDriver.CommandClassName), DbCommand)

            moNetCommand.Connection = CType(poConnection.GetDBConnection(), DbConnection)
            ' The command joins the connection's transaction only at construction. A transaction
            ' begun later is not attached, because Transaction is read-only here.
            If poConnection.Transaction IsNot Nothing Then
                moNetCommand.Transaction = poConnection.Transaction
            End If
            'Set the Command Type and Text
            moNetCommand.CommandType = pCommandType
            If poConnection.CommandTimeout <> -1 Then
                moNetCommand.CommandTimeout = CInt(poConnection.CommandTimeout)
            End If

            If pcParse Then
                ' Same prefix rule as the ADO branch, so both providers end up with identical
                ' command text for the same input.
                If ps_sql.StartsWith(About.StringTable.ReadPackedString(83494)) Then
                    moNetCommand.CommandText = poConnection.SQLParse(ps_sql)
                Else
                    moNetCommand.CommandText = ps_sql
                End If
            Else
                moNetCommand.CommandText = poConnection.SQLParse(ps_sql)
            End If


        End If
    End Sub

    'ExecuteNonQuery method
    Public Function ExecuteNonQuery() As Integer
        'Branch to .NET or ADO on
        'which command object we have available
        If moNetCommand IsNot Nothing Then
            Return moNetCommand.ExecuteNonQuery()
        Else
            Dim oRecordsAffected As [Object] = -1

            ' RecordsAffected is passed by reference and read back below. adExecuteNoRecords stops
            ' ADO from building a recordset that would then need closing and releasing.
            moCommand.Execute(oRecordsAffected, Type.Missing, CInt(moCommand.CommandType) Or CInt(ADODB.ExecuteOptionEnum.adExecuteNoRecords))

            Return CInt(oRecordsAffected)
        End If
    End Function

    'ExecuteReader method
    Public Function ExecuteReader() As DataReader
        Return ExecuteReader(False, False)
    End Function
    'ExecuteReader method
    Public Function ExecuteReader(ExtendedSchemaInfo As Boolean) As DataReader
        Return ExecuteReader(ExtendedSchemaInfo, False)
    End Function
    'ExecuteReader method
    Public Function ExecuteReader(ExtendedSchemaInfo As Boolean, bAsyncFetch As Boolean) As DataReader
        Dim oRs As Object

        'Branch to .NET or ADO on
        'which command object we have available
        If moNetCommand IsNot Nothing Then
            ' KeyInfo asks the provider for key and column metadata. The ADO branch ignores
            ' ExtendedSchemaInfo.
            If ExtendedSchemaInfo Then
                oRs = moNetCommand.ExecuteReader(CommandBehavior.KeyInfo)
            Else
                oRs = moNetCommand.ExecuteReader()
            End If
        Else
            Dim iOptions As Integer = CInt(moCommand.CommandType)

            mbAsyncFetch = bAsyncFetch
            ' The request is stored even when the connection cannot fetch asynchronously, so
            ' AsyncFetch reports what was asked, not what was applied. The .NET branch leaves it
            ' unchanged.
            If mbAsyncFetch Then
                If moConnection.Supports(SupportsEnum.AsyncFetch) Then
                    iOptions = iOptions Or CInt(ADODB.ExecuteOptionEnum.adAsyncFetchNonBlocking)
                End If
            End If

            oRs = moCommand.Execute(Type.Missing, Type.Missing, iOptions)

        End If


        'Return a DataReader
        Return New DataReader(Me, oRs)
    End Function

    'ExecuteScalar method
    Public Function ExecuteScalar() As [Object]
        'Branch to .NET or ADO on
        'which command object we have available
        If moNetCommand IsNot Nothing Then
            Return moNetCommand.ExecuteScalar()
        Else
            Dim rs As ADODB.Recordset = Nothing
            Dim oValue As Object = Nothing

            Try
                rs = moCommand.Execute(Type.Missing, Type.Missing, CInt(moCommand.CommandType))

                ' An empty result returns Nothing. Only the first field of the first row is read.
                If rs.EOF = False Then
                    oValue = rs.Fields(0).Value
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If rs IsNot Nothing Then
                    ' Closing an ADO recordset that is already closed raises an error, so the
                    ' state is checked first.
                    If rs.State = CInt(ObjectStateEnum.adStateOpen) Then
                        rs.Close()
                    End If
                    ' Releases the COM recordset now instead of waiting for garbage collection. rs
                    ' must not be touched after this.
                    Marshal.FinalReleaseComObject(rs)
                    rs = Nothing
                End If
            End Try
            Return oValue
        End If
    End Function

    'Cancel method
    Public Sub Cancel()
        'Branch to .NET or ADO on
        'which command object we have available
        If moNetCommand IsNot Nothing Then
            moNetCommand.Cancel()
        Else
            moCommand.Cancel()
        End If
    End Sub

    'Dispose method
    Public Sub Dispose() Implements System.IDisposable.Dispose
        'Check to see if Dispose has already been called.
        If Not mbDisposed Then
            ' The flag is set first so a second call does nothing.
            mbDisposed = True

            If moCommand IsNot Nothing Then
                ' Drops the COM reference so the ADO command no longer holds the ADO connection.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(moCommand)
                moCommand = Nothing
            End If

            If moNetCommand IsNot Nothing Then
                moNetCommand.Dispose()
                moNetCommand = Nothing
            End If

            ' The connection is only dereferenced, never closed, because it belongs to the caller.
            If moConnection IsNot Nothing Then
                moConnection = Nothing
            End If
        End If
    End Sub

    'Prepare method
    Public Sub Prepare()
        'Branch to .NET or ADO on
        'which command object we have available
        If moNetCommand IsNot Nothing Then
            moNetCommand.Prepare()
        Else
            ' ADO has no Prepare call. Setting Prepared asks the provider to compile the command
            ' on its first execution.
            moCommand.Prepared = True
        End If
    End Sub

    'ActiveConnection property
    Public ReadOnly Property ActiveConnection() As [Object]
        Get
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                Return moNetCommand.Connection
            Else
                Return moCommand.ActiveConnection
            End If
        End Get
    End Property

    Public ReadOnly Property AsyncFetch As Boolean
        Get
            Return mbAsyncFetch
        End Get
    End Property

    'Internal Command property
    Friend ReadOnly Property UnderlyingCommand() As [Object]
        Get
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                Return moNetCommand
            Else
                Return moCommand
            End If
        End Get
    End Property

    'CommandText property
    Public Property CommandText() As String
        Get
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                Return moNetCommand.CommandText
            Else
                Return moCommand.CommandText
            End If
        End Get
        Set(ByVal Value As String)
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                ' The setter always runs SQLParse, unlike the prefix check the constructor applies
                ' when pcParse is set.
                moNetCommand.CommandText = moConnection.SQLParse(Value)
            Else
                moCommand.CommandText = moConnection.SQLParse(Value)
            End If
        End Set
    End Property

    'CommandTimeout property
    Public Property CommandTimeout() As Int32
        Get
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                Return moNetCommand.CommandTimeout
            Else
                Return moCommand.CommandTimeout
            End If
        End Get
        Set(ByVal Value As Int32)
            ' A value of -1 leaves the current timeout untouched.
            If Value <> -1 Then 'Do not override any driver defaults
                'Branch to .NET or ADO on
                'which command object we have available
                If moNetCommand IsNot Nothing Then
                    moNetCommand.CommandTimeout = Value
                Else
                    moCommand.CommandTimeout = Value
                End If
            End If
        End Set
    End Property

    'CommandType property
    Public Property CommandType() As CommandType
        Get
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                Return moNetCommand.CommandType
            Else
                ' Any ADO type other than stored procedure or table direct is reported as Text.
                Select Case moCommand.CommandType
                    Case ADODB.CommandTypeEnum.adCmdStoredProc
                        Return CommandType.StoredProcedure
                    Case ADODB.CommandTypeEnum.adCmdTableDirect
                        Return CommandType.TableDirect
                    Case Else
                        Return CommandType.Text
                End Select
            End If
        End Get
        Set(ByVal Value As CommandType)
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                moNetCommand.CommandType = Value
            Else
                Select Case Value
                    Case CommandType.StoredProcedure
                        moCommand.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
                    Case CommandType.TableDirect
                        moCommand.CommandType = ADODB.CommandTypeEnum.adCmdTableDirect
                    Case Else
                        moCommand.CommandType = ADODB.CommandTypeEnum.adCmdText
                End Select
            End If
        End Set
    End Property

    'Internal Connection property
    Friend ReadOnly Property OwnerConnection() As Connection
        Get
            Return moConnection
        End Get
    End Property

    'Parameters property
    Public ReadOnly Property Parameters() As Parameters
        Get
            Return moParameters
        End Get
    End Property

    'Transaction property
    Public ReadOnly Property Transaction() As DbTransaction
        Get
            'Branch to .NET or ADO on
            'which command object we have available
            If moNetCommand IsNot Nothing Then
                Return moNetCommand.Transaction
            Else
                ' ADO commands carry no DbTransaction, so this is always Nothing for Access.
                Return Nothing
            End If
        End Get
    End Property

End Class

''' <summary>
''' Holds no items of its own. Every call goes to the owning command's underlying collection,
''' branching on the connection's provider type. It fails once the command is disposed, because
''' UnderlyingCommand is then Nothing.
''' </summary>
Public NotInheritable Class Parameters

    'Private Variables
    Private moCommand As Command

    'Internal Constructor
    Friend Sub New(ByVal poCommand As Command)
        moCommand = poCommand
    End Sub

    'Internal Command Property

    Friend ReadOnly Property OwnerCommand() As Command
        Get
            Return moCommand
        End Get
    End Property

    'Internal ADO Command Property

    Private ReadOnly Property oADOCommand() As ADODB.Command
        Get
            Return CType(moCommand.UnderlyingCommand, ADODB.Command)
        End Get
    End Property

    'Internal .NET Command Property

    Private ReadOnly Property oNetCommand() As System.Data.Common.DbCommand
        Get
            Return CType(moCommand.UnderlyingCommand, System.Data.Common.DbCommand)
        End Get
    End Property

    'Add Sub method
    Public Sub Add(ByVal oParameter As [Object])
        If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
            ' For Access, oParameter must be an ADO parameter. For other providers it must be a
            ' parameter the DbCommand's collection accepts.
            oADOCommand.Parameters.Append(oParameter)
        Else
            oNetCommand.Parameters.Add(oParameter)
        End If
    End Sub

    'Add Sub method
    Public Sub Add(ByVal PName As String, ByVal PDirection As ParameterDirection, ByVal PType As DbType)
        ' All typed overloads build the parameter through the connection and funnel into
        ' Add(Object), so the provider branch exists in one place.
        Add(moCommand.OwnerConnection.CreateParameter(PName, PDirection, PType, Nothing, -1))
    End Sub

    'Add Sub method
    Public Sub Add(ByVal PName As String, ByVal PDirection As ParameterDirection, ByVal PType As DbType, ByVal PValue As Object)
        Add(moCommand.OwnerConnection.CreateParameter(PName, PDirection, PType, PValue, -1))
    End Sub

    'Add Sub method
    Public Sub Add(ByVal PName As String, ByVal PDirection As ParameterDirection, ByVal PType As DbType, ByVal PValue As Object, ByVal PSize As Integer)
        Add(moCommand.OwnerConnection.CreateParameter(PName, PDirection, PType, PValue, PSize))
    End Sub

    'Clear Sub method
    Public Sub Clear()
        If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
            ' The ADO collection has no Clear, so the first item is deleted until Count reaches 0.
            ' Count is reread on each pass because it shrinks.
            Do
                If oADOCommand.Parameters.Count = 0 Then
                    Exit Do
                Else
                    oADOCommand.Parameters.Delete(0)
                End If
            Loop
        Else
            oNetCommand.Parameters.Clear()
        End If
    End Sub

    Public Sub Refresh()
        If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
            ' Asks the ADO provider to fill the collection from the command text. For other
            ' providers this does nothing.
            oADOCommand.Parameters.Refresh()
        End If
    End Sub

    'Remove Sub method
    Public Sub Remove(ByVal Index As Int32)
        If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
            oADOCommand.Parameters.Delete(Index)
        Else
            oNetCommand.Parameters.RemoveAt(Index)
        End If
    End Sub

    'Remove Sub method
    Public Sub Remove(ByVal Name As String)
        If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
            oADOCommand.Parameters.Delete(Name)
        Else
            oNetCommand.Parameters.RemoveAt(Name)
        End If
    End Sub

    'Count property
    Public ReadOnly Property Count() As Int32
        Get
            If Me.moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
                Return oADOCommand.Parameters.Count
            Else
                Return oNetCommand.Parameters.Count
            End If
        End Get
    End Property

    'Default Item property
    Default Public ReadOnly Property Item(ByVal Index As Int32) As Parameter
        Get
            ' A new wrapper is built on every access. The second argument is True only for Access,
            ' matching the kind of object Parameter(Index) returns.
            Return New Parameter(Me.Parameter(Index), moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access)
        End Get
    End Property

    'Default Item property
    Default Public ReadOnly Property Item(ByVal Name As String) As Parameter
        Get
            Return New Parameter(Me.Parameter(Name), moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access)
        End Get
    End Property

    'Parameter property
    Public ReadOnly Property Parameter(ByVal Index As Integer) As [Object]
        Get
            'Branch to ADO or .NET on
            'which object we have available
            If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
                Return oADOCommand.Parameters(Index)
            Else
                Return oNetCommand.Parameters(Index)
            End If
        End Get
    End Property

    'Parameter property
    Public ReadOnly Property Parameter(ByVal Name As String) As Object
        Get
            'Branch to ADO or .NET on
            'which object we have available
            If moCommand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
                Return oADOCommand.Parameters(Name)
            Else
                Return oNetCommand.Parameters(Name)
            End If
        End Get
    End Property

End Class
End Namespace
