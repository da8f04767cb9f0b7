' Stand-in for the ADODB COM library (Windows only, used for Access databases). Only the types
' and members the library calls are declared. No driver of this project reaches the Access path,
' so members that would need the Access engine throw NotSupportedException.
Namespace ADODB
    ''' <summary>
    ''' Not part of ADO: it only builds the exception and leaves throwing it to the caller.
    ''' </summary>
    Friend Module Engine
        Friend Function Unavailable() As NotSupportedException
            Return New NotSupportedException("The Access/ADO engine is not available here.")
        End Function
    End Module
    Public Class Connection
        Inherits _Connection
    End Class
    Public Class _Connection
        Public Property ConnectionString As String
        Public Property CursorLocation As CursorLocationEnum
        Public Property IsolationLevel As IsolationLevelEnum
        ''' <summary>
        ''' Reading State throws here. ADO's Connection.State reports adStateClosed before Open and
        ''' adStateOpen after it, so a closed connection cannot be recognised through this stub.
        ''' </summary>
        Public ReadOnly Property State As Integer
            Get
                Throw Unavailable()
            End Get
        End Property
        Public Sub Open(Optional ConnectionString As String = "", Optional UserID As String = "", Optional Password As String = "", Optional Options As Integer = -1)
            Throw Unavailable()
        End Sub
        Public Function Execute(CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Throw Unavailable()
        End Function
        Public Function OpenSchema(Schema As SchemaEnum, Optional Restrictions As Object = Nothing) As Recordset
            Throw Unavailable()
        End Function
        Public Function BeginTrans() As Integer
            Throw Unavailable()
        End Function
        Public Sub CommitTrans()
            Throw Unavailable()
        End Sub
        Public Sub RollbackTrans()
            Throw Unavailable()
        End Sub
        Public Sub Cancel()
            Throw Unavailable()
        End Sub
        Public Sub Close()
            Throw Unavailable()
        End Sub
    End Class
    Public Class Recordset
        Inherits _Recordset
    End Class
    Public Class _Recordset
        Public Property ActiveConnection As Object
        Public Property CursorLocation As CursorLocationEnum
        Public ReadOnly Property Fields As Fields
            Get
                Throw Unavailable()
            End Get
        End Property
        Public ReadOnly Property EOF As Boolean
            Get
                Throw Unavailable()
            End Get
        End Property
        Public ReadOnly Property BOF As Boolean
            Get
                Throw Unavailable()
            End Get
        End Property
        ''' <summary>
        ''' Like Connection.State, ADO would report adStateClosed for a recordset that was never
        ''' opened instead of throwing.
        ''' </summary>
        Public ReadOnly Property State As Integer
            Get
                Throw Unavailable()
            End Get
        End Property
        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As Object = Nothing, Optional LockType As Object = Nothing, Optional Options As Integer = -1)
            Throw Unavailable()
        End Sub
        Public Sub MoveNext()
            Throw Unavailable()
        End Sub
        Public Function NextRecordset(Optional ByRef RecordsAffected As Object = Nothing) As Recordset
            Throw Unavailable()
        End Function
        Public Sub Cancel()
            Throw Unavailable()
        End Sub
        Public Sub Close()
            Throw Unavailable()
        End Sub
    End Class
    Public Class Command
        Inherits _Command
    End Class
    Public Class CommandClass
        Inherits Command
    End Class
    Public Class _Command
        Public Property ActiveConnection As Object
        Public Property CommandText As String
        Public Property CommandTimeout As Integer
        Public Property CommandType As CommandTypeEnum
        Public Property Prepared As Boolean
        ''' <summary>
        ''' ADO gives a new Command an empty Parameters collection that can be filled before any
        ''' connection exists; here even reading it throws.
        ''' </summary>
        Public ReadOnly Property Parameters As Parameters
            Get
                Throw Unavailable()
            End Get
        End Property
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Throw Unavailable()
        End Function
        Public Sub Cancel()
            Throw Unavailable()
        End Sub
    End Class
    Public Interface Parameters
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As Parameter
        Sub Append(Item As Object)
        Sub Delete(Index As Object)
        Sub Refresh()
    End Interface
    Public Class Parameter
        Inherits _Parameter
    End Class
    Public Class _Parameter
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum
        Public Property Size As Integer
        Public Property Value As Object
    End Class
    Public Interface Fields
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As Field
    End Interface
    Public Interface Field
        ReadOnly Property Name As String
        ReadOnly Property Type As DataTypeEnum
        ReadOnly Property DefinedSize As Integer
        ReadOnly Property Precision As Byte
        ReadOnly Property NumericScale As Byte
        ReadOnly Property Attributes As Integer
        ReadOnly Property Properties As Properties
        ReadOnly Property Value As Object
    End Interface
    Public Interface Properties
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Object) As [Property]
    End Interface
    Public Interface [Property]
        ReadOnly Property Name As String
        ReadOnly Property Value As Object
    End Interface
    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBSTR = 8
        adIDispatch = 9
        adError = 10
        adBoolean = 11
        adVariant = 12
        adIUnknown = 13
        adDecimal = 14
        adTinyInt = 16
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adBigInt = 20
        adUnsignedBigInt = 21
        adFileTime = 64
        adGUID = 72
        adBinary = 128
        adChar = 129
        adWChar = 130
        adNumeric = 131
        adUserDefined = 132
        adDBDate = 133
        adDBTime = 134
        adDBTimeStamp = 135
        adChapter = 136
        adPropVariant = 138
        adVarNumeric = 139
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
        adVarBinary = 204
        adLongVarBinary = 205
        adVector = 4096
        adArray = 8192
    End Enum
    ''' <summary>
    ''' ADO defines many schema values; only adSchemaAsserts is declared here.
    ''' </summary>
    Public Enum SchemaEnum
        adSchemaAsserts = 0
    End Enum
    Public Enum LockTypeEnum
        adLockReadOnly = 1
    End Enum
    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum
    Public Enum CommandTypeEnum
        adCmdText = 1
        adCmdStoredProc = 4
        adCmdTableDirect = 512
    End Enum
    Public Enum ExecuteOptionEnum
        adAsyncFetchNonBlocking = 64
        adExecuteNoRecords = 128
    End Enum
    ''' <summary>
    ''' ADO also defines adOpenForwardOnly (0), which this stub leaves out, so the forward-only
    ''' cursor has no named value here.
    ''' </summary>
    Public Enum CursorTypeEnum
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum ParameterDirectionEnum
        adParamUnknown = 0
        adParamInput = 1
        adParamOutput = 2
        adParamInputOutput = 3
        adParamReturnValue = 4
    End Enum
    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum
    Public Enum IsolationLevelEnum
        adXactUnspecified = -1
        adXactChaos = 16
        adXactReadUncommitted = 256
        adXactReadCommitted = 4096
        adXactRepeatableRead = 65536
        adXactSerializable = 1048576
    End Enum
End Namespace
