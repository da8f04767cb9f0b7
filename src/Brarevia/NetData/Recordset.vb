Namespace Brarevia.NetData
''' <summary>
''' Read-only records of a DataTable or of a query, read one record at a time. With client cursors
''' the query is read whole through Connection.DataTable; with server cursors it is read forward
''' through a DataReader, so RecordCount is -1 and MoveFirst runs the query again.
''' </summary>
Public NotInheritable Class Recordset
    Implements IDisposable

    Private _Table As DataTable
    Private _Command As Command
    Private _Reader As DataReader
    Private _AsyncFetch As Boolean
    Private _MaxRecords As Integer
    Private _Position As Integer
    Private _Record() As Object
    Private _State As RecordsetStateEnum

    ''' <summary>
    ''' Reads the rows of oDataTable; no database is needed.
    ''' </summary>
    Public Sub New(ByVal oDataTable As DataTable)
        _Table = oDataTable
        _State = RecordsetStateEnum.Open
        MoveFirst()
    End Sub

    ''' <summary>
    ''' iMaxRecords above 0 limits the records read. iInitialFetchSize and bFetchProgress tune ADO's
    ''' asynchronous fetch and have no counterpart here.
    ''' </summary>
    Friend Sub New(ByVal oConnection As Connection, ByVal sSource As String, ByVal bClientCursors As Boolean, ByVal iMaxRecords As Integer, ByVal bAsyncFetch As Boolean, ByVal iInitialFetchSize As Integer, ByVal bFetchProgress As Boolean)
        _MaxRecords = iMaxRecords
        _AsyncFetch = bAsyncFetch
        If bClientCursors Then
            _Table = oConnection.DataTable(sSource)
        Else
            _Command = oConnection.Command(sSource)
        End If
        _State = RecordsetStateEnum.Open
        MoveFirst()
    End Sub

    Public Sub MoveFirst()
        If _Command IsNot Nothing Then
            If _Reader IsNot Nothing Then _Reader.Dispose()
            _Reader = _Command.ExecuteReader(False, _AsyncFetch)
        End If
        _Position = 0
        MoveNext()
    End Sub

    Public Sub MoveNext()
        _Position += 1
        _Record = Nothing
        If _MaxRecords > 0 AndAlso _Position > _MaxRecords Then Exit Sub
        If _Reader IsNot Nothing Then
            If _Reader.Read() Then _Record = _Reader.GetValues()
        ElseIf _Position <= _Table.Rows.Count Then
            _Record = _Table.Rows(_Position - 1).ItemArray
        End If
    End Sub

    ''' <summary>
    ''' True when the recordset is open and on a record.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return _State = RecordsetStateEnum.Open AndAlso Not EOF
    End Function

    Public Function FieldsCount() As Integer
        If _Reader IsNot Nothing Then Return _Reader.FieldCount
        Return _Table.Columns.Count
    End Function

    Public Function FieldName(ByVal Index As Integer) As String
        If _Reader IsNot Nothing Then Return _Reader.GetName(Index)
        Return _Table.Columns(Index).ColumnName
    End Function

    Public Function GetValue(ByVal Index As Integer) As Object
        Return _Record(Index)
    End Function

    ''' <summary>
    ''' The values of the current record; each record has its own array.
    ''' </summary>
    Public Function GetValues() As Object()
        Return _Record
    End Function

    ''' <summary>
    ''' The value of the named field (case ignored), DBNull as 0.
    ''' </summary>
    Public Function GetInteger(ByVal Name As String) As Integer
        Return DataShared.ToIntegerOrZero(GetValue(IndexOf(Name)))
    End Function

    Public Function GetLong(ByVal Name As String) As Long
        Return DataShared.ToLongOrZero(GetValue(IndexOf(Name)))
    End Function

    Private Function IndexOf(ByVal Name As String) As Integer
        For i As Integer = 0 To FieldsCount() - 1
            If FieldName(i).ToUpper = Name.ToUpper Then Return i
        Next
        Return -1
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Reader IsNot Nothing Then _Reader.Dispose()
        If _Command IsNot Nothing Then _Command.Dispose()
        _Reader = Nothing
        _Command = Nothing
        _Table = Nothing
        _Record = Nothing
        _State = RecordsetStateEnum.Closed
    End Sub

    Public ReadOnly Property EOF() As Boolean
        Get
            Return _Record Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' The number of the current record, counted from 1.
    ''' </summary>
    Public ReadOnly Property Position() As Integer
        Get
            Return _Position
        End Get
    End Property

    ''' <summary>
    ''' -1 for a server cursor, whose records are not counted before they are read.
    ''' </summary>
    Public ReadOnly Property RecordCount() As Integer
        Get
            If _Reader IsNot Nothing Then Return -1
            If _MaxRecords > 0 Then Return Math.Min(_MaxRecords, _Table.Rows.Count)
            Return _Table.Rows.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
        Get
            Return GetValue(Index)
        End Get
    End Property

End Class
End Namespace
