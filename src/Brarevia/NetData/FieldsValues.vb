Imports Brarevia.NetData
Imports ADODB
Namespace Brarevia.NetData
''' <summary>
''' Array multidimensionale di campi (+ detentore dei nomi dei campi).
''' La dimensione principale dell'array è corrispondente al numero
''' di record degli attributi di esportazione che contiene.
''' </summary>
Public Class FieldsValues
#Region "Private Declarations"
    ''' <remarks>Array dei nomi dei campi</remarks>
    Private _sNames() As String
    ''' <remarks>Array multidimensionale dei valori dei campi</remarks>
    Private _oValues As List(Of Object())
#End Region

#Region "Constructors - Methods"
    Private Sub New()
        _oValues = New List(Of Object())()
    End Sub

    ''' <summary>
    ''' Costruttore.
    ''' </summary>
    ''' <param name="sNames">Elenco dei nomi dei campi da utilizzare</param>
    Public Sub New(sNames() As String)
        ' nuovo array multidimensionale
        _oValues = New List(Of Object())()
        ' array monodimensionale dei nomi dei campi passati dall'esterno
        ReDim _sNames(sNames.Length - 1)
        ' copio gli elementi dall'array passato a quello interno (come i valori...)
        sNames.CopyTo(_sNames, 0)
    End Sub

    ''' <summary>
    ''' Costruttore.
    ''' </summary>
    ''' <param name="oRecordset">Recordset su cui effettuare il riempimento dell'array</param>
    ''' <remarks>Copia tutti i record del recordset, non soltanto quello corrente</remarks>
    Public Sub New(oRecordset As Recordset)
        ' Defaults to copying every record, not just the current one.
        Me.New(oRecordset, False)
    End Sub

    ''' <summary>
    '''  Costruttore.
    ''' </summary>
    ''' <param name="bCurrentRecordOnly">Determina se copiare solo il record corrente
    ''' del recordset indicicato oppure tutti i record a partire da quello corrente</param>
    ''' <param name="oRecordset">Recordset su cui effettuare il riempimento dell'array</param>
    Public Sub New(oRecordset As Recordset, bCurrentRecordOnly As Boolean)
        ' nuovo array multidimensionale
        _oValues = New List(Of Object())()
        ' With no fields, iMax is -1, so the names array ends up empty and the loop below never
        ' runs.
        Dim iMax = oRecordset.FieldsCount() - 1
        ' array dei nomi dei campi
        ReDim _sNames(iMax)
        For iField As Integer = 0 To iMax
            _sNames(iField) = oRecordset.FieldName(iField)
        Next
        ' With True, at most one row is stored, and none if the recordset gives no valid current
        ' record.
        If bCurrentRecordOnly Then
            ' solo valori del record corrente
            If oRecordset.IsValid() Then
                _oValues.Add(oRecordset.GetValues())
            End If
        Else
            ' aggiungo anche tutti i record
            If oRecordset.RecordCount > 0 Then
                ' Rewinding first means rows before the current position are copied too. The
                ' cursor is left on the first record, not where the caller had it.
                oRecordset.MoveFirst()
                Do Until oRecordset.[EOF]
                    _oValues.Add(oRecordset.GetValues())
                    oRecordset.MoveNext()
                Loop
                ' sposto all'inizio
                oRecordset.MoveFirst()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Verifica se è presente il nome indicato
    ''' </summary>
    ''' <param name="sName">Nome escluso il sigillo [ ]</param>
    Public Function Contains(sName As String) As Boolean
        ' Case-insensitive match; a Nothing name throws here rather than returning False.
        sName = sName.ToUpper()
        For Each s As String In _sNames
            If s.ToUpper() = sName Then Return True

        Next
        Return False
    End Function

	''' <summary>
	''' Lets For Each walk the rows. Calling Add, Insert, Remove or Clear during that loop makes the
	''' enumerator throw.
	''' </summary>
	Public Function GetEnumerator() As IEnumerator(Of Object())
		Return _oValues.GetEnumerator()
	End Function

	Public Function IndexOf(sName As String) As Integer
        sName = sName.ToUpper()
        For i As Integer = 0 To _sNames.Length - 1
            If _sNames(i).ToUpper() = sName Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Row length is not checked against the field names, so a short row fails only when a field
    ''' past its end is read.
    ''' </summary>
    Public Sub Add(oValues() As Object)
        _oValues.Add(oValues)
    End Sub
    Public Sub Clear()
        _oValues.Clear()
    End Sub

    ''' <summary>
    ''' Index may range from 0 to Count; Count appends.
    ''' </summary>
    Public Sub Insert(index As Integer, oValues() As Object)
        _oValues.Insert(index, oValues)
    End Sub

    Public Sub Remove(Index As Integer)
        _oValues.RemoveAt(Index)
    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property Count() As Integer
		Get
			Return _oValues.Count
		End Get
	End Property

	Public ReadOnly Property Item(index As Integer) As Object()
		Get
			Return _oValues(index)
		End Get
	End Property

	''' <summary>
	''' Determina un elemento specifico dell'array.
	''' </summary>
	''' <param name="Index">Indice del recod sulla prima dimensione dell'array</param>
	''' <param name="iField">Indice del campo sulla seconda dimensione dell'array (minore del numero 
	''' totale dei record utilizzati nella fase di riempimento).</param>
	Default Public ReadOnly Property GetValue(Index As Integer, iField As Integer) As Object
		Get
			Return _oValues(Index)(iField)
		End Get
	End Property

	''' <summary>
	''' Determina un elemento specifico dell'array.
	''' </summary>
	''' <param name="Index">Indice del recod sulla prima dimensione dell'array</param>
	''' <param name="sName">Nome del campo da recuperare</param>
	''' <remarks>Il nome va indicato senza delimitatori e l'array deve essere 
	''' stato riempito costruendolo attraverso un elenco di nomi.</remarks>
	Default Public ReadOnly Property GetValue(Index As Integer, sName As String) As Object
		Get
			' An unknown name gives -1 from IndexOf, so this access throws instead of returning
			' Nothing.
			Return _oValues(Index)(IndexOf(sName))
		End Get
	End Property


	''' <summary>
	''' Nome di un campo dell'array (in ordine di recupero)
	''' </summary>
	Public ReadOnly Property Name(iField As Integer) As String
		Get
			Return _sNames(iField)
		End Get
	End Property

	''' <remarks>Elenco dei nomi dei campi utilizzati per caricare l'array</remarks>
	Public ReadOnly Property Names() As String()
		Get
			' Returns the internal array itself, so changes made by the caller change the stored
			' names.
			Return _sNames
		End Get
	End Property

#End Region

End Class
End Namespace
