<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fpin = New System.Windows.Forms.TextBox()
        Me.btnpin = New System.Windows.Forms.Button()
        Me.btndel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.stpin = New System.Windows.Forms.PictureBox()
        Me.stoauth = New System.Windows.Forms.PictureBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnors = New System.Windows.Forms.Button()
        Me.btnosh = New System.Windows.Forms.Button()
        Me.btnoan = New System.Windows.Forms.Button()
        Me.pweye = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.codsh = New System.Windows.Forms.Label()
        Me.rezoauth = New System.Windows.Forms.Label()
        Me.rezpin = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.fcert = New System.Windows.Forms.ComboBox()
        Me.btnreload = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rezret = New System.Windows.Forms.Label()
        Me.stret = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        CType(Me.stpin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stoauth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stret, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(34, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Pin token"
        '
        'fpin
        '
        Me.fpin.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fpin.Location = New System.Drawing.Point(85, 31)
        Me.fpin.Name = "fpin"
        Me.fpin.Size = New System.Drawing.Size(180, 20)
        Me.fpin.TabIndex = 3
        Me.fpin.UseSystemPasswordChar = True
        '
        'btnpin
        '
        Me.btnpin.Location = New System.Drawing.Point(84, 51)
        Me.btnpin.Name = "btnpin"
        Me.btnpin.Size = New System.Drawing.Size(78, 22)
        Me.btnpin.TabIndex = 4
        Me.btnpin.Text = "Salvează"
        Me.btnpin.UseVisualStyleBackColor = True
        '
        'btndel
        '
        Me.btndel.Location = New System.Drawing.Point(161, 51)
        Me.btndel.Name = "btndel"
        Me.btndel.Size = New System.Drawing.Size(78, 22)
        Me.btndel.TabIndex = 5
        Me.btndel.Text = "Elimină"
        Me.btndel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.stpin)
        Me.Panel1.Controls.Add(Me.stoauth)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.btnors)
        Me.Panel1.Controls.Add(Me.btnosh)
        Me.Panel1.Controls.Add(Me.btnoan)
        Me.Panel1.Controls.Add(Me.btndel)
        Me.Panel1.Controls.Add(Me.fpin)
        Me.Panel1.Controls.Add(Me.btnpin)
        Me.Panel1.Controls.Add(Me.pweye)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.codsh)
        Me.Panel1.Controls.Add(Me.rezoauth)
        Me.Panel1.Controls.Add(Me.rezpin)
        Me.Panel1.Location = New System.Drawing.Point(9, 35)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(383, 197)
        Me.Panel1.TabIndex = 3
        Me.Panel1.Visible = False
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Location = New System.Drawing.Point(14, 154)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(355, 2)
        Me.Label2.TabIndex = 170
        '
        'stpin
        '
        Me.stpin.Location = New System.Drawing.Point(12, 7)
        Me.stpin.Name = "stpin"
        Me.stpin.Size = New System.Drawing.Size(16, 16)
        Me.stpin.TabIndex = 168
        Me.stpin.TabStop = False
        '
        'stoauth
        '
        Me.stoauth.Location = New System.Drawing.Point(12, 99)
        Me.stoauth.Name = "stoauth"
        Me.stoauth.Size = New System.Drawing.Size(16, 16)
        Me.stoauth.TabIndex = 166
        Me.stoauth.TabStop = False
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Location = New System.Drawing.Point(12, 84)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(355, 2)
        Me.Label6.TabIndex = 164
        '
        'btnors
        '
        Me.btnors.Location = New System.Drawing.Point(238, 167)
        Me.btnors.Name = "btnors"
        Me.btnors.Size = New System.Drawing.Size(78, 22)
        Me.btnors.TabIndex = 7
        Me.btnors.Text = "Elimină"
        Me.btnors.UseVisualStyleBackColor = True
        '
        'btnosh
        '
        Me.btnosh.Location = New System.Drawing.Point(161, 167)
        Me.btnosh.Name = "btnosh"
        Me.btnosh.Size = New System.Drawing.Size(78, 22)
        Me.btnosh.TabIndex = 6
        Me.btnosh.Text = "Generează"
        Me.btnosh.UseVisualStyleBackColor = True
        '
        'btnoan
        '
        Me.btnoan.Location = New System.Drawing.Point(84, 121)
        Me.btnoan.Name = "btnoan"
        Me.btnoan.Size = New System.Drawing.Size(78, 22)
        Me.btnoan.TabIndex = 8
        Me.btnoan.Text = "Deconectare"
        Me.btnoan.UseVisualStyleBackColor = True
        '
        'pweye
        '
        Me.pweye.AutoSize = True
        Me.pweye.Font = New System.Drawing.Font("Webdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.pweye.ForeColor = System.Drawing.Color.DarkGray
        Me.pweye.Location = New System.Drawing.Point(262, 30)
        Me.pweye.Name = "pweye"
        Me.pweye.Size = New System.Drawing.Size(31, 24)
        Me.pweye.TabIndex = 156
        Me.pweye.Text = "N"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(34, 172)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 13)
        Me.Label5.TabIndex = 162
        Me.Label5.Text = "Cod acces"
        '
        'codsh
        '
        Me.codsh.AutoSize = True
        Me.codsh.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.codsh.Location = New System.Drawing.Point(99, 172)
        Me.codsh.Name = "codsh"
        Me.codsh.Size = New System.Drawing.Size(49, 13)
        Me.codsh.TabIndex = 169
        Me.codsh.Text = "000000"
        '
        'rezoauth
        '
        Me.rezoauth.Location = New System.Drawing.Point(34, 100)
        Me.rezoauth.Name = "rezoauth"
        Me.rezoauth.Size = New System.Drawing.Size(346, 41)
        Me.rezoauth.TabIndex = 167
        Me.rezoauth.Text = "."
        '
        'rezpin
        '
        Me.rezpin.Location = New System.Drawing.Point(34, 8)
        Me.rezpin.Name = "rezpin"
        Me.rezpin.Size = New System.Drawing.Size(346, 41)
        Me.rezpin.TabIndex = 24
        Me.rezpin.Text = "."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(47, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Certificat"
        '
        'fcert
        '
        Me.fcert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fcert.DropDownWidth = 280
        Me.fcert.FormattingEnabled = True
        Me.fcert.Items.AddRange(New Object() {"aladdin", "athena", "epass3000", "gemalto", "oberthur", "safeNet", "schlumberger"})
        Me.fcert.Location = New System.Drawing.Point(94, 6)
        Me.fcert.Name = "fcert"
        Me.fcert.Size = New System.Drawing.Size(180, 21)
        Me.fcert.TabIndex = 1
        '
        'btnreload
        '
        Me.btnreload.Location = New System.Drawing.Point(274, 5)
        Me.btnreload.Name = "btnreload"
        Me.btnreload.Size = New System.Drawing.Size(70, 23)
        Me.btnreload.TabIndex = 2
        Me.btnreload.Text = "Reîncarcă"
        Me.btnreload.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label8.Location = New System.Drawing.Point(21, 235)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(355, 2)
        Me.Label8.TabIndex = 168
        '
        'rezret
        '
        Me.rezret.Location = New System.Drawing.Point(43, 256)
        Me.rezret.Name = "rezret"
        Me.rezret.Size = New System.Drawing.Size(346, 30)
        Me.rezret.TabIndex = 169
        Me.rezret.Text = "."
        '
        'stret
        '
        Me.stret.Location = New System.Drawing.Point(21, 255)
        Me.stret.Name = "stret"
        Me.stret.Size = New System.Drawing.Size(16, 16)
        Me.stret.TabIndex = 169
        Me.stret.TabStop = False
        '
        'Dialog1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(404, 313)
        Me.Controls.Add(Me.stret)
        Me.Controls.Add(Me.rezret)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnreload)
        Me.Controls.Add(Me.fcert)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Autentificare"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.stpin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stoauth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stret, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fpin As System.Windows.Forms.TextBox
    Friend WithEvents btnpin As System.Windows.Forms.Button
    Friend WithEvents btndel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents fcert As System.Windows.Forms.ComboBox
    Friend WithEvents pweye As System.Windows.Forms.Label
    Friend WithEvents rezpin As System.Windows.Forms.Label
    Friend WithEvents btnoan As System.Windows.Forms.Button
    Friend WithEvents btnosh As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnors As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents stoauth As System.Windows.Forms.PictureBox
    Friend WithEvents btnreload As Button
    Friend WithEvents rezoauth As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents rezret As Label
    Friend WithEvents stpin As PictureBox
    Friend WithEvents stret As PictureBox
    Friend WithEvents codsh As Label
    Friend WithEvents Label2 As Label
End Class
