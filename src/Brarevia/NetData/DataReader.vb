' Wraps a query result that is either an ADO Recordset (when the owning connection's provider type
' is Access) or a DbDataReader, chosen once in the constructor and recorded in _bIsADO. Every
' public member branches on that flag, so both sources present one reader-style interface. On the
' ADO side the code emulates forward-only reading: Read leaves the first row in place on its first
' call, and column types are derived through DataShared.ToDataType and ToClrType. On the
' DbDataReader side, GetValue turns MySQL date values that DataShared treats as minimum dates into
' DBNull. Close cancels the command before releasing whichever source is active, and Dispose runs
' Close at most once.
Imports System.Data.Common

Namespace Brarevia.NetData
    Public NotInheritable Class DataReader
        Implements IDisposable
        ''' <summary>
        ''' Set only on the Access path; the DbDataReader path leaves it Nothing.
        ''' </summary>
        Private _rsAdo As ADODB.Recordset
        Private _oComand As Command
        Private _bDisposed As Boolean
        ''' <summary>
        ''' False until Read has reported the recordset's current row, so that the first Read does
        ''' not skip it.
        ''' </summary>
        Private _bFirstRead As Boolean
        ''' <summary>
        ''' Set only on the non-Access path; Close sets it back to Nothing.
        ''' </summary>
        Private _odrData As System.Data.Common.DbDataReader
        Private _bIsADO As Boolean = False

        ''' <summary>
        ''' Private, so instances come only from the Friend constructor.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' oReturn must match the provider type: a Recordset for Access, otherwise a DbDataReader;
        ''' any other object makes CType throw.
        ''' </summary>
        Friend Sub New(ByVal oComand As Command, ByVal oReturn As Object)
            Me._oComand = oComand
            _bFirstRead = False
            If Me._oComand.OwnerConnection.ProviderType = ProviderTypeEnum.Access Then
                Me._rsAdo = CType(oReturn, ADODB.Recordset)
                _bIsADO = True
            Else
                Me._odrData = CType(oReturn, DbDataReader)
                _bIsADO = False
            End If
        End Sub

