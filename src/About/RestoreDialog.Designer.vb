Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestoreDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RestoreDialog))
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.LabPath = New System.Windows.Forms.Label()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.LabDatabase = New System.Windows.Forms.Label()
        Me.BtnPath = New System.Windows.Forms.Button()
        Me.OpenFileRestore = New System.Windows.Forms.OpenFileDialog()
        Me.CmbDatabases = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(10, 74)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(223, 20)
        Me.TxtPath.TabIndex = 1
        '
        'LabPath
        '
        Me.LabPath.BackColor = System.Drawing.SystemColors.Control
        Me.LabPath.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabPath.ForeColor = System.Drawing.SystemColors.InfoText
        Me.LabPath.Location = New System.Drawing.Point(10, 51)
        Me.LabPath.Name = "LabPath"
        Me.LabPath.Size = New System.Drawing.Size(255, 20)
        Me.LabPath.TabIndex = 14
        Me.LabPath.Text = "LabPath"
        Me.LabPath.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Image = CType(resources.GetObject("BtnCancel.Image"), System.Drawing.Image)
        Me.BtnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancel.Location = New System.Drawing.Point(140, 106)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(125, 29)
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnOK
        '
        Me.BtnOK.Image = CType(resources.GetObject("BtnOK.Image"), System.Drawing.Image)
        Me.BtnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnOK.Location = New System.Drawing.Point(9, 106)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(125, 29)
        Me.BtnOK.TabIndex = 3
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'LabDatabase
        '
        Me.LabDatabase.BackColor = System.Drawing.SystemColors.Control
        Me.LabDatabase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabDatabase.ForeColor = System.Drawing.SystemColors.InfoText
        Me.LabDatabase.Location = New System.Drawing.Point(9, 4)
        Me.LabDatabase.Name = "LabDatabase"
        Me.LabDatabase.Size = New System.Drawing.Size(256, 20)
        Me.LabDatabase.TabIndex = 13
        Me.LabDatabase.Text = "Databasse"
        Me.LabDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnPath
        '
        Me.BtnPath.Image = CType(resources.GetObject("BtnPath.Image"), System.Drawing.Image)
        Me.BtnPath.Location = New System.Drawing.Point(238, 74)
        Me.BtnPath.Name = "BtnPath"
        Me.BtnPath.Size = New System.Drawing.Size(27, 20)
        Me.BtnPath.TabIndex = 2
        Me.BtnPath.UseVisualStyleBackColor = True
        '
        'OpenFileRestore
        '
        Me.OpenFileRestore.Filter = "bak files (*.bak)|*.bak|All files (*.*)|*.*"
        Me.OpenFileRestore.Title = "Browse File"
        '
        'CmbDatabases
        '
        Me.CmbDatabases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDatabases.FormattingEnabled = True
        Me.CmbDatabases.Location = New System.Drawing.Point(9, 27)
        Me.CmbDatabases.Name = "CmbDatabases"
        Me.CmbDatabases.Size = New System.Drawing.Size(256, 21)
        Me.CmbDatabases.Sorted = True
        Me.CmbDatabases.TabIndex = 0
        '
        'FrmDBRestore
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(276, 144)
        Me.Controls.Add(Me.CmbDatabases)
        Me.Controls.Add(Me.BtnPath)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.LabPath)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.LabDatabase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDBRestore"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Restore Database"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents LabPath As System.Windows.Forms.Label
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents LabDatabase As System.Windows.Forms.Label
    Friend WithEvents BtnPath As System.Windows.Forms.Button
    Friend WithEvents OpenFileRestore As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CmbDatabases As System.Windows.Forms.ComboBox
End Class
End Namespace
