<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog26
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ffirma = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.fiban = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.fjud_f = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.floc_f = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.fstr_f = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.fcui_c = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ftara_c = New System.Windows.Forms.TextBox()
        Me.fplatitor = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.fnume_c = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.fjud_c = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.floc_c = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.fstr_c = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.fnr = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.fdata = New System.Windows.Forms.DateTimePicker()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.fscad = New System.Windows.Forms.DateTimePicker()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.fmon = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.fcurs = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.fctr = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ford = New System.Windows.Forms.TextBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.col_nume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_cant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_um = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.col_pret = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_tva = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.col_val = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ftotal = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "Furnizor"
        '
        'ffirma
        '
        Me.ffirma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ffirma.FormattingEnabled = True
        Me.ffirma.Location = New System.Drawing.Point(90, 12)
        Me.ffirma.Name = "ffirma"
        Me.ffirma.Size = New System.Drawing.Size(330, 21)
        Me.ffirma.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(440, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 102
        Me.Label2.Text = "IBAN"
        '
        'fiban
        '
        Me.fiban.FormattingEnabled = True
        Me.fiban.Location = New System.Drawing.Point(480, 12)
        Me.fiban.Name = "fiban"
        Me.fiban.Size = New System.Drawing.Size(260, 21)
        Me.fiban.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "Județ"
        '
        'fjud_f
        '
        Me.fjud_f.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fjud_f.FormattingEnabled = True
        Me.fjud_f.Location = New System.Drawing.Point(90, 39)
        Me.fjud_f.Name = "fjud_f"
        Me.fjud_f.Size = New System.Drawing.Size(130, 21)
        Me.fjud_f.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(230, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 106
        Me.Label4.Text = "Localitate"
        '
        'floc_f
        '
        Me.floc_f.Location = New System.Drawing.Point(290, 39)
        Me.floc_f.Name = "floc_f"
        Me.floc_f.Size = New System.Drawing.Size(130, 20)
        Me.floc_f.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(440, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 13)
        Me.Label5.TabIndex = 108
        Me.Label5.Text = "Adresa"
        '
        'fstr_f
        '
        Me.fstr_f.Location = New System.Drawing.Point(480, 39)
        Me.fstr_f.Name = "fstr_f"
        Me.fstr_f.Size = New System.Drawing.Size(260, 20)
        Me.fstr_f.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 78)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(52, 13)
        Me.Label6.TabIndex = 110
        Me.Label6.Text = "CIF client"
        '
        'fcui_c
        '
        Me.fcui_c.Location = New System.Drawing.Point(90, 75)
        Me.fcui_c.Name = "fcui_c"
        Me.fcui_c.Size = New System.Drawing.Size(100, 20)
        Me.fcui_c.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(200, 78)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 112
        Me.Label7.Text = "Țara"
        '
        'ftara_c
        '
        Me.ftara_c.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.ftara_c.MaxLength = 2
        Me.ftara_c.Location = New System.Drawing.Point(235, 75)
        Me.ftara_c.Name = "ftara_c"
        Me.ftara_c.Size = New System.Drawing.Size(35, 20)
        Me.ftara_c.TabIndex = 7
        '
        'fplatitor
        '
        Me.fplatitor.AutoSize = True
        Me.fplatitor.Location = New System.Drawing.Point(285, 77)
        Me.fplatitor.Name = "fplatitor"
        Me.fplatitor.Size = New System.Drawing.Size(85, 17)
        Me.fplatitor.TabIndex = 8
        Me.fplatitor.Text = "Plătitor TVA"
        Me.fplatitor.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(380, 78)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(52, 13)
        Me.Label8.TabIndex = 115
        Me.Label8.Text = "Denumire"
        '
        'fnume_c
        '
        Me.fnume_c.Location = New System.Drawing.Point(440, 75)
        Me.fnume_c.Name = "fnume_c"
        Me.fnume_c.Size = New System.Drawing.Size(300, 20)
        Me.fnume_c.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 105)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(34, 13)
        Me.Label9.TabIndex = 117
        Me.Label9.Text = "Județ"
        '
        'fjud_c
        '
        Me.fjud_c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fjud_c.FormattingEnabled = True
        Me.fjud_c.Location = New System.Drawing.Point(90, 102)
        Me.fjud_c.Name = "fjud_c"
        Me.fjud_c.Size = New System.Drawing.Size(130, 21)
        Me.fjud_c.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(230, 105)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 13)
        Me.Label10.TabIndex = 119
        Me.Label10.Text = "Localitate"
        '
        'floc_c
        '
        Me.floc_c.Location = New System.Drawing.Point(290, 102)
        Me.floc_c.Name = "floc_c"
        Me.floc_c.Size = New System.Drawing.Size(130, 20)
        Me.floc_c.TabIndex = 11
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(440, 105)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 13)
        Me.Label11.TabIndex = 121
        Me.Label11.Text = "Adresa"
        '
        'fstr_c
        '
        Me.fstr_c.Location = New System.Drawing.Point(480, 102)
        Me.fstr_c.Name = "fstr_c"
        Me.fstr_c.Size = New System.Drawing.Size(260, 20)
        Me.fstr_c.TabIndex = 12
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 141)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(37, 13)
        Me.Label12.TabIndex = 123
        Me.Label12.Text = "Număr"
        '
        'fnr
        '
        Me.fnr.Location = New System.Drawing.Point(90, 138)
        Me.fnr.Name = "fnr"
        Me.fnr.Size = New System.Drawing.Size(130, 20)
        Me.fnr.TabIndex = 13
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(230, 141)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(30, 13)
        Me.Label13.TabIndex = 125
        Me.Label13.Text = "Data"
        '
        'fdata
        '
        Me.fdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fdata.CustomFormat = "dd.MM.yyyy"
        Me.fdata.Location = New System.Drawing.Point(290, 138)
        Me.fdata.Name = "fdata"
        Me.fdata.Size = New System.Drawing.Size(130, 20)
        Me.fdata.TabIndex = 14
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(440, 141)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(50, 13)
        Me.Label14.TabIndex = 127
        Me.Label14.Text = "Scadența"
        '
        'fscad
        '
        Me.fscad.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fscad.CustomFormat = "dd.MM.yyyy"
        Me.fscad.Location = New System.Drawing.Point(500, 138)
        Me.fscad.Name = "fscad"
        Me.fscad.Size = New System.Drawing.Size(120, 20)
        Me.fscad.TabIndex = 15
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 168)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(46, 13)
        Me.Label15.TabIndex = 129
        Me.Label15.Text = "Moneda"
        '
        'fmon
        '
        Me.fmon.FormattingEnabled = True
        Me.fmon.Location = New System.Drawing.Point(90, 165)
        Me.fmon.Name = "fmon"
        Me.fmon.Size = New System.Drawing.Size(60, 21)
        Me.fmon.TabIndex = 16
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(160, 168)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(28, 13)
        Me.Label16.TabIndex = 131
        Me.Label16.Text = "Curs"
        '
        'fcurs
        '
        Me.fcurs.Location = New System.Drawing.Point(195, 165)
        Me.fcurs.Name = "fcurs"
        Me.fcurs.Size = New System.Drawing.Size(70, 20)
        Me.fcurs.TabIndex = 17
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(280, 168)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(47, 13)
        Me.Label17.TabIndex = 133
        Me.Label17.Text = "Contract"
        '
        'fctr
        '
        Me.fctr.Location = New System.Drawing.Point(330, 165)
        Me.fctr.Name = "fctr"
        Me.fctr.Size = New System.Drawing.Size(150, 20)
        Me.fctr.TabIndex = 18
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(490, 168)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(49, 13)
        Me.Label18.TabIndex = 135
        Me.Label18.Text = "Comanda"
        '
        'ford
        '
        Me.ford.Location = New System.Drawing.Point(545, 165)
        Me.ford.Name = "ford"
        Me.ford.Size = New System.Drawing.Size(195, 20)
        Me.ford.TabIndex = 19
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_nume, Me.col_cant, Me.col_um, Me.col_pret, Me.col_tva, Me.col_val})
        Me.DataGridView1.Location = New System.Drawing.Point(12, 200)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersWidth = 25
        Me.DataGridView1.Size = New System.Drawing.Size(728, 270)
        Me.DataGridView1.TabIndex = 20
        '
        'col_nume
        '
        Me.col_nume.HeaderText = "Denumire"
        Me.col_nume.Name = "col_nume"
        Me.col_nume.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_nume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        '
        'col_cant
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_cant.DefaultCellStyle = DataGridViewCellStyle1
        Me.col_cant.HeaderText = "Cantitate"
        Me.col_cant.Name = "col_cant"
        Me.col_cant.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_cant.Width = 70
        '
        'col_um
        '
        Me.col_um.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.col_um.HeaderText = "UM"
        Me.col_um.Name = "col_um"
        Me.col_um.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_um.Width = 110
        '
        'col_pret
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_pret.DefaultCellStyle = DataGridViewCellStyle2
        Me.col_pret.HeaderText = "Preț unitar"
        Me.col_pret.Name = "col_pret"
        Me.col_pret.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_pret.Width = 80
        '
        'col_tva
        '
        Me.col_tva.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.col_tva.HeaderText = "TVA"
        Me.col_tva.Name = "col_tva"
        Me.col_tva.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_tva.Width = 130
        '
        'col_val
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_val.DefaultCellStyle = DataGridViewCellStyle3
        Me.col_val.HeaderText = "Valoare"
        Me.col_val.Name = "col_val"
        Me.col_val.ReadOnly = True
        Me.col_val.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_val.Width = 80
        '
        'ftotal
        '
        Me.ftotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ftotal.Location = New System.Drawing.Point(12, 480)
        Me.ftotal.Name = "ftotal"
        Me.ftotal.Size = New System.Drawing.Size(560, 30)
        Me.ftotal.TabIndex = 200
        Me.ftotal.Text = "..."
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(594, 478)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 21
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Salvează"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Renunță"
        '
        'Dialog26
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(752, 516)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ftotal)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.ford)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.fctr)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.fcurs)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.fmon)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.fscad)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.fdata)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.fnr)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.fstr_c)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.floc_c)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.fjud_c)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.fnume_c)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.fplatitor)
        Me.Controls.Add(Me.ftara_c)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.fcui_c)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.fstr_f)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.floc_f)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.fjud_f)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.fiban)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ffirma)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(768, 400)
        Me.Name = "Dialog26"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Compune factură"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ffirma As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents fiban As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents fjud_f As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents floc_f As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents fstr_f As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents fcui_c As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ftara_c As System.Windows.Forms.TextBox
    Friend WithEvents fplatitor As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents fnume_c As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents fjud_c As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents floc_c As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents fstr_c As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents fnr As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents fdata As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents fscad As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents fmon As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents fcurs As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents fctr As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ford As System.Windows.Forms.TextBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents col_nume As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_cant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_um As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents col_pret As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_tva As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents col_val As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ftotal As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
