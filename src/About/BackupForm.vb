Imports Brarevia.NetData

Namespace About
Friend Class BackupForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Private fields"
    ' Connection variable
    Private WithEvents m_Connection As Connection
#End Region

#Region "Form events"

    ''' <summary>
    ''' This routine creates the backup file for the selected databases.
    ''' Creation date: (10.03.00 16:03:30)
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Try
            ' Valid database and path and file specified?
            If CmbDatabases.Text.Length = 0 Or TxtPath.Text.Length = 0 Then
                MsgBox(Localize.MessageEnterDatabasePath, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Text)
                Return
            End If
            ' Initialize controls
            Cursor.Current = Cursors.WaitCursor
            ' Disabling the form blocks input during the backup; the Finally block re-enables it
            ' even when DatabaseBackup throws.
            Me.Enabled = False
            LabPath.Visible = False

            Dim bolBackedUp As Boolean = m_Connection.DatabaseBackup(CmbDatabases.Text, TxtPath.Text)
            LabPath.Visible = True
            Me.Enabled = True
            Cursor.Current = Cursors.Default
            If bolBackedUp Then
                ' Save the backup path as the all backup path
                SaveSetting("BrareVia", m_Connection.DriverName, "Backup_Path", System.IO.Path.GetDirectoryName(TxtPath.Text))
                SaveSetting("BrareVia", m_Connection.DriverName, "Backup_AppendDateTime", CInt(ChkDateTime.Checked).ToString())

                ' Close the window when selected database is backed up
                Close()
            End If
        Catch ex As Exception
            DataShared.ShowError(ex)
        Finally
            LabPath.Visible = True
            Me.Enabled = True
        End Try
    End Sub


    ''' <summary>
    ''' Close the window without doing anything
    ''' Creation date: (10.03.00 17:23:01)
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Close()
    End Sub

    Private Sub BackupForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the connection so its events no longer reach this closed form.
        m_Connection = Nothing
    End Sub

    ''' <summary>
    ''' This method is activated when the user clicks on the search path button.  It
    ''' brings up a dialog box for the user to search the directories for the backup
    ''' path.
    ''' Creation date: (02.03.00 15:10:45)
    ''' </summary>
    Private Sub BtnPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPath.Click
        With SaveFileBackup

            .DefaultExt = "ndb"
            .Filter = "ndb files (*.ndb)|*.ndb"
            .FilterIndex = 1
            .Title = Me.Text

            If TxtPath.Text.Length > 0 Then
                .InitialDirectory = System.IO.Path.GetDirectoryName(TxtPath.Text)
                .FileName = System.IO.Path.GetFileName(TxtPath.Text)
            End If
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                TxtPath.Text = SaveFileBackup.FileName
            End If

        End With
    End Sub
#End Region

