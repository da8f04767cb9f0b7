Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container
		Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(ConnectionDialog))
		Me.LabDataSource = New System.Windows.Forms.Label
		Me.cmbDataSource = New System.Windows.Forms.ComboBox
		Me.txtDatabaseName = New System.Windows.Forms.TextBox
		Me.LabDatabaseName = New System.Windows.Forms.Label
		Me.txtUserName = New System.Windows.Forms.TextBox
		Me.LabUserName = New System.Windows.Forms.Label
		Me.txtUserPassword = New System.Windows.Forms.TextBox
		Me.LabUserPassword = New System.Windows.Forms.Label
		Me.BtnBrowseSystem = New System.Windows.Forms.Button
		Me.txtSystemDatabase = New System.Windows.Forms.TextBox
		Me.LabSystemDatabase = New System.Windows.Forms.Label
		Me.ChkOSAuthentication = New System.Windows.Forms.CheckBox
		Me.DialogOpenDb = New System.Windows.Forms.OpenFileDialog
		Me.BtnCancel = New System.Windows.Forms.Button
		Me.BtnOK = New System.Windows.Forms.Button
		Me.BtnBrowseDatabase = New System.Windows.Forms.Button
		Me.DialogOpenSystemDb = New System.Windows.Forms.OpenFileDialog
		Me.DialogCreateDb = New System.Windows.Forms.SaveFileDialog
		Me.ToolTipCtr = New System.Windows.Forms.ToolTip(Me.components)
		Me.GrpConnection = New System.Windows.Forms.GroupBox
		Me.TxtDatabasePassword = New System.Windows.Forms.TextBox
		Me.GrpLogin = New System.Windows.Forms.GroupBox
		Me.LabOpenMode = New System.Windows.Forms.Label
		Me.cmbOpenMode = New System.Windows.Forms.ComboBox
		Me.GrpConnection.SuspendLayout()
		Me.GrpLogin.SuspendLayout()
		Me.SuspendLayout()
		'
		'LabDataSource
		'
		Me.LabDataSource.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LabDataSource.Location = New System.Drawing.Point(8, 16)
		Me.LabDataSource.Name = "LabDataSource"
		Me.LabDataSource.Size = New System.Drawing.Size(110, 20)
		Me.LabDataSource.TabIndex = 0
		Me.LabDataSource.Text = "Server DNS:"
		Me.LabDataSource.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'cmbDataSource
		'
		Me.cmbDataSource.Location = New System.Drawing.Point(124, 16)
		Me.cmbDataSource.Name = "cmbDataSource"
		Me.cmbDataSource.Size = New System.Drawing.Size(292, 21)
		Me.cmbDataSource.Sorted = True
		Me.cmbDataSource.TabIndex = 1
		'
		'txtDatabaseName
		'
		Me.txtDatabaseName.Location = New System.Drawing.Point(124, 42)
		Me.txtDatabaseName.Name = "txtDatabaseName"
		Me.txtDatabaseName.Size = New System.Drawing.Size(260, 20)
		Me.txtDatabaseName.TabIndex = 3
		'
		'LabDatabaseName
		'
		Me.LabDatabaseName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LabDatabaseName.Location = New System.Drawing.Point(8, 42)
		Me.LabDatabaseName.Name = "LabDatabaseName"
		Me.LabDatabaseName.Size = New System.Drawing.Size(110, 20)
		Me.LabDatabaseName.TabIndex = 2
		Me.LabDatabaseName.Text = "Database name:"
		Me.LabDatabaseName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'txtUserName
		'
		Me.txtUserName.Location = New System.Drawing.Point(124, 18)
		Me.txtUserName.Name = "txtUserName"
		Me.txtUserName.Size = New System.Drawing.Size(148, 20)
		Me.txtUserName.TabIndex = 1
		'
		'LabUserName
		'
		Me.LabUserName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LabUserName.Location = New System.Drawing.Point(8, 18)
		Me.LabUserName.Name = "LabUserName"
		Me.LabUserName.Size = New System.Drawing.Size(110, 20)
		Me.LabUserName.TabIndex = 0
		Me.LabUserName.Text = "User name:"
		Me.LabUserName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'txtUserPassword
		'
		Me.txtUserPassword.Location = New System.Drawing.Point(124, 46)
		Me.txtUserPassword.Name = "txtUserPassword"
		Me.txtUserPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtUserPassword.Size = New System.Drawing.Size(148, 20)
		Me.txtUserPassword.TabIndex = 3
		Me.txtUserPassword.UseSystemPasswordChar = True
		'
		'LabUserPassword
		'
		Me.LabUserPassword.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LabUserPassword.Location = New System.Drawing.Point(8, 46)
		Me.LabUserPassword.Name = "LabUserPassword"
		Me.LabUserPassword.Size = New System.Drawing.Size(110, 20)
		Me.LabUserPassword.TabIndex = 2
		Me.LabUserPassword.Text = "Password:"
		Me.LabUserPassword.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'BtnBrowseSystem
		'
		Me.BtnBrowseSystem.Image = CType(resources.GetObject("BtnBrowseSystem.Image"), System.Drawing.Image)
		Me.BtnBrowseSystem.Location = New System.Drawing.Point(389, 68)
		Me.BtnBrowseSystem.Name = "BtnBrowseSystem"
		Me.BtnBrowseSystem.Size = New System.Drawing.Size(27, 20)
		Me.BtnBrowseSystem.TabIndex = 7
		Me.ToolTipCtr.SetToolTip(Me.BtnBrowseSystem, "Browse System Database")
		Me.BtnBrowseSystem.UseVisualStyleBackColor = True
		'
		'txtSystemDatabase
		'
		Me.txtSystemDatabase.Location = New System.Drawing.Point(124, 68)
		Me.txtSystemDatabase.Name = "txtSystemDatabase"
		Me.txtSystemDatabase.Size = New System.Drawing.Size(260, 20)
		Me.txtSystemDatabase.TabIndex = 6
		'
		'LabSystemDatabase
		'
		Me.LabSystemDatabase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LabSystemDatabase.Location = New System.Drawing.Point(8, 68)
		Me.LabSystemDatabase.Name = "LabSystemDatabase"
		Me.LabSystemDatabase.Size = New System.Drawing.Size(110, 20)
		Me.LabSystemDatabase.TabIndex = 5
		Me.LabSystemDatabase.Text = "System database:"
		Me.LabSystemDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'ChkOSAuthentication
		'
		Me.ChkOSAuthentication.Location = New System.Drawing.Point(6, 74)
		Me.ChkOSAuthentication.Name = "ChkOSAuthentication"
		Me.ChkOSAuthentication.Size = New System.Drawing.Size(140, 21)
		Me.ChkOSAuthentication.TabIndex = 6
		Me.ChkOSAuthentication.Text = "OS Authentication"
		Me.ChkOSAuthentication.UseVisualStyleBackColor = True
		'
		'DialogOpenDb
		'
		Me.DialogOpenDb.DefaultExt = ""
		Me.DialogOpenDb.Title = "Open Database"
		'
		'BtnCancel
		'
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.Image = CType(resources.GetObject("BtnCancel.Image"), System.Drawing.Image)
		Me.BtnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.BtnCancel.Location = New System.Drawing.Point(224, 218)
		Me.BtnCancel.Name = "BtnCancel"
		Me.BtnCancel.Size = New System.Drawing.Size(208, 29)
		Me.BtnCancel.TabIndex = 3
		Me.BtnCancel.Text = "Cancel"
		Me.BtnCancel.UseVisualStyleBackColor = True
		'
		'BtnOK
		'
		Me.BtnOK.Image = CType(resources.GetObject("BtnOK.Image"), System.Drawing.Image)
		Me.BtnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.BtnOK.Location = New System.Drawing.Point(8, 218)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.Size = New System.Drawing.Size(208, 29)
		Me.BtnOK.TabIndex = 2
		Me.BtnOK.Text = "OK"
		Me.BtnOK.UseVisualStyleBackColor = True
		'
		'BtnBrowseDatabase
		'
		Me.BtnBrowseDatabase.Image = CType(resources.GetObject("BtnBrowseDatabase.Image"), System.Drawing.Image)
		Me.BtnBrowseDatabase.Location = New System.Drawing.Point(389, 42)
		Me.BtnBrowseDatabase.Name = "BtnBrowseDatabase"
		Me.BtnBrowseDatabase.Size = New System.Drawing.Size(27, 20)
		Me.BtnBrowseDatabase.TabIndex = 4
		Me.ToolTipCtr.SetToolTip(Me.BtnBrowseDatabase, "Browse Database")
		Me.BtnBrowseDatabase.UseVisualStyleBackColor = True
		'
		'DialogOpenSystemDb
		'
		Me.DialogOpenSystemDb.DefaultExt = "mdb"
		Me.DialogOpenSystemDb.Filter = "Data Files (*.mdb)|*.mdb|Data Files (*.mda)|*.mda"
		Me.DialogOpenSystemDb.Title = "Please, select the database name to open"
		'
		'DialogCreateDb
		'
		Me.DialogCreateDb.Title = "Please, specify the database name to create"
		'
		'GrpConnection
		'
		Me.GrpConnection.Controls.Add(Me.TxtDatabasePassword)
		Me.GrpConnection.Controls.Add(Me.LabDataSource)
		Me.GrpConnection.Controls.Add(Me.cmbDataSource)
		Me.GrpConnection.Controls.Add(Me.LabDatabaseName)
		Me.GrpConnection.Controls.Add(Me.txtDatabaseName)
		Me.GrpConnection.Controls.Add(Me.BtnBrowseDatabase)
		Me.GrpConnection.Controls.Add(Me.BtnBrowseSystem)
		Me.GrpConnection.Controls.Add(Me.LabSystemDatabase)
		Me.GrpConnection.Controls.Add(Me.txtSystemDatabase)
		Me.GrpConnection.Location = New System.Drawing.Point(8, 8)
		Me.GrpConnection.Name = "GrpConnection"
		Me.GrpConnection.Size = New System.Drawing.Size(424, 93)
		Me.GrpConnection.TabIndex = 0
		Me.GrpConnection.TabStop = False
		Me.GrpConnection.Text = "Connection"
		'
		'TxtDatabasePassword
		'
		Me.TxtDatabasePassword.Enabled = False
		Me.TxtDatabasePassword.Location = New System.Drawing.Point(124, 94)
		Me.TxtDatabasePassword.Name = "TxtDatabasePassword"
		Me.TxtDatabasePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.TxtDatabasePassword.Size = New System.Drawing.Size(292, 20)
		Me.TxtDatabasePassword.TabIndex = 8
		Me.TxtDatabasePassword.UseSystemPasswordChar = True
		Me.TxtDatabasePassword.Visible = False
		'
		'GrpLogin
		'
		Me.GrpLogin.Controls.Add(Me.LabOpenMode)
		Me.GrpLogin.Controls.Add(Me.cmbOpenMode)
		Me.GrpLogin.Controls.Add(Me.ChkOSAuthentication)
		Me.GrpLogin.Controls.Add(Me.LabUserName)
		Me.GrpLogin.Controls.Add(Me.txtUserName)
		Me.GrpLogin.Controls.Add(Me.LabUserPassword)
		Me.GrpLogin.Controls.Add(Me.txtUserPassword)
		Me.GrpLogin.Location = New System.Drawing.Point(8, 107)
		Me.GrpLogin.Name = "GrpLogin"
		Me.GrpLogin.Size = New System.Drawing.Size(424, 100)
		Me.GrpLogin.TabIndex = 1
		Me.GrpLogin.TabStop = False
		Me.GrpLogin.Text = "Login"
		'
		'LabOpenMode
		'
		Me.LabOpenMode.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LabOpenMode.Location = New System.Drawing.Point(278, 18)
		Me.LabOpenMode.Name = "LabOpenMode"
		Me.LabOpenMode.Size = New System.Drawing.Size(138, 20)
		Me.LabOpenMode.TabIndex = 4
		Me.LabOpenMode.Text = "Open Mode"
		Me.LabOpenMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'cmbOpenMode
		'
		Me.cmbOpenMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbOpenMode.Location = New System.Drawing.Point(278, 46)
		Me.cmbOpenMode.Name = "cmbOpenMode"
		Me.cmbOpenMode.Size = New System.Drawing.Size(138, 21)
		Me.cmbOpenMode.TabIndex = 5
		'
		'DialogConnect
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.BtnCancel
		Me.ClientSize = New System.Drawing.Size(443, 257)
		Me.Controls.Add(Me.GrpLogin)
		Me.Controls.Add(Me.GrpConnection)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.BtnOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DialogConnect"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Database connection"
		Me.GrpConnection.ResumeLayout(False)
		Me.GrpConnection.PerformLayout()
		Me.GrpLogin.ResumeLayout(False)
		Me.GrpLogin.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents LabDataSource As System.Windows.Forms.Label
    Friend WithEvents cmbDataSource As System.Windows.Forms.ComboBox
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents LabDatabaseName As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents LabUserName As System.Windows.Forms.Label
    Friend WithEvents txtUserPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabUserPassword As System.Windows.Forms.Label
    Friend WithEvents BtnBrowseDatabase As System.Windows.Forms.Button
    Friend WithEvents BtnBrowseSystem As System.Windows.Forms.Button
    Friend WithEvents txtSystemDatabase As System.Windows.Forms.TextBox
    Friend WithEvents LabSystemDatabase As System.Windows.Forms.Label
    Friend WithEvents ChkOSAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents DialogOpenDb As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DialogOpenSystemDb As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DialogCreateDb As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolTipCtr As System.Windows.Forms.ToolTip
    Friend WithEvents GrpConnection As System.Windows.Forms.GroupBox
    Friend WithEvents GrpLogin As System.Windows.Forms.GroupBox
	Friend WithEvents TxtDatabasePassword As System.Windows.Forms.TextBox
	Friend WithEvents LabOpenMode As System.Windows.Forms.Label
    Friend WithEvents cmbOpenMode As System.Windows.Forms.ComboBox
End Class
End Namespace
