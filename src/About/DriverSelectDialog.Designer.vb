Imports System.ComponentModel

Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DriverSelectDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DriverSelectDialog))
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.LabDriver = New System.Windows.Forms.Label()
        Me.ChkUnicode = New System.Windows.Forms.CheckBox()
        Me.LstDrivers = New System.Windows.Forms.ListBox()
        Me.CmbType = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Image = CType(resources.GetObject("BtnCancel.Image"), System.Drawing.Image)
        Me.BtnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCancel.Location = New System.Drawing.Point(334, 41)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(100, 29)
        Me.BtnCancel.TabIndex = 2
        Me.BtnCancel.Text = "Отмена"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnOK
        '
        Me.BtnOK.Image = CType(resources.GetObject("BtnOK.Image"), System.Drawing.Image)
        Me.BtnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnOK.Location = New System.Drawing.Point(334, 6)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(100, 29)
        Me.BtnOK.TabIndex = 1
        Me.BtnOK.Text = "ОК"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'LabDriver
        '
        Me.LabDriver.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabDriver.Location = New System.Drawing.Point(7, 9)
        Me.LabDriver.Name = "LabDriver"
        Me.LabDriver.Size = New System.Drawing.Size(220, 21)
        Me.LabDriver.TabIndex = 13
        Me.LabDriver.Text = "старт"
        Me.LabDriver.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ChkUnicode
        '
        Me.ChkUnicode.AutoEllipsis = True
        Me.ChkUnicode.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkUnicode.Location = New System.Drawing.Point(334, 110)
        Me.ChkUnicode.Name = "ChkUnicode"
        Me.ChkUnicode.Size = New System.Drawing.Size(100, 50)
        Me.ChkUnicode.TabIndex = 3
        Me.ChkUnicode.Text = "Включить Unicode"
        Me.ChkUnicode.UseVisualStyleBackColor = True
        '
        'LstDrivers
        '
        Me.LstDrivers.FormattingEnabled = True
        Me.LstDrivers.IntegralHeight = False
        Me.LstDrivers.Location = New System.Drawing.Point(7, 36)
        Me.LstDrivers.Name = "LstDrivers"
        Me.LstDrivers.Size = New System.Drawing.Size(321, 124)
        Me.LstDrivers.Sorted = True
        Me.LstDrivers.TabIndex = 0
        '
        'CmbType
        '
        Me.CmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbType.FormattingEnabled = True
        Me.CmbType.IntegralHeight = False
        Me.CmbType.Location = New System.Drawing.Point(233, 9)
        Me.CmbType.Name = "CmbType"
        Me.CmbType.Size = New System.Drawing.Size(95, 21)
        Me.CmbType.TabIndex = 4
        '
        'DlgDriver
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(441, 169)
        Me.Controls.Add(Me.CmbType)
        Me.Controls.Add(Me.LstDrivers)
        Me.Controls.Add(Me.ChkUnicode)
        Me.Controls.Add(Me.LabDriver)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgDriver"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Выбор драйвера БД"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents LabDriver As System.Windows.Forms.Label
    Friend WithEvents ChkUnicode As System.Windows.Forms.CheckBox
    Friend WithEvents LstDrivers As System.Windows.Forms.ListBox
    Friend WithEvents CmbType As System.Windows.Forms.ComboBox

End Class
End Namespace
