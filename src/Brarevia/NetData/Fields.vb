Namespace Brarevia.NetData
''' <summary>
''' This class represents the Collection of objects in the Brarevia.NetData.Field Class 
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Fields

    Private _Fields As New List(Of Field)
    Private _FieldsHash As New Dictionary(Of String, Integer)
    Private _ReadOnly As Boolean = False

    Public Sub New()

    End Sub

    Friend Sub New(ByVal bReadOnly As Boolean)
        _ReadOnly = bReadOnly
    End Sub


    ''' <summary>
    ''' Return true if the collection contains a Field object with the specified name
    ''' </summary>
    ''' <param name="Name">The name of the field</param>
    ''' <returns>true or false</returns>
    ''' <remarks></remarks>
    Public Function Exist(ByVal Name As String) As Boolean
        Exist = _FieldsHash.ContainsKey(Name.ToUpper)
    End Function

    ''' <summary>
    ''' Gets the Enumarator for the Collection
    ''' </summary>
    ''' <returns>System.Collections.IEnumerator</returns>
    ''' <remarks></remarks>
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return _Fields.GetEnumerator
    End Function

    Friend Function JoinFieldNames() As String

        JoinFieldNames = String.Empty
        For i As Integer = 0 To _Fields.Count - 1
            JoinFieldNames &= _Fields.Item(i).Name
            If i < _Fields.Count - 1 Then
                JoinFieldNames &= ","
            End If
        Next

    End Function

    Public Function HasValues() As Boolean

        For Each f As Field In _Fields
            If f.AutoIncrement Then Continue For
            If f.ReadOnly Then Continue For
            If f.HasValue() Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Returns the index of Field object as listed in the Fields collection
    ''' </summary>
    ''' <param name="Name">The field name to found</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IndexOf(ByVal Name As String) As Integer
        Return _FieldsHash.Item(Name.ToUpper)
    End Function

    ''' <summary>
    ''' Add a new Field object to the Fields Collection
    ''' </summary>
    ''' <param name="oField">The Field instance to add</param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal oField As Field)

        Dim i As Integer = _Fields.Count

        oField.SetIndex(i)
        Dim sName As String = oField.Name
        If sName.Length = 0 Then
            sName = "f" & i.ToString
            oField.SetName(sName)
        End If
        If Exist(sName) Then Throw New Exception("Duplicate Column Name:" & sName & ")")

        oField.SetReadOnly(_ReadOnly)

        _Fields.Add(oField)
        _FieldsHash.Add(sName.ToUpper, i)

    End Sub

    ''' <summary>
    ''' Remove all Field object from Fields object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        If _ReadOnly Then Throw New Exception("Collection readonly...")
        _Fields.Clear()
        _FieldsHash.Clear()
    End Sub

    ''' <summary>
    ''' Populates all Field objects given an Recordset object
    ''' with a Valid Open Data from a SELECT Statement or a Stored Procedure
    ''' </summary>
    ''' <param name="oRecordset">a valid open Recordset object</param>
    ''' <remarks></remarks>
    Public Sub CopyFrom(ByVal oRecordset As Recordset)

        For i As Integer = 0 To oRecordset.FieldsCount() - 1
            Dim sFieldName As String = oRecordset.FieldName(i)
            If _FieldsHash.ContainsKey(sFieldName.ToUpper) Then
                Me(sFieldName).Value = oRecordset.GetValue(i)
            End If
        Next

    End Sub

    ''' <summary>
    ''' removes the Field object at the specified index in the collection
    ''' </summary>
    ''' <param name="Index">an integer value</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal Index As Integer)
        If _ReadOnly Then Throw New Exception("Collection readonly...")
        _Fields.RemoveAt(Index)
        GenerateHashList()
    End Sub

    ''' <summary>
    ''' removes the Field object at the specified field name in the collection
    ''' </summary>
    ''' <param name="Name">the filed name</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal Name As String)

        If _ReadOnly Then Throw New Exception("Collection readonly...")
        _Fields.RemoveAt(_FieldsHash.Item(Name.ToUpper))
        GenerateHashList()
    End Sub

    ''' <summary>
    ''' generates the collection hash table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GenerateHashList()
        _FieldsHash.Clear()
        For i As Integer = 0 To _Fields.Count - 1
            _Fields.Item(i).SetIndex(i)
            _FieldsHash.Add(_Fields.Item(i).Name.ToUpper, i)
        Next
    End Sub

    ''' <summary>
    ''' Return the field count
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            Return _Fields.Count
        End Get
    End Property

    ''' <summary>
    ''' Return the Field object at the specified Index in the collectin
    ''' </summary>
    ''' <value></value>
    ''' <returns>a Field object reference</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Field
        Get
            Return _Fields.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Return the Field object at the specified Name in the collectin
    ''' </summary>
    ''' <value></value>
    ''' <returns>a Field object reference</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal Name As String) As Field
        Get
            Dim sN As String = Name.ToUpper
            If _FieldsHash.ContainsKey(sN) = False Then Throw New System.IndexOutOfRangeException("No column named '" & Name)
            Return _Fields.Item(_FieldsHash.Item(sN))
        End Get
    End Property

    ''' <summary>
    ''' Return a boolean value. If True the Fields collection is a copy from a recordset and, therefore,
    ''' can't be editable (No addition or removal)
    ''' </summary>
    ''' <value></value>
    ''' <returns>true or false</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
    End Property


End Class
End Namespace