#Region "Methods"
        Public Function GetDataTypeName(ByVal Index As Integer) As String
            Dim sName As String
            If _bIsADO Then
                With Me._rsAdo.Fields.Item(Index)
                    ' The ADO name is the ToString of the mapped CLR Type, while the other branch
                    ' returns the provider's own data type name, so the two forms differ.
                    sName = DataShared.ToClrType(DataShared.ToDataType(Me._oComand.OwnerConnection.ProviderDriver, .Type, .DefinedSize, .Precision, .NumericScale)).ToString
                End With
            Else
                sName = Me._odrData.GetDataTypeName(Index)
            End If
            Return sName
        End Function

        Public Function GetDataTypeName(ByVal Name As String) As String
            Dim sName As String
            If _bIsADO Then
                With Me._rsAdo.Fields.Item(Name)
                    sName = DataShared.ToClrType(DataShared.ToDataType(Me._oComand.OwnerConnection.ProviderDriver, .Type, .DefinedSize, .Precision, .NumericScale)).ToString
                End With
            Else
                ' The name is resolved by the underlying reader's GetOrdinal, so its matching
                ' rules apply here.
                sName = Me._odrData.GetDataTypeName(Me._odrData.GetOrdinal(Name))
            End If
            Return sName
        End Function

        Public Function GetFieldType(ByVal Index As Integer) As Type
            Dim typ As Type
            If _bIsADO Then
                With Me._rsAdo.Fields.Item(Index)
                    typ = DataShared.ToClrType(DataShared.ToDataType(Me._oComand.OwnerConnection.ProviderDriver, .Type, .DefinedSize, .Precision, .NumericScale))
                End With
            Else
                typ = Me._odrData.GetFieldType(Index)
            End If
            Return typ
        End Function

        Public Function GetFieldType(ByVal Name As String) As Type
            Dim typ As Type
            If _bIsADO Then
                With Me._rsAdo.Fields.Item(Name)
                    typ = DataShared.ToClrType(DataShared.ToDataType(Me._oComand.OwnerConnection.ProviderDriver, .Type, .DefinedSize, .Precision, .NumericScale))
                End With
            Else
                typ = Me._odrData.GetFieldType(Me._odrData.GetOrdinal(Name))
            End If
            Return typ
        End Function

        Public Function GetName(ByVal i As Integer) As String
            If _bIsADO Then
                Return Me._rsAdo.Fields.Item(i).Name
            End If
            Return Me._odrData.GetName(i)
        End Function

        ''' <summary>
        ''' Only the ADO branch returns -1 for an unknown name; the other branch leaves unknown
        ''' names to the provider.
        ''' </summary>
        Public Function GetOrdinal(ByVal Name As String) As Integer
            If _bIsADO Then
                Dim i As Integer = 0
                For i = 0 To FieldCount - 1
                    ' Case-insensitive linear search that returns the first match; with columns
                    ' "ID", "Name", "Date", GetOrdinal("name") compares "NAME" to "NAME" at i = 1
                    ' and returns 1.
                    If GetName(i).ToUpper = Name.ToUpper Then
                        Return i
                    End If
                Next
                Return -1
            End If
            Return Me._odrData.GetOrdinal(Name)
        End Function

        Public Function GetSchemaTable() As System.Data.DataTable
            If _bIsADO Then
                Return DataShared.RecordsetSchemaTable(Me._oComand.OwnerConnection.ProviderDriver, Me._rsAdo)
            End If
            Return DataShared.ReaderSchemaTable(Me._odrData)
        End Function

        ''' <summary>
        ''' ADO values are returned unchanged; only the DbDataReader branch applies the date mapping
        ''' below.
        ''' </summary>
        Public Function GetValue(ByVal Index As Integer) As Object
            If _bIsADO Then
                Return Me._rsAdo.Fields.Item(Index).Value
            End If
            Dim vRet As Object = Me._odrData.GetValue(Index)
            If Information.IsDBNull(vRet) = False Then
                ' DBNull values skip this block and are returned by the last assignment.
                If DataShared.IsValueMySqlDateTime(Me._oComand.OwnerConnection, vRet) Then
                    Dim dtVal As DateTime = CDate(vRet)
                    'Nel caso di MySql,quando il campo è null e il tipo è una DateTime si ritorna DateTime.Min anzichè DbNull
                    If DataShared.IsMinValueDate(dtVal) Then
                        GetValue = DBNull.Value
                    Else
                        GetValue = dtVal
                    End If
                    ' Exits with the return value already assigned above, so the final assignment
                    ' to vRet is skipped.
                    Exit Function
                End If
            End If
            GetValue = vRet
        End Function

        Public Function GetValue(ByVal Name As String) As Object
            If _bIsADO Then
                Return Me._rsAdo.Fields.Item(Name).Value
            End If
            Dim vRet As Object = Me._odrData.GetValue(Me._odrData.GetOrdinal(Name))
            If Information.IsDBNull(vRet) = False Then
                If DataShared.IsValueMySqlDateTime(Me._oComand.OwnerConnection, vRet) Then
                    Dim dtVal As DateTime = CDate(vRet)
                    'Nel caso di MySql,quando il campo è null e il tipo è una DateTime si ritorna DateTime.Min anzichè DbNull
                    If DataShared.IsMinValueDate(dtVal) Then
                        GetValue = DBNull.Value
                    Else
                        GetValue = dtVal
                    End If
                    Exit Function
                End If
            End If
            GetValue = vRet
        End Function

        Public Function GetValues() As Object()
            ' The array is sized from FieldCount, so 4 columns give indices 0 to 3 and 0 columns
            ' give an empty array.
            Dim oRet(FieldCount - 1) As Object
            If _bIsADO Then
                Dim l As Integer = oRet.Length - 1
                For i As Integer = 0 To l
                    oRet(i) = Me._rsAdo.Fields.Item(i).Value
                Next
            Else
                ' Fills the supplied array in place; unlike GetValue, no MySQL date mapping is
                ' applied here.
                Me._odrData.GetValues(oRet)
            End If
            Return oRet
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            If _bIsADO Then
                Return Information.IsDBNull(Me._rsAdo.Fields.Item(i).Value)
            End If
            Return Me._odrData.IsDBNull(i)
        End Function

        Public Function IsDBNull(ByVal Name As String) As Boolean
            If _bIsADO Then
                Return Information.IsDBNull(Me._rsAdo.Fields.Item(Name).Value)
            End If
            Return Me._odrData.IsDBNull(Me._odrData.GetOrdinal(Name))
        End Function

        Public Function NextResult() As Boolean
            If _bIsADO Then
                Dim rs As ADODB.Recordset
                ' On False the current recordset is left in place. On True the current one is
                ' closed before the next recordset replaces it, and Read starts again at its first row.
                rs = Me._rsAdo.NextRecordset
                If rs IsNot Nothing Then
                    DataShared.CloseRecordset(Me._rsAdo, False)
                    Me._rsAdo = rs
                    _bFirstRead = False
                    Return True
                End If
                Return False
            End If
            Return Me._odrData.NextResult
        End Function

        ''' <summary>
        ''' Read on a two-row recordset: call 1 returns True on row 1 without moving; call 2 moves
        ''' to row 2 and returns True; call 3 moves to EOF and returns False; call 4 returns False
        ''' at once. An empty recordset is at EOF from the start, so the first call returns False.
        ''' </summary>
        Public Function Read() As Boolean
            If _bIsADO Then
                If Me._rsAdo.EOF = True Then Return False
                If _bFirstRead = False Then
                    _bFirstRead = True
                    Return True
                Else
                    Me._rsAdo.MoveNext()
                    Return (Me._rsAdo.EOF = False)
                End If
            End If
            Return Me._odrData.Read
        End Function
#End Region

#Region "Obsolete Methods-->Use Cancel Method of Command"
        ''' <summary>
        ''' Does nothing once Close has cleared _oComand. For command runtime type names equal to
        ''' the two string-table entries nothing is cancelled; for all others, any exception from
        ''' Cancel is discarded so that Close can still release the reader.
        ''' </summary>
        Public Sub Cancel()
            If _oComand Is Nothing = False Then
                Select Case TypeName(_oComand)
                    Case About.StringTable.ReadPackedString(83497), About.StringTable.ReadPackedString(83524)
                        '-->Non è gestita la cancellazione delle letture
                    Case Else
                        Try
                            _oComand.Cancel()
                        Catch ex As Exception
                        End Try
                End Select
            End If
        End Sub
