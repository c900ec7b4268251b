<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog23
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.vfirma = New System.Windows.Forms.ComboBox()
        Me.vactivitate = New System.Windows.Forms.ComboBox()
        Me.vsolicitare = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.vraspuns = New System.Windows.Forms.TextBox()
        Me.vcontract = New System.Windows.Forms.ComboBox()
        Me.vcant = New System.Windows.Forms.NumericUpDown()
        Me.vum = New System.Windows.Forms.ComboBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.vmon = New System.Windows.Forms.ComboBox()
        Me.vtarif = New System.Windows.Forms.NumericUpDown()
        Me.btnDelFilesSol = New System.Windows.Forms.Button()
        Me.btnAddFilesSol = New System.Windows.Forms.Button()
        Me.fistart = New System.Windows.Forms.Label()
        Me.btnDelFilesRas = New System.Windows.Forms.Button()
        Me.btnAddFilesRas = New System.Windows.Forms.Button()
        Me.btnTrimite = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.vrezolvata = New System.Windows.Forms.RadioButton()
        Me.vrespinsa = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.vtel = New System.Windows.Forms.Label()
        Me.vrep = New System.Windows.Forms.Label()
        CType(Me.vcant, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vtarif, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(31, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Firma"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Activitate"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Solicitare"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 246)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Răspuns"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 393)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Contract"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 415)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(49, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Cantitate"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(185, 415)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(28, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Tarif"
        '
        'vfirma
        '
        Me.vfirma.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.vfirma.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.vfirma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vfirma.FormattingEnabled = True
        Me.vfirma.Location = New System.Drawing.Point(63, 12)
        Me.vfirma.Name = "vfirma"
        Me.vfirma.Size = New System.Drawing.Size(350, 21)
        Me.vfirma.TabIndex = 1
        '
        'vactivitate
        '
        Me.vactivitate.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.vactivitate.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.vactivitate.FormattingEnabled = True
        Me.vactivitate.Location = New System.Drawing.Point(63, 51)
        Me.vactivitate.Name = "vactivitate"
        Me.vactivitate.Size = New System.Drawing.Size(350, 21)
        Me.vactivitate.TabIndex = 2
        '
        'vsolicitare
        '
        Me.vsolicitare.Location = New System.Drawing.Point(63, 73)
        Me.vsolicitare.Multiline = True
        Me.vsolicitare.Name = "vsolicitare"
        Me.vsolicitare.Size = New System.Drawing.Size(350, 120)
        Me.vsolicitare.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label9.Location = New System.Drawing.Point(10, 220)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(410, 2)
        Me.Label9.TabIndex = 165
        '
        'vraspuns
        '
        Me.vraspuns.Location = New System.Drawing.Point(63, 243)
        Me.vraspuns.Multiline = True
        Me.vraspuns.Name = "vraspuns"
        Me.vraspuns.Size = New System.Drawing.Size(350, 120)
        Me.vraspuns.TabIndex = 6
        '
        'vcontract
        '
        Me.vcontract.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vcontract.FormattingEnabled = True
        Me.vcontract.Location = New System.Drawing.Point(63, 390)
        Me.vcontract.Name = "vcontract"
        Me.vcontract.Size = New System.Drawing.Size(350, 21)
        Me.vcontract.TabIndex = 9
        '
        'vcant
        '
        Me.vcant.DecimalPlaces = 2
        Me.vcant.Location = New System.Drawing.Point(63, 412)
        Me.vcant.Maximum = New Decimal(New Integer() {9999999, 0, 0, 131072})
        Me.vcant.Minimum = New Decimal(New Integer() {999999, 0, 0, -2147352576})
        Me.vcant.Name = "vcant"
        Me.vcant.Size = New System.Drawing.Size(72, 20)
        Me.vcant.TabIndex = 10
        Me.vcant.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.vcant.ThousandsSeparator = True
        Me.vcant.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'vum
        '
        Me.vum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vum.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.vum.FormattingEnabled = True
        Me.vum.Items.AddRange(New Object() {"buc", "oră"})
        Me.vum.Location = New System.Drawing.Point(353, 412)
        Me.vum.Name = "vum"
        Me.vum.Size = New System.Drawing.Size(60, 20)
        Me.vum.TabIndex = 13
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(342, 415)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(12, 13)
        Me.Label51.TabIndex = 173
        Me.Label51.Text = "/"
        '
        'vmon
        '
        Me.vmon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vmon.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.vmon.FormattingEnabled = True
        Me.vmon.Items.AddRange(New Object() {"RON", "EUR"})
        Me.vmon.Location = New System.Drawing.Point(286, 412)
        Me.vmon.Name = "vmon"
        Me.vmon.Size = New System.Drawing.Size(56, 20)
        Me.vmon.TabIndex = 12
        '
        'vtarif
        '
        Me.vtarif.DecimalPlaces = 2
        Me.vtarif.Location = New System.Drawing.Point(213, 412)
        Me.vtarif.Maximum = New Decimal(New Integer() {9999999, 0, 0, 131072})
        Me.vtarif.Name = "vtarif"
        Me.vtarif.Size = New System.Drawing.Size(72, 20)
        Me.vtarif.TabIndex = 11
        Me.vtarif.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.vtarif.ThousandsSeparator = True
        '
        'btnDelFilesSol
        '
        Me.btnDelFilesSol.Image = Global.ixvebex.My.Resources.Resources.cross
        Me.btnDelFilesSol.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelFilesSol.Location = New System.Drawing.Point(187, 193)
        Me.btnDelFilesSol.Name = "btnDelFilesSol"
        Me.btnDelFilesSol.Size = New System.Drawing.Size(62, 24)
        Me.btnDelFilesSol.TabIndex = 5
        Me.btnDelFilesSol.Text = "     Șterge"
        Me.btnDelFilesSol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelFilesSol.Visible = False
        '
        'btnAddFilesSol
        '
        Me.btnAddFilesSol.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddFilesSol.Location = New System.Drawing.Point(63, 193)
        Me.btnAddFilesSol.Name = "btnAddFilesSol"
        Me.btnAddFilesSol.Size = New System.Drawing.Size(125, 24)
        Me.btnAddFilesSol.TabIndex = 4
        Me.btnAddFilesSol.Text = "     Atașează fișiere"
        Me.btnAddFilesSol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fistart
        '
        Me.fistart.BackColor = System.Drawing.Color.DarkViolet
        Me.fistart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fistart.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fistart.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.fistart.Image = Global.ixvebex.My.Resources.Resources.upcloud
        Me.fistart.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.fistart.Location = New System.Drawing.Point(0, 351)
        Me.fistart.Name = "fistart"
        Me.fistart.Padding = New System.Windows.Forms.Padding(10)
        Me.fistart.Size = New System.Drawing.Size(434, 130)
        Me.fistart.TabIndex = 176
        Me.fistart.Text = "..."
        Me.fistart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.fistart.Visible = False
        '
        'btnDelFilesRas
        '
        Me.btnDelFilesRas.Image = Global.ixvebex.My.Resources.Resources.cross
        Me.btnDelFilesRas.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelFilesRas.Location = New System.Drawing.Point(187, 363)
        Me.btnDelFilesRas.Name = "btnDelFilesRas"
        Me.btnDelFilesRas.Size = New System.Drawing.Size(62, 24)
        Me.btnDelFilesRas.TabIndex = 8
        Me.btnDelFilesRas.Text = "     Șterge"
        Me.btnDelFilesRas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelFilesRas.Visible = False
        '
        'btnAddFilesRas
        '
        Me.btnAddFilesRas.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddFilesRas.Location = New System.Drawing.Point(63, 363)
        Me.btnAddFilesRas.Name = "btnAddFilesRas"
        Me.btnAddFilesRas.Size = New System.Drawing.Size(125, 24)
        Me.btnAddFilesRas.TabIndex = 7
        Me.btnAddFilesRas.Text = "     Atașează fișiere"
        Me.btnAddFilesRas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnTrimite
        '
        Me.btnTrimite.Location = New System.Drawing.Point(147, 443)
        Me.btnTrimite.Name = "btnTrimite"
        Me.btnTrimite.Size = New System.Drawing.Size(140, 30)
        Me.btnTrimite.TabIndex = 14
        Me.btnTrimite.Text = "Salvează"
        Me.btnTrimite.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Location = New System.Drawing.Point(10, 437)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(410, 2)
        Me.Label5.TabIndex = 180
        '
        'vrezolvata
        '
        Me.vrezolvata.AutoSize = True
        Me.vrezolvata.Checked = True
        Me.vrezolvata.Location = New System.Drawing.Point(65, 226)
        Me.vrezolvata.Name = "vrezolvata"
        Me.vrezolvata.Size = New System.Drawing.Size(73, 17)
        Me.vrezolvata.TabIndex = 181
        Me.vrezolvata.TabStop = True
        Me.vrezolvata.Text = "Rezolvată"
        Me.vrezolvata.UseVisualStyleBackColor = True
        '
        'vrespinsa
        '
        Me.vrespinsa.AutoSize = True
        Me.vrespinsa.Location = New System.Drawing.Point(143, 226)
        Me.vrespinsa.Name = "vrespinsa"
        Me.vrespinsa.Size = New System.Drawing.Size(69, 17)
        Me.vrespinsa.TabIndex = 182
        Me.vrespinsa.Text = "Respinsă"
        Me.vrespinsa.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(26, 199)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(35, 13)
        Me.Label10.TabIndex = 183
        Me.Label10.Text = "Dosar"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(26, 369)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(35, 13)
        Me.Label11.TabIndex = 184
        Me.Label11.Text = "Dosar"
        '
        'vtel
        '
        Me.vtel.AutoSize = True
        Me.vtel.Location = New System.Drawing.Point(65, 35)
        Me.vtel.Name = "vtel"
        Me.vtel.Size = New System.Drawing.Size(16, 13)
        Me.vtel.TabIndex = 185
        Me.vtel.Text = "..."
        '
        'vrep
        '
        Me.vrep.AutoSize = True
        Me.vrep.Location = New System.Drawing.Point(138, 35)
        Me.vrep.Name = "vrep"
        Me.vrep.Size = New System.Drawing.Size(16, 13)
        Me.vrep.TabIndex = 186
        Me.vrep.Text = "..."
        '
        'Dialog23
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 481)
        Me.Controls.Add(Me.fistart)
        Me.Controls.Add(Me.vrep)
        Me.Controls.Add(Me.vtel)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.vrespinsa)
        Me.Controls.Add(Me.vrezolvata)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnTrimite)
        Me.Controls.Add(Me.btnDelFilesRas)
        Me.Controls.Add(Me.btnAddFilesRas)
        Me.Controls.Add(Me.btnDelFilesSol)
        Me.Controls.Add(Me.btnAddFilesSol)
        Me.Controls.Add(Me.vum)
        Me.Controls.Add(Me.Label51)
        Me.Controls.Add(Me.vmon)
        Me.Controls.Add(Me.vtarif)
        Me.Controls.Add(Me.vcant)
        Me.Controls.Add(Me.vcontract)
        Me.Controls.Add(Me.vraspuns)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.vsolicitare)
        Me.Controls.Add(Me.vactivitate)
        Me.Controls.Add(Me.vfirma)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog23"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Detalii activitate"
        CType(Me.vcant, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vtarif, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents vfirma As ComboBox
    Friend WithEvents vactivitate As ComboBox
    Friend WithEvents vsolicitare As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents vraspuns As TextBox
    Friend WithEvents vcontract As ComboBox
    Friend WithEvents vcant As NumericUpDown
    Friend WithEvents vum As ComboBox
    Friend WithEvents Label51 As Label
    Friend WithEvents vmon As ComboBox
    Friend WithEvents vtarif As NumericUpDown
    Friend WithEvents btnDelFilesSol As Button
    Friend WithEvents btnAddFilesSol As Button
    Friend WithEvents fistart As Label
    Friend WithEvents btnDelFilesRas As Button
    Friend WithEvents btnAddFilesRas As Button
    Friend WithEvents btnTrimite As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents vrezolvata As RadioButton
    Friend WithEvents vrespinsa As RadioButton
    Friend WithEvents Label10 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents vtel As Label
    Friend WithEvents vrep As Label
End Class
