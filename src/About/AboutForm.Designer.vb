Namespace About
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.PicIco = New System.Windows.Forms.PictureBox()
        Me.LabProduct = New System.Windows.Forms.Label()
        Me.LabVersion = New System.Windows.Forms.Label()
        Me.ButOK = New System.Windows.Forms.Button()
        Me.LabMessage = New System.Windows.Forms.Label()
        Me.LabMail = New System.Windows.Forms.Label()
        Me.LabWeb = New System.Windows.Forms.Label()
        CType(Me.PicIco, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PicIco
        '
        Me.PicIco.Image = CType(resources.GetObject("PicIco.Image"), System.Drawing.Image)
        Me.PicIco.Location = New System.Drawing.Point(14, 14)
        Me.PicIco.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PicIco.Name = "PicIco"
        Me.PicIco.Size = New System.Drawing.Size(37, 37)
        Me.PicIco.TabIndex = 0
        Me.PicIco.TabStop = False
        '
        'LabProduct
        '
        Me.LabProduct.AutoSize = True
        Me.LabProduct.BackColor = System.Drawing.Color.Transparent
        Me.LabProduct.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.LabProduct.ForeColor = System.Drawing.Color.White
        Me.LabProduct.Location = New System.Drawing.Point(64, 14)
        Me.LabProduct.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabProduct.Name = "LabProduct"
        Me.LabProduct.Size = New System.Drawing.Size(224, 21)
        Me.LabProduct.TabIndex = 0
        Me.LabProduct.Text = "SOFTCLOCK Enterprise"
        '
        'LabVersion
        '
        Me.LabVersion.AutoSize = True
        Me.LabVersion.BackColor = System.Drawing.Color.Transparent
        Me.LabVersion.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.LabVersion.ForeColor = System.Drawing.Color.White
        Me.LabVersion.Location = New System.Drawing.Point(63, 105)
        Me.LabVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabVersion.Name = "LabVersion"
        Me.LabVersion.Size = New System.Drawing.Size(124, 13)
        Me.LabVersion.TabIndex = 3
        Me.LabVersion.Text = "Copyright © 1988 - 2018"
        '
        'ButOK
        '
        Me.ButOK.BackColor = System.Drawing.Color.Transparent
        Me.ButOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButOK.ForeColor = System.Drawing.Color.White
        Me.ButOK.Location = New System.Drawing.Point(262, 165)
        Me.ButOK.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ButOK.Name = "ButOK"
        Me.ButOK.Size = New System.Drawing.Size(131, 32)
        Me.ButOK.TabIndex = 5
        Me.ButOK.Text = "OK"
        Me.ButOK.UseVisualStyleBackColor = False
        '
        'LabMessage
        '
        Me.LabMessage.AutoSize = True
        Me.LabMessage.BackColor = System.Drawing.Color.Transparent
        Me.LabMessage.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.LabMessage.ForeColor = System.Drawing.Color.Yellow
        Me.LabMessage.Location = New System.Drawing.Point(63, 133)
        Me.LabMessage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabMessage.Name = "LabMessage"
        Me.LabMessage.Size = New System.Drawing.Size(197, 13)
        Me.LabMessage.TabIndex = 4
        Me.LabMessage.Text = "Versione dimostrativa funzionante 10 gg"
        '
        'LabMail
        '
        Me.LabMail.AutoSize = True
        Me.LabMail.BackColor = System.Drawing.Color.Transparent
        Me.LabMail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabMail.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.LabMail.ForeColor = System.Drawing.Color.Cyan
        Me.LabMail.Location = New System.Drawing.Point(64, 77)
        Me.LabMail.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabMail.Name = "LabMail"
        Me.LabMail.Size = New System.Drawing.Size(153, 13)
        Me.LabMail.TabIndex = 2
        Me.LabMail.Text = "info@timeapp.example"
        '
        'LabWeb
        '
        Me.LabWeb.AutoSize = True
        Me.LabWeb.BackColor = System.Drawing.Color.Transparent
        Me.LabWeb.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabWeb.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.LabWeb.ForeColor = System.Drawing.Color.Cyan
        Me.LabWeb.Location = New System.Drawing.Point(64, 50)
        Me.LabWeb.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabWeb.Name = "LabWeb"
        Me.LabWeb.Size = New System.Drawing.Size(182, 13)
        Me.LabWeb.TabIndex = 1
        Me.LabWeb.Text = "http://www.timeapp.example"
        '
        'AboutForm
        '
        Me.AcceptButton = Me.ButOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(404, 211)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabMail)
        Me.Controls.Add(Me.LabWeb)
        Me.Controls.Add(Me.LabMessage)
        Me.Controls.Add(Me.ButOK)
        Me.Controls.Add(Me.LabVersion)
        Me.Controls.Add(Me.LabProduct)
        Me.Controls.Add(Me.PicIco)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutApp"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.PicIco, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PicIco As System.Windows.Forms.PictureBox
    Friend WithEvents LabProduct As System.Windows.Forms.Label
    Friend WithEvents LabVersion As System.Windows.Forms.Label
    Friend WithEvents ButOK As System.Windows.Forms.Button
    Friend WithEvents LabMessage As System.Windows.Forms.Label
    Friend WithEvents LabMail As System.Windows.Forms.Label
    Friend WithEvents LabWeb As System.Windows.Forms.Label

End Class
End Namespace