#End Region

#Region "IDisposable interface"
        Public Sub Close()
            ' Runs while _oComand is still set, because Cancel does nothing without it.
            Cancel()
            If Me._odrData Is Nothing = False Then
                Try
                    If Me._odrData.IsClosed = False Then Me._odrData.Close()
                Catch ex As Exception
                Finally
                    ' Runs in Finally, so the reader is disposed and cleared even when Close
                    ' throws.
                    Me._odrData.Dispose()
                    Me._odrData = Nothing
                End Try
            Else
                ' The recordset reference is kept, so IsClosed can still read its State
                ' afterwards.
                DataShared.CloseRecordset(Me._rsAdo, False)
            End If
            ' Cleared last, so a later Close finds no command and its Cancel step does nothing.
            Me._oComand = Nothing
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            If Me._bDisposed = False Then
                ' Set before Close, so a second Dispose does nothing; Close itself can still be
                ' called again directly.
                Me._bDisposed = True
                Me.Close()
            End If
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns Nothing after Close.
        ''' </summary>
        Friend ReadOnly Property ActiveCommand() As Command
            Get
                Return Me._oComand
            End Get
        End Property

        Public ReadOnly Property FieldCount() As Integer
            Get
                If Me._bIsADO Then
                    Return Me._rsAdo.Fields.Count
                End If
                Return Me._odrData.FieldCount
            End Get
        End Property

        Public ReadOnly Property HasRows() As Boolean
            Get
                If Me._bIsADO Then
                    ' Depends on the current cursor position, so once Read has moved past the last
                    ' row this returns False.
                    Return (Me._rsAdo.EOF = False AndAlso Me._rsAdo.BOF = False)
                End If
                Return Me._odrData.HasRows
            End Get
        End Property

        Public ReadOnly Property IsClosed() As Boolean
            Get
                ' After Close, the DbDataReader path holds neither source and falls through to
                ' True.
                If Me._odrData Is Nothing = False Then
                    Return Me._odrData.IsClosed
                End If
                If Me._rsAdo Is Nothing = False Then
                    Return (Me._rsAdo.State = ADODB.ObjectStateEnum.adStateClosed)
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Both indexers go through GetValue, so they apply the same date mapping.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return GetValue(Name)
            End Get
        End Property

        ''' <summary>
        ''' Typed as Object because it returns either the Recordset or the DbDataReader, depending
        ''' on the provider; callers must cast it.
        ''' </summary>
        Friend ReadOnly Property Source() As Object
            Get
                If _bIsADO Then
                    Return Me._rsAdo
                End If
                Return Me._odrData
            End Get
        End Property
#End Region

    End Class
End Namespace
