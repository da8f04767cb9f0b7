' A dialog for choosing a database and a backup file, which then asks a connection to restore that
' database from the file. LoadDatabases must run before the buttons are used, because it stores
' the connection that the OK and browse handlers read. Closing the form drops that reference.
' LoadDatabases and the OK handler catch their errors and show them with DataShared.ShowError
' rather than passing them on.
Imports System.IO
Imports Brarevia.NetData

Namespace About
Partial Friend Class RestoreDialog

    Private WithEvents m_Connection As Brarevia.NetData.Connection

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

    Public Sub LoadDatabases(ByVal Connection As Brarevia.NetData.Connection, ByVal DatabaseSource As String, ByVal DatabaseSuggestDest As String)
        Dim Databases() As String = {}
        Dim i As Integer = 0
        Try
            m_Connection = Connection
            With m_Connection
                ' DialogAccepted is cleared every time the dialog is loaded.
                .DialogAccepted = False
                LabPath.Text = Localize.DialogRestoreSourcePath
                BtnOK.Text = Localize.ButtonTextOK
                BtnCancel.Text = Localize.ButtonTextCancel
                TxtPath.Text = DatabaseSuggestDest
                ' If the driver can list databases, every name is added, and the one that matches
                ' DatabaseSource ignoring case is selected; e.g. source "sales" selects "SALES",
                ' and with no match nothing is selected. Otherwise the source name is added and
                ' index 0 is selected.
                If .Supports(SupportsEnum.DatabasesList) = True Then
                    Databases = .DatabasesList
                    For i = 0 To Databases.Length - 1
                        CmbDatabases.Items.Add(Databases(i))
                        If Databases(i).ToUpper = DatabaseSource.ToUpper Then
                            CmbDatabases.SelectedIndex = i
                        End If
                    Next
                Else
                    i = CmbDatabases.Items.Add(DatabaseSource)
                    CmbDatabases.SelectedIndex = 0
                End If
            End With
        Catch ex As Exception
            DataShared.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Try
            ' The check reads the combo's Text, so a typed database name that is not in the list
            ' is also accepted.
            If CmbDatabases.Text.Length = 0 Or TxtPath.Text.Length = 0 Then
                MsgBox(Localize.MessageEnterDatabasePath, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If
            Cursor.Current = Cursors.WaitCursor
            ' The form is disabled and the label hidden while the restore call blocks; the Finally
            ' block restores both even if the call throws.
            Me.Enabled = False
            LabPath.Visible = False
            Dim Restored As Boolean = m_Connection.DatabaseRestore(CmbDatabases.Text, TxtPath.Text)
            LabPath.Visible = True
            Me.Enabled = True
            Cursor.Current = Cursors.Default
            ' If DatabaseRestore returns False, the dialog stays open so the user can change the
            ' inputs and retry.
            If Restored = True Then
                Close()
            End If
        Catch ex As Exception
            DataShared.ShowError(ex)
        Finally
            LabPath.Visible = True
            Me.Enabled = True
        End Try
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Close()
    End Sub

    Private Sub FrmDBRestor_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Setting the WithEvents field to Nothing detaches any handlers bound to the connection's
        ' events.
        m_Connection = Nothing
    End Sub

    Private Sub BtnPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPath.Click
        With OpenFileRestore
            .DefaultExt = "*.bak"
            .Filter = "bak files (*.bak)|*.bak|All files (*.*)|*.*"
            .FilterIndex = 1
            .Title = Me.Text
            ' With a path already typed, the picker opens in that file's folder with the file
            ' preselected. Otherwise it uses the last backup path saved per driver in the
            ' application's settings, or the directory returned by
            ' DataShared.GetExecutingDirectory if none is saved.
            If TxtPath.Text.Length > 0 Then
                .InitialDirectory = Path.GetDirectoryName(TxtPath.Text)
                .FileName = Path.GetFileName(TxtPath.Text)
            Else
                .InitialDirectory = GetSetting(My.Application.Info.AssemblyName, m_Connection.DriverName, DataShared.KeyLastPathBackup, DataShared.GetExecutingDirectory())
            End If
            If .ShowDialog(Me) = DialogResult.OK Then
                TxtPath.Text = OpenFileRestore.FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Turns the current path into a prefix for a new file name; e.g. C:\bak\db.bak becomes
    ''' C:\bak\db-, and a bare db.bak, whose directory part is empty, becomes db-.
    ''' </summary>
    Private Sub SuggestFileName()
        If TxtPath.Text.Length > 0 Then
            Dim cValue As String = Path.GetDirectoryName(TxtPath.Text)
            If cValue.Length > 0 AndAlso cValue.EndsWith("\") = False Then
                cValue &= "\"
            End If
            cValue &= Path.GetFileNameWithoutExtension(TxtPath.Text)
            cValue &= "-"
            TxtPath.Text = cValue
        End If
    End Sub

    Private Sub BtnSuggestFile_Click(sender As Object, e As EventArgs)
        SuggestFileName()
    End Sub
End Class
End Namespace
