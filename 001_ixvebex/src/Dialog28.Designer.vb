<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog28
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog28))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btn_fwd = New System.Windows.Forms.Button()
        Me.btn_back = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.fcert = New System.Windows.Forms.Label()
        Me.fpin = New System.Windows.Forms.TextBox()
        Me.btnpin = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pweye = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.efolder = New System.Windows.Forms.TextBox()
        Me.chefolder = New System.Windows.Forms.CheckBox()
        Me.sfolder = New System.Windows.Forms.TextBox()
        Me.chsfolder = New System.Windows.Forms.CheckBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Linkppa = New System.Windows.Forms.LinkLabel()
        Me.emreztxt = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.emrezimg = New System.Windows.Forms.PictureBox()
        Me.femailpass = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.empweye = New System.Windows.Forms.Label()
        Me.femail = New System.Windows.Forms.TextBox()
        Me.chFacturiSumar = New System.Windows.Forms.CheckBox()
        Me.chFacturiTrimise = New System.Windows.Forms.CheckBox()
        Me.chFacturiPrimite = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.emrezimg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btn_fwd)
        Me.Panel1.Controls.Add(Me.btn_back)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 223)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(434, 38)
        Me.Panel1.TabIndex = 0
        '
        'btn_fwd
        '
        Me.btn_fwd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_fwd.Location = New System.Drawing.Point(347, 6)
        Me.btn_fwd.Name = "btn_fwd"
        Me.btn_fwd.Size = New System.Drawing.Size(75, 23)
        Me.btn_fwd.TabIndex = 1
        Me.btn_fwd.Text = "Înainte >"
        Me.btn_fwd.UseVisualStyleBackColor = True
        '
        'btn_back
        '
        Me.btn_back.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_back.Location = New System.Drawing.Point(273, 6)
        Me.btn_back.Name = "btn_back"
        Me.btn_back.Size = New System.Drawing.Size(75, 23)
        Me.btn_back.TabIndex = 2
        Me.btn_back.Text = "< Înapoi"
        Me.btn_back.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ItemSize = New System.Drawing.Size(20, 15)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(434, 223)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 19)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(426, 200)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(346, 65)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel3)
        Me.TabPage2.Controls.Add(Me.Panel2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 19)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(426, 200)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.PictureBox1)
        Me.Panel3.Location = New System.Drawing.Point(10, 71)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(410, 30)
        Me.Panel3.TabIndex = 162
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(35, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(240, 13)
        Me.Label3.TabIndex = 161
        Me.Label3.Text = "Codurile Pin aferente certificatelor au fost salvate."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.ok
        Me.PictureBox1.Location = New System.Drawing.Point(13, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.fcert)
        Me.Panel2.Controls.Add(Me.fpin)
        Me.Panel2.Controls.Add(Me.btnpin)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.pweye)
        Me.Panel2.Location = New System.Drawing.Point(10, 10)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(410, 57)
        Me.Panel2.TabIndex = 161
        '
        'fcert
        '
        Me.fcert.AutoSize = True
        Me.fcert.Location = New System.Drawing.Point(208, 10)
        Me.fcert.Name = "fcert"
        Me.fcert.Size = New System.Drawing.Size(16, 13)
        Me.fcert.TabIndex = 160
        Me.fcert.Text = "..."
        '
        'fpin
        '
        Me.fpin.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fpin.Location = New System.Drawing.Point(10, 29)
        Me.fpin.Name = "fpin"
        Me.fpin.Size = New System.Drawing.Size(180, 20)
        Me.fpin.TabIndex = 157
        Me.fpin.UseSystemPasswordChar = True
        '
        'btnpin
        '
        Me.btnpin.Location = New System.Drawing.Point(216, 29)
        Me.btnpin.Name = "btnpin"
        Me.btnpin.Size = New System.Drawing.Size(78, 22)
        Me.btnpin.TabIndex = 158
        Me.btnpin.Text = "Salvează"
        Me.btnpin.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(199, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Introduceți codul Pin aferent certificatului"
        '
        'pweye
        '
        Me.pweye.AutoSize = True
        Me.pweye.Font = New System.Drawing.Font("Webdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.pweye.ForeColor = System.Drawing.Color.DarkGray
        Me.pweye.Location = New System.Drawing.Point(187, 28)
        Me.pweye.Name = "pweye"
        Me.pweye.Size = New System.Drawing.Size(31, 24)
        Me.pweye.TabIndex = 159
        Me.pweye.Text = "N"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.efolder)
        Me.TabPage3.Controls.Add(Me.chefolder)
        Me.TabPage3.Controls.Add(Me.sfolder)
        Me.TabPage3.Controls.Add(Me.chsfolder)
        Me.TabPage3.Location = New System.Drawing.Point(4, 19)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(426, 200)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'efolder
        '
        Me.efolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.efolder.Location = New System.Drawing.Point(37, 93)
        Me.efolder.Name = "efolder"
        Me.efolder.ReadOnly = True
        Me.efolder.Size = New System.Drawing.Size(302, 18)
        Me.efolder.TabIndex = 166
        '
        'chefolder
        '
        Me.chefolder.AutoSize = True
        Me.chefolder.Location = New System.Drawing.Point(20, 70)
        Me.chefolder.Name = "chefolder"
        Me.chefolder.Size = New System.Drawing.Size(362, 17)
        Me.chefolder.TabIndex = 165
        Me.chefolder.Text = "Exportă declarații, recipise, facturi, tansporturi și mesaje SPV în folderul:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chefolder.UseVisualStyleBackColor = True
        '
        'sfolder
        '
        Me.sfolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.sfolder.Location = New System.Drawing.Point(37, 41)
        Me.sfolder.Name = "sfolder"
        Me.sfolder.ReadOnly = True
        Me.sfolder.Size = New System.Drawing.Size(302, 18)
        Me.sfolder.TabIndex = 164
        '
        'chsfolder
        '
        Me.chsfolder.AutoSize = True
        Me.chsfolder.Location = New System.Drawing.Point(20, 20)
        Me.chsfolder.Name = "chsfolder"
        Me.chsfolder.Size = New System.Drawing.Size(249, 17)
        Me.chsfolder.TabIndex = 0
        Me.chsfolder.Text = "Preia declarații, facturi și tansporturi din folderul:"
        Me.chsfolder.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Panel4)
        Me.TabPage4.Controls.Add(Me.chFacturiSumar)
        Me.TabPage4.Controls.Add(Me.chFacturiTrimise)
        Me.TabPage4.Controls.Add(Me.chFacturiPrimite)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 19)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(426, 200)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Linkppa)
        Me.Panel4.Controls.Add(Me.emreztxt)
        Me.Panel4.Controls.Add(Me.Label7)
        Me.Panel4.Controls.Add(Me.emrezimg)
        Me.Panel4.Controls.Add(Me.femailpass)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Controls.Add(Me.empweye)
        Me.Panel4.Controls.Add(Me.femail)
        Me.Panel4.Location = New System.Drawing.Point(10, 95)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(408, 102)
        Me.Panel4.TabIndex = 6
        '
        'Linkppa
        '
        Me.Linkppa.AutoSize = True
        Me.Linkppa.Location = New System.Drawing.Point(50, 31)
        Me.Linkppa.Name = "Linkppa"
        Me.Linkppa.Size = New System.Drawing.Size(38, 13)
        Me.Linkppa.TabIndex = 162
        Me.Linkppa.TabStop = True
        Me.Linkppa.Text = "Obține"
        Me.Linkppa.Visible = False
        '
        'emreztxt
        '
        Me.emreztxt.Location = New System.Drawing.Point(35, 53)
        Me.emreztxt.Name = "emreztxt"
        Me.emreztxt.Size = New System.Drawing.Size(367, 40)
        Me.emreztxt.TabIndex = 161
        Me.emreztxt.Text = "." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 10)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 13)
        Me.Label7.TabIndex = 158
        Me.Label7.Text = "Adresă email"
        '
        'emrezimg
        '
        Me.emrezimg.Location = New System.Drawing.Point(13, 50)
        Me.emrezimg.Name = "emrezimg"
        Me.emrezimg.Size = New System.Drawing.Size(16, 16)
        Me.emrezimg.TabIndex = 0
        Me.emrezimg.TabStop = False
        '
        'femailpass
        '
        Me.femailpass.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.femailpass.Location = New System.Drawing.Point(94, 28)
        Me.femailpass.Name = "femailpass"
        Me.femailpass.Size = New System.Drawing.Size(149, 20)
        Me.femailpass.TabIndex = 157
        Me.femailpass.UseSystemPasswordChar = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 31)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 159
        Me.Label8.Text = "Parolă"
        '
        'empweye
        '
        Me.empweye.AutoSize = True
        Me.empweye.Font = New System.Drawing.Font("Webdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.empweye.ForeColor = System.Drawing.Color.DarkGray
        Me.empweye.Location = New System.Drawing.Point(242, 27)
        Me.empweye.Name = "empweye"
        Me.empweye.Size = New System.Drawing.Size(31, 24)
        Me.empweye.TabIndex = 160
        Me.empweye.Text = "N"
        '
        'femail
        '
        Me.femail.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.femail.Location = New System.Drawing.Point(94, 7)
        Me.femail.Name = "femail"
        Me.femail.Size = New System.Drawing.Size(200, 20)
        Me.femail.TabIndex = 156
        '
        'chFacturiSumar
        '
        Me.chFacturiSumar.AutoCheck = False
        Me.chFacturiSumar.AutoSize = True
        Me.chFacturiSumar.Location = New System.Drawing.Point(20, 77)
        Me.chFacturiSumar.Name = "chFacturiSumar"
        Me.chFacturiSumar.Size = New System.Drawing.Size(392, 17)
        Me.chFacturiSumar.TabIndex = 5
        Me.chFacturiSumar.Text = "Facturi Sumar în format tabel, în fiecare zi, cu facturile din perioada anterioară"
        Me.chFacturiSumar.UseVisualStyleBackColor = True
        '
        'chFacturiTrimise
        '
        Me.chFacturiTrimise.AutoCheck = False
        Me.chFacturiTrimise.AutoSize = True
        Me.chFacturiTrimise.Location = New System.Drawing.Point(20, 58)
        Me.chFacturiTrimise.Name = "chFacturiTrimise"
        Me.chFacturiTrimise.Size = New System.Drawing.Size(328, 17)
        Me.chFacturiTrimise.TabIndex = 4
        Me.chFacturiTrimise.Text = "Facturi Trimise în format PDF și ZIP, imediat ce se obțin din SPV"
        Me.chFacturiTrimise.UseVisualStyleBackColor = True
        '
        'chFacturiPrimite
        '
        Me.chFacturiPrimite.AutoCheck = False
        Me.chFacturiPrimite.AutoSize = True
        Me.chFacturiPrimite.Location = New System.Drawing.Point(20, 39)
        Me.chFacturiPrimite.Name = "chFacturiPrimite"
        Me.chFacturiPrimite.Size = New System.Drawing.Size(326, 17)
        Me.chFacturiPrimite.TabIndex = 3
        Me.chFacturiPrimite.Text = "Facturi Primite în format PDF și ZIP, imediat ce se obțin din SPV"
        Me.chFacturiPrimite.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(20, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(169, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Transmite email la toate firmele cu:"
        '
        'Dialog28
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 261)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog28"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Configurare rapidă"
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.emrezimg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn_fwd As System.Windows.Forms.Button
    Friend WithEvents btn_back As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents fpin As System.Windows.Forms.TextBox
    Friend WithEvents btnpin As System.Windows.Forms.Button
    Friend WithEvents pweye As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents chsfolder As System.Windows.Forms.CheckBox
    Friend WithEvents sfolder As System.Windows.Forms.TextBox
    Friend WithEvents fcert As System.Windows.Forms.Label
    Friend WithEvents efolder As System.Windows.Forms.TextBox
    Friend WithEvents chefolder As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents chFacturiPrimite As System.Windows.Forms.CheckBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents chFacturiSumar As System.Windows.Forms.CheckBox
    Friend WithEvents chFacturiTrimise As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents femailpass As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents empweye As System.Windows.Forms.Label
    Friend WithEvents femail As System.Windows.Forms.TextBox
    Friend WithEvents emreztxt As System.Windows.Forms.Label
    Friend WithEvents emrezimg As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Linkppa As System.Windows.Forms.LinkLabel
End Class