#Region "Public procedures"

    ''' <summary>
    ''' Must run before the form is shown, since the handlers below use m_Connection.
    ''' </summary>
    Public Sub PrepareForConnection(ByVal Connection As Connection, ByVal dbName As String, ByVal strPath As String)
        Dim arrNames(-1) As String
        Dim bolAppendDateTime As Boolean
        Dim i As Integer = 0
        Try
            m_Connection = Connection
            m_Connection.DialogAccepted = False

            LabPath.Text = Localize.DialogBackupDestinationPath
            ChkDateTime.Text = Localize.DialogBackupAppendDateTime
            BtnOK.Text = Localize.ButtonTextOK
            BtnCancel.Text = Localize.ButtonTextCancel

            ' Backup database?
            Dim bolAskBackup As Boolean = Not Val(GetSetting("BrareVia", m_Connection.DriverName, "Backup_Path", Nothing)) = 0
            ' The value is stored as CInt(Checked), so True reads back as "-1". A missing setting
            ' reads as an empty string, whose Val is 0 (False).
            bolAppendDateTime = Not Val(GetSetting("BrareVia", m_Connection.DriverName, "Backup_AppendDateTime", Nothing)) = 0

            ' Backup database prompt
            TxtPath.Text = GetDatabaseName(dbName, strPath, bolAppendDateTime)
            ' Changing Checked raises CheckedChanged, which rebuilds TxtPath; the flag set by the
            ' call above lets it strip the stamp first.
            ChkDateTime.Checked = bolAppendDateTime

            If m_Connection.Supports(SupportsEnum.DatabasesList) Then
                arrNames = m_Connection.DatabasesList()
                For i = 0 To arrNames.Length - 1
                    CmbDatabases.Items.Add(arrNames(i))
                    If arrNames(i).ToUpper = dbName.ToUpper Then
                        CmbDatabases.SelectedIndex = i
                    End If
                Next
            Else
                CmbDatabases.Items.Add(dbName)
                CmbDatabases.SelectedIndex = 0
            End If


            If CmbDatabases.Items.Count > 0 Then
                ' If dbName was not in the list, the first entry is selected; that raises
                ' SelectedIndexChanged, which rebuilds TxtPath from the combo text.
                If CmbDatabases.SelectedIndex = -1 Then CmbDatabases.SelectedIndex = 0
            End If
        Catch ex As Exception
            DataShared.ShowError(ex)
        End Try

    End Sub

    Private Sub ChkDateTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TxtPath.Text = GetDatabaseName(System.IO.Path.GetFileName(TxtPath.Text), TxtPath.Text, ChkDateTime.Checked)
    End Sub
    Private Sub ChkDateTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkDateTime.CheckedChanged
        TxtPath.Text = GetDatabaseName(System.IO.Path.GetFileName(TxtPath.Text), TxtPath.Text, ChkDateTime.Checked)
    End Sub
    Private Sub CmbDatabases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbDatabases.SelectedIndexChanged
        ' The selected database becomes the file name, and the current folder is kept.
        TxtPath.Text = GetDatabaseName(CmbDatabases.Text, TxtPath.Text, ChkDateTime.Checked)
    End Sub
#End Region

#Region "Private procedures"
    ''' <summary>
    ''' Builds "&lt;dir&gt;\&lt;name&gt;[_yyyymmdd_hhmm].ndb" in lower case. For example, name
    ''' "Sales" in "C:\Bak" at 9:05 gives "c:\bak\sales_yyyymmdd_0905.ndb". The static flag is kept
    ''' per form instance and records whether the previous call appended a stamp, so the old stamp
    ''' is only stripped when one was added.
    ''' </summary>
    Private Function GetDatabaseName(ByVal fileName As String, ByVal filePath As String, ByVal appendDateTime As Boolean) As String
        Static bolAppendedTimeLastTime As Boolean = False
        Dim strDestination As String = String.Empty
        Dim intDashPos As Integer = -1


        ' Get default backup and path
        If filePath.Length = 0 Then
            ' An empty path falls back to the saved backup folder for this driver, then to the
            ' executing directory.
            strDestination = GetSetting("BrareVia", m_Connection.DriverName, "Backup_Path", DataShared.GetExecutingDirectory())
        Else
            strDestination = System.IO.Path.GetDirectoryName(filePath)
        End If
        If Not strDestination.EndsWith("\") Then strDestination &= "\"

        ' Get filename
        If fileName.Length = 0 Then
            strDestination &= "BRAREVIA"
        Else
            strDestination &= System.IO.Path.GetFileNameWithoutExtension(fileName)
            If bolAppendedTimeLastTime Then                             ' We appended the time last time in the file name.
                ' Only a trailing "_yyyymmdd_hhmm" stamp is cut, so underscores in the folder or in
                ' the name itself are kept, and a newly chosen name without a stamp stays whole.
                intDashPos = If(System.Text.RegularExpressions.Regex.IsMatch(strDestination, "_\d{8}_\d{4}$"), strDestination.Length - 14, -1)            ' AND if there ARE time, then remove it before adding the time again.

                If intDashPos > -1 Then
                    strDestination = strDestination.Substring(0, intDashPos)
                End If
            End If
        End If

        ' Make date
        If appendDateTime Then
            strDestination &= "_"
            strDestination &= Format(Year(Now), "00")
            strDestination &= Format(Month(Now), "00")
            strDestination &= Format(DateAndTime.Day(Now), "00")
            strDestination &= "_"
            strDestination &= Format(Hour(Now), "00")
            strDestination &= Format(Minute(Now), "00")
        End If

        ' Make extension
        strDestination &= ".ndb"

        bolAppendedTimeLastTime = appendDateTime

        ' The whole path is lowercased, including the folder.
        Return strDestination.ToLower

    End Function
#End Region

End Class
End Namespace
