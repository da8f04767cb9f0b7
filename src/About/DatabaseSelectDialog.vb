Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace About
Friend Class DatabaseSelectDialog

#Region " Windows Form Designer generated code "

    '	Required for Windows Form Designer support

    Sub New()
        MyBase.New()

        ' initialize
        _initialDatabase = String.Empty

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Form Variables "

    ''' <summary>
    ''' This is set only by LoadDatabases, which must run before the dialog is shown.
    ''' </summary>
    Private oConnection As Brarevia.NetData.Connection

    '   database to preselect
    Friend _initialDatabase As String

#End Region

#Region " Form Methods "

    ' get the database list for this connection
    Public Function LoadDatabases(ByVal oCon As Brarevia.NetData.Connection) As Boolean

        LoadDatabases = False
        Dim asDatabaseNames(-1) As String
        Try
            ' initialize
            LoadDatabases = False

            'Save the connection locally
            oConnection = oCon
            ' This starts out False on every load, so cancelling, closing or a load error all
            ' leave the connection unchosen. Only the OK button sets it to True.
            oConnection.DialogAccepted = False

            ' load the localized text at run time
            Me.Text = Brarevia.NetData.Localize.DialogDatabasesText

            LabDatabase.Text = Brarevia.NetData.Localize.DialogDatabaseSelect
            Me.BtnOK.Text = Brarevia.NetData.Localize.ButtonTextOK
            Me.BtnCancel.Text = Brarevia.NetData.Localize.ButtonTextCancel

            ' show the hour glass
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            'Get the database list in an array of strings
            asDatabaseNames = oConnection.DatabasesList()

            ' populate the combobox list of databases
            Me.cmbDatabases.BeginUpdate()
            Me.cmbDatabases.Items.Clear()
            For iLoop As Integer = 0 To asDatabaseNames.Length - 1 Step 1
                Me.cmbDatabases.Items.Add(asDatabaseNames(iLoop))
            Next
            Me.cmbDatabases.EndUpdate()
            Select Case CmbDatabases.Items.Count
                Case Is > 0
                    ' load current database
                    If _initialDatabase.Length > 0 Then
                        ' FindString matches the start of an item, ignoring case, and returns -1
                        ' when nothing matches, which leaves no selection. Because the list is
                        ' sorted, the first name beginning with the initial database is picked.
                        CmbDatabases.SelectedIndex = cmbDatabases.FindString(_initialDatabase)
                    End If
            End Select


            ' restore the default cursor
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Return True

        Catch ex As Exception
            Brarevia.NetData.DataShared.ShowError(ex)
        Finally
            ' This runs on every exit, so the combo box repaints even if filling it throws.
            cmbDatabases.EndUpdate()
        End Try
        Return LoadDatabases

    End Function

    ' handles closing the form
    Private Sub Database_FormClosed(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                                    Handles MyBase.FormClosed
        ' Clean up
        oConnection = Nothing
    End Sub

    ' handles clearing the database selection
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ' handles setting the database selection
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Try

            ' must have a selection
            If cmbDatabases.SelectedIndex = -1 Then
                MsgBox(Brarevia.NetData.Localize.DialogDatabaseSelect, MsgBoxStyle.Exclamation)
                cmbDatabases.Focus()
                Return
            End If


            ' DialogAccepted is set last, so if Close or the rename throws, it stays False and the
            ' dialog stays open.
            With oConnection
                ' close current connection
                .Close()
                ' save the selected database name
                .DatabaseName = cmbDatabases.Text
                ' mark selected connection
                ' this will be used when the connection dialog closes
                ' so we know to load [selected connection name and database name]
                .DialogAccepted = True
            End With
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            Brarevia.NetData.DataShared.ShowError(ex)
        End Try

    End Sub

#End Region

End Class
End Namespace
