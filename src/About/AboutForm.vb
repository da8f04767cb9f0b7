' About dialog. On load it shows the assembly version, the web and mail labels hand a link to the
' shell and then close the form, and OK simply closes it.
Imports System.Reflection
Namespace About
Friend Class AboutForm

    Private Sub ButOK_Click(sender As System.Object, e As System.EventArgs) Handles ButOK.Click
        Me.Close()
    End Sub

#Region "Form_Load"

    Private Sub AboutForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        LabVersion.Text = "Versione " & GetLocAssemblyVersion()
    End Sub

    Private Function GetLocAssemblyVersion() As String
        Try
            Return Assembly.GetExecutingAssembly.GetName().Version.ToString()
        Catch
            Return "1.0.0.0"
        End Try
    End Function
#End Region

#Region "Label Web Click"
    Private Sub LabWeb_Click(sender As System.Object, e As System.EventArgs) Handles LabWeb.Click
        StartAPP("http://www.timeapp.example")
        Me.Close()
    End Sub
#End Region

#Region "Label Mail Click"
    Private Sub LabMail_Click(sender As System.Object, e As System.EventArgs) Handles LabMail.Click
        ' The label's own text becomes the mailto address, so editing that label changes the
        ' recipient.
        StartAPP("mailto:" & LabMail.Text)
        Me.Close()
    End Sub
#End Region

    Private Sub StartAPP(ByVal ProcessFileName As String)
        Dim Process As System.Diagnostics.Process = Nothing
        Try
            Process = New System.Diagnostics.Process
            Process.StartInfo.FileName = ProcessFileName
            Process.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
            ' Shell execution lets the system pick the handler for a web or mailto link instead of
            ' treating it as an executable path.
            Process.StartInfo.UseShellExecute = True
            Process.Start()
        Catch
        Finally
            ' Failures from Start are swallowed, so the dialog closes silently; Dispose frees only
            ' the Process object, not the launched program.
            If Not Process Is Nothing Then
                Process.Dispose()
                Process = Nothing
            End If
        End Try
    End Sub

    Private Sub PicIco_Click(sender As System.Object, e As System.EventArgs) Handles PicIco.Click
    End Sub

    Private Sub LabMessage_Click(sender As System.Object, e As System.EventArgs) Handles LabMessage.Click
    End Sub

    Private Sub LabVersion_Click(sender As System.Object, e As System.EventArgs) Handles LabVersion.Click
    End Sub

    Private Sub LabProduct_Click(sender As System.Object, e As System.EventArgs) Handles LabProduct.Click

    End Sub
End Class
End Namespace
