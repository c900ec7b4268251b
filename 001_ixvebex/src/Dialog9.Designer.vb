<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Dialog9
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle56 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle57 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle58 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle59 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle60 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle61 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle62 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle63 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btngenPDF = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.fnrdoc = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.fdata = New System.Windows.Forms.DateTimePicker()
        Me.fiban = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ftrez = New System.Windows.Forms.ComboBox()
        Me.fsum = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ftpd = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ffinal = New System.Windows.Forms.RadioButton()
        Me.fdifri = New System.Windows.Forms.RadioButton()
        Me.vftrez = New System.Windows.Forms.PictureBox()
        Me.vfiban = New System.Windows.Forms.PictureBox()
        Me.vfnrdoc = New System.Windows.Forms.PictureBox()
        Me.fest = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ftip = New System.Windows.Forms.ComboBox()
        Me.fnn = New System.Windows.Forms.CheckBox()
        Me.reloadibans = New System.Windows.Forms.PictureBox()
        Me.cudata = New System.Windows.Forms.CheckBox()
        Me.fsu = New System.Windows.Forms.CheckBox()
        Me.cb2pp = New System.Windows.Forms.CheckBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.luna = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnemail = New System.Windows.Forms.Button()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.ido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.obiect = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.plreset = New System.Windows.Forms.Button()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.selluna = New System.Windows.Forms.ComboBox()
        Me.selvector = New System.Windows.Forms.CheckBox()
        Me.bugets = New System.Windows.Forms.ComboBox()
        Me.btnaddrd = New System.Windows.Forms.Button()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.btnsms = New System.Windows.Forms.Button()
        Me.btncopytxt = New System.Windows.Forms.Button()
        Me.vbugets = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.vftrez, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfiban, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnrdoc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.reloadibans, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vbugets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btngenPDF
        '
        Me.btngenPDF.Image = Global.ixvebex.My.Resources.Resources.pdf
        Me.btngenPDF.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btngenPDF.Location = New System.Drawing.Point(56, 168)
        Me.btngenPDF.Name = "btngenPDF"
        Me.btngenPDF.Size = New System.Drawing.Size(99, 24)
        Me.btngenPDF.TabIndex = 14
        Me.btngenPDF.Text = "       Generează"
        Me.btngenPDF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 52
        Me.Label2.Text = "IBAN"
        '
        'fnrdoc
        '
        Me.fnrdoc.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnrdoc.Location = New System.Drawing.Point(57, 84)
        Me.fnrdoc.Name = "fnrdoc"
        Me.fnrdoc.Size = New System.Drawing.Size(50, 20)
        Me.fnrdoc.TabIndex = 9
        Me.fnrdoc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(107, 87)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 13)
        Me.Label5.TabIndex = 59
        Me.Label5.Text = "din"
        '
        'fdata
        '
        Me.fdata.CustomFormat = "dd.MM.yyyy"
        Me.fdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fdata.Location = New System.Drawing.Point(152, 84)
        Me.fdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.fdata.MinDate = New Date(2017, 1, 1, 0, 0, 0, 0)
        Me.fdata.Name = "fdata"
        Me.fdata.Size = New System.Drawing.Size(102, 20)
        Me.fdata.TabIndex = 11
        Me.fdata.Value = New Date(2017, 1, 1, 0, 0, 0, 0)
        '
        'fiban
        '
        Me.fiban.FormattingEnabled = True
        Me.fiban.Location = New System.Drawing.Point(57, 105)
        Me.fiban.Name = "fiban"
        Me.fiban.Size = New System.Drawing.Size(197, 21)
        Me.fiban.TabIndex = 12
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(4, 130)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(54, 13)
        Me.Label13.TabIndex = 58
        Me.Label13.Text = "Trezorerie"
        '
        'ftrez
        '
        Me.ftrez.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ftrez.DropDownWidth = 56
        Me.ftrez.FormattingEnabled = True
        Me.ftrez.Location = New System.Drawing.Point(57, 127)
        Me.ftrez.Name = "ftrez"
        Me.ftrez.Size = New System.Drawing.Size(197, 21)
        Me.ftrez.TabIndex = 13
        '
        'fsum
        '
        Me.fsum.AutoSize = True
        Me.fsum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fsum.ForeColor = System.Drawing.Color.Green
        Me.fsum.Location = New System.Drawing.Point(183, 285)
        Me.fsum.Name = "fsum"
        Me.fsum.Size = New System.Drawing.Size(11, 13)
        Me.fsum.TabIndex = 66
        Me.fsum.Text = "."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 67
        Me.Label1.Text = "Număr"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btngenPDF)
        Me.Panel1.Controls.Add(Me.ftpd)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.vftrez)
        Me.Panel1.Controls.Add(Me.vfiban)
        Me.Panel1.Controls.Add(Me.vfnrdoc)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.fest)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.fdata)
        Me.Panel1.Controls.Add(Me.ftip)
        Me.Panel1.Controls.Add(Me.fnn)
        Me.Panel1.Controls.Add(Me.fnrdoc)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.reloadibans)
        Me.Panel1.Controls.Add(Me.fiban)
        Me.Panel1.Controls.Add(Me.cudata)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.fsu)
        Me.Panel1.Controls.Add(Me.ftrez)
        Me.Panel1.Controls.Add(Me.cb2pp)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Location = New System.Drawing.Point(511, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(282, 194)
        Me.Panel1.TabIndex = 4
        '
        'ftpd
        '
        Me.ftpd.AutoSize = True
        Me.ftpd.Location = New System.Drawing.Point(125, 151)
        Me.ftpd.Name = "ftpd"
        Me.ftpd.Size = New System.Drawing.Size(112, 17)
        Me.ftpd.TabIndex = 166
        Me.ftpd.Text = "într-un singur PDF"
        Me.ftpd.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ffinal)
        Me.Panel2.Controls.Add(Me.fdifri)
        Me.Panel2.Location = New System.Drawing.Point(1, 38)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(271, 24)
        Me.Panel2.TabIndex = 165
        Me.Panel2.Visible = False
        '
        'ffinal
        '
        Me.ffinal.AutoSize = True
        Me.ffinal.Location = New System.Drawing.Point(164, 3)
        Me.ffinal.Name = "ffinal"
        Me.ffinal.Size = New System.Drawing.Size(89, 17)
        Me.ffinal.TabIndex = 165
        Me.ffinal.Text = "Valoare finală"
        Me.ffinal.UseVisualStyleBackColor = True
        '
        'fdifri
        '
        Me.fdifri.AutoSize = True
        Me.fdifri.Checked = True
        Me.fdifri.Location = New System.Drawing.Point(2, 3)
        Me.fdifri.Name = "fdifri"
        Me.fdifri.Size = New System.Drawing.Size(157, 17)
        Me.fdifri.TabIndex = 164
        Me.fdifri.TabStop = True
        Me.fdifri.Text = "Diferență rectificativă-inițială"
        Me.fdifri.UseVisualStyleBackColor = True
        '
        'vftrez
        '
        Me.vftrez.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vftrez.Location = New System.Drawing.Point(256, 130)
        Me.vftrez.Name = "vftrez"
        Me.vftrez.Size = New System.Drawing.Size(16, 16)
        Me.vftrez.TabIndex = 163
        Me.vftrez.TabStop = False
        Me.vftrez.Tag = "Selecție obligatorie"
        Me.vftrez.Visible = False
        '
        'vfiban
        '
        Me.vfiban.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vfiban.Location = New System.Drawing.Point(256, 108)
        Me.vfiban.Name = "vfiban"
        Me.vfiban.Size = New System.Drawing.Size(16, 16)
        Me.vfiban.TabIndex = 162
        Me.vfiban.TabStop = False
        Me.vfiban.Tag = "Exact 24 caractere A-Z 0-9"
        Me.vfiban.Visible = False
        '
        'vfnrdoc
        '
        Me.vfnrdoc.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vfnrdoc.Location = New System.Drawing.Point(109, 87)
        Me.vfnrdoc.Name = "vfnrdoc"
        Me.vfnrdoc.Size = New System.Drawing.Size(16, 16)
        Me.vfnrdoc.TabIndex = 161
        Me.vfnrdoc.TabStop = False
        Me.vfnrdoc.Tag = "1-9 caractere 0-9"
        Me.vfnrdoc.Visible = False
        '
        'fest
        '
        Me.fest.AutoSize = True
        Me.fest.Location = New System.Drawing.Point(3, 23)
        Me.fest.Name = "fest"
        Me.fest.Size = New System.Drawing.Size(177, 17)
        Me.fest.TabIndex = 7
        Me.fest.Text = "Include sume estimate din D212"
        Me.fest.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(22, 13)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "Tip"
        '
        'ftip
        '
        Me.ftip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ftip.DropDownWidth = 56
        Me.ftip.FormattingEnabled = True
        Me.ftip.Location = New System.Drawing.Point(57, 62)
        Me.ftip.Name = "ftip"
        Me.ftip.Size = New System.Drawing.Size(197, 21)
        Me.ftip.TabIndex = 8
        '
        'fnn
        '
        Me.fnn.AutoSize = True
        Me.fnn.Checked = True
        Me.fnn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fnn.Location = New System.Drawing.Point(185, 3)
        Me.fnn.Name = "fnn"
        Me.fnn.Size = New System.Drawing.Size(67, 17)
        Me.fnn.TabIndex = 6
        Me.fnn.Text = "Valori ≠0"
        Me.fnn.UseVisualStyleBackColor = True
        '
        'reloadibans
        '
        Me.reloadibans.Image = Global.ixvebex.My.Resources.Resources.refresh
        Me.reloadibans.Location = New System.Drawing.Point(40, 107)
        Me.reloadibans.Name = "reloadibans"
        Me.reloadibans.Size = New System.Drawing.Size(16, 16)
        Me.reloadibans.TabIndex = 77
        Me.reloadibans.TabStop = False
        '
        'cudata
        '
        Me.cudata.AutoSize = True
        Me.cudata.Checked = True
        Me.cudata.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cudata.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cudata.Location = New System.Drawing.Point(137, 87)
        Me.cudata.Name = "cudata"
        Me.cudata.Size = New System.Drawing.Size(74, 16)
        Me.cudata.TabIndex = 10
        Me.cudata.Text = "Include data"
        Me.cudata.UseVisualStyleBackColor = True
        '
        'fsu
        '
        Me.fsu.AutoSize = True
        Me.fsu.Checked = True
        Me.fsu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fsu.Location = New System.Drawing.Point(3, 3)
        Me.fsu.Name = "fsu"
        Me.fsu.Size = New System.Drawing.Size(156, 17)
        Me.fsu.TabIndex = 5
        Me.fsu.Text = "Însumare după cod bugetar"
        Me.fsu.UseVisualStyleBackColor = True
        '
        'cb2pp
        '
        Me.cb2pp.AutoSize = True
        Me.cb2pp.Checked = True
        Me.cb2pp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cb2pp.Location = New System.Drawing.Point(3, 151)
        Me.cb2pp.Name = "cb2pp"
        Me.cb2pp.Size = New System.Drawing.Size(120, 17)
        Me.cb2pp.TabIndex = 15
        Me.cb2pp.Text = "2 exemplare/pagină"
        Me.cb2pp.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle56.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle56.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle56.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle56.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle56.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle56.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle56.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle56
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.luna, Me.tip, Me.data, Me.pl})
        DataGridViewCellStyle57.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle57.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle57.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle57.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle57.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle57.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle57.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle57
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(8, 12)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle58.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle58.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle58.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle58.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle58.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle58.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle58.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle58
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(250, 260)
        Me.DataGridView1.TabIndex = 2
        Me.DataGridView1.TabStop = False
        '
        'id
        '
        Me.id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.id.FillWeight = 50.0!
        Me.id.HeaderText = "id"
        Me.id.Name = "id"
        Me.id.ReadOnly = True
        Me.id.Visible = False
        Me.id.Width = 50
        '
        'sel
        '
        Me.sel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.sel.FillWeight = 20.0!
        Me.sel.HeaderText = ""
        Me.sel.Name = "sel"
        Me.sel.ReadOnly = True
        Me.sel.Width = 20
        '
        'luna
        '
        Me.luna.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.luna.FillWeight = 50.0!
        Me.luna.HeaderText = "Luna"
        Me.luna.Name = "luna"
        Me.luna.ReadOnly = True
        Me.luna.Width = 50
        '
        'tip
        '
        Me.tip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.tip.FillWeight = 45.0!
        Me.tip.HeaderText = "Tip"
        Me.tip.Name = "tip"
        Me.tip.ReadOnly = True
        Me.tip.Width = 45
        '
        'data
        '
        Me.data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.data.FillWeight = 73.21127!
        Me.data.HeaderText = "Data"
        Me.data.Name = "data"
        Me.data.ReadOnly = True
        '
        'pl
        '
        Me.pl.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle59.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.pl.DefaultCellStyle = DataGridViewCellStyle59
        Me.pl.HeaderText = "Plăți"
        Me.pl.MinimumWidth = 20
        Me.pl.Name = "pl"
        Me.pl.ReadOnly = True
        Me.pl.Width = 50
        '
        'btnemail
        '
        Me.btnemail.Location = New System.Drawing.Point(567, 210)
        Me.btnemail.Name = "btnemail"
        Me.btnemail.Size = New System.Drawing.Size(100, 23)
        Me.btnemail.TabIndex = 16
        Me.btnemail.Text = "Compune email"
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeColumns = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle60.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle60.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle60.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle60.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle60.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle60.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle60.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle60
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ido, Me.obiect, Me.sum})
        DataGridViewCellStyle61.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle61.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle61.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle61.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle61.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle61.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle61.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle61
        Me.DataGridView2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView2.GridColor = System.Drawing.Color.White
        Me.DataGridView2.Location = New System.Drawing.Point(259, 12)
        Me.DataGridView2.Name = "DataGridView2"
        DataGridViewCellStyle62.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle62.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle62.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle62.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle62.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle62.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle62.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle62
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.ShowCellToolTips = False
        Me.DataGridView2.Size = New System.Drawing.Size(250, 260)
        Me.DataGridView2.TabIndex = 3
        Me.DataGridView2.TabStop = False
        '
        'ido
        '
        Me.ido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ido.FillWeight = 50.0!
        Me.ido.HeaderText = "id"
        Me.ido.Name = "ido"
        Me.ido.ReadOnly = True
        Me.ido.Visible = False
        Me.ido.Width = 50
        '
        'obiect
        '
        Me.obiect.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.obiect.FillWeight = 50.0!
        Me.obiect.HeaderText = "Obiect"
        Me.obiect.Name = "obiect"
        Me.obiect.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'sum
        '
        Me.sum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle63.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.sum.DefaultCellStyle = DataGridViewCellStyle63
        Me.sum.FillWeight = 50.0!
        Me.sum.HeaderText = "Suma"
        Me.sum.Name = "sum"
        Me.sum.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.sum.Width = 50
        '
        'plreset
        '
        Me.plreset.Image = Global.ixvebex.My.Resources.Resources.refresh
        Me.plreset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.plreset.Location = New System.Drawing.Point(454, 280)
        Me.plreset.Name = "plreset"
        Me.plreset.Size = New System.Drawing.Size(55, 23)
        Me.plreset.TabIndex = 22
        Me.plreset.Text = "    Reset"
        Me.plreset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.plreset.Visible = False
        '
        'headcb
        '
        Me.headcb.AutoCheck = False
        Me.headcb.AutoSize = True
        Me.headcb.Location = New System.Drawing.Point(11, 17)
        Me.headcb.Name = "headcb"
        Me.headcb.Size = New System.Drawing.Size(15, 14)
        Me.headcb.TabIndex = 1
        Me.headcb.UseVisualStyleBackColor = True
        '
        'selluna
        '
        Me.selluna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.selluna.DropDownWidth = 56
        Me.selluna.FormattingEnabled = True
        Me.selluna.Location = New System.Drawing.Point(6, 281)
        Me.selluna.Name = "selluna"
        Me.selluna.Size = New System.Drawing.Size(75, 21)
        Me.selluna.TabIndex = 19
        Me.selluna.Visible = False
        '
        'selvector
        '
        Me.selvector.AutoSize = True
        Me.selvector.Location = New System.Drawing.Point(84, 284)
        Me.selvector.Name = "selvector"
        Me.selvector.Size = New System.Drawing.Size(98, 17)
        Me.selvector.TabIndex = 20
        Me.selvector.Text = "Conform vector"
        Me.selvector.UseVisualStyleBackColor = True
        Me.selvector.Visible = False
        '
        'bugets
        '
        Me.bugets.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.bugets.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.bugets.FormattingEnabled = True
        Me.bugets.Location = New System.Drawing.Point(6, 281)
        Me.bugets.Name = "bugets"
        Me.bugets.Size = New System.Drawing.Size(360, 21)
        Me.bugets.TabIndex = 23
        Me.bugets.Visible = False
        '
        'btnaddrd
        '
        Me.btnaddrd.Image = Global.ixvebex.My.Resources.Resources.asterisk
        Me.btnaddrd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnaddrd.Location = New System.Drawing.Point(388, 280)
        Me.btnaddrd.Name = "btnaddrd"
        Me.btnaddrd.Size = New System.Drawing.Size(67, 23)
        Me.btnaddrd.TabIndex = 21
        Me.btnaddrd.Text = "     Adaugă"
        Me.btnaddrd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(568, 233)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(98, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 128
        Me.pgr.Visible = False
        '
        'btnsms
        '
        Me.btnsms.Location = New System.Drawing.Point(666, 210)
        Me.btnsms.Name = "btnsms"
        Me.btnsms.Size = New System.Drawing.Size(100, 23)
        Me.btnsms.TabIndex = 17
        Me.btnsms.Text = "Compune SMS"
        '
        'btncopytxt
        '
        Me.btncopytxt.Location = New System.Drawing.Point(666, 232)
        Me.btncopytxt.Name = "btncopytxt"
        Me.btncopytxt.Size = New System.Drawing.Size(100, 23)
        Me.btncopytxt.TabIndex = 18
        Me.btncopytxt.Text = "Copiază text"
        '
        'vbugets
        '
        Me.vbugets.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vbugets.Location = New System.Drawing.Point(368, 284)
        Me.vbugets.Name = "vbugets"
        Me.vbugets.Size = New System.Drawing.Size(16, 16)
        Me.vbugets.TabIndex = 163
        Me.vbugets.TabStop = False
        Me.vbugets.Tag = "Cont IBAN Trezorerie sau element din listă"
        Me.vbugets.Visible = False
        '
        'Dialog9
        '
        Me.AcceptButton = Me.btngenPDF
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 312)
        Me.Controls.Add(Me.bugets)
        Me.Controls.Add(Me.vbugets)
        Me.Controls.Add(Me.btncopytxt)
        Me.Controls.Add(Me.btnsms)
        Me.Controls.Add(Me.pgr)
        Me.Controls.Add(Me.btnaddrd)
        Me.Controls.Add(Me.selvector)
        Me.Controls.Add(Me.selluna)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.plreset)
        Me.Controls.Add(Me.btnemail)
        Me.Controls.Add(Me.DataGridView2)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.fsum)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog9"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Generează document de plată"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.vftrez, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfiban, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnrdoc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.reloadibans, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vbugets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btngenPDF As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents fnrdoc As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents fdata As DateTimePicker
    Friend WithEvents fiban As ComboBox
    Friend WithEvents fsum As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents ftrez As ComboBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents btnemail As Button
    Friend WithEvents fsu As CheckBox
    Friend WithEvents DataGridView2 As DataGridView
    Friend WithEvents plreset As Button
    Friend WithEvents fnn As CheckBox
    Friend WithEvents headcb As CheckBox
    Friend WithEvents cudata As CheckBox
    Friend WithEvents cb2pp As CheckBox
    Friend WithEvents reloadibans As PictureBox
    Friend WithEvents ido As DataGridViewTextBoxColumn
    Friend WithEvents obiect As DataGridViewTextBoxColumn
    Friend WithEvents sum As DataGridViewTextBoxColumn
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents selluna As ComboBox
    Friend WithEvents selvector As CheckBox
    Friend WithEvents bugets As ComboBox
    Friend WithEvents btnaddrd As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents ftip As ComboBox
    Friend WithEvents pgr As ProgressBar
    Friend WithEvents btnsms As Button
    Friend WithEvents btncopytxt As Button
    Friend WithEvents fest As CheckBox
    Friend WithEvents vfnrdoc As PictureBox
    Friend WithEvents vfiban As PictureBox
    Friend WithEvents vftrez As PictureBox
    Friend WithEvents id As DataGridViewTextBoxColumn
    Friend WithEvents sel As DataGridViewCheckBoxColumn
    Friend WithEvents luna As DataGridViewTextBoxColumn
    Friend WithEvents tip As DataGridViewTextBoxColumn
    Friend WithEvents data As DataGridViewTextBoxColumn
    Friend WithEvents pl As DataGridViewTextBoxColumn
    Friend WithEvents vbugets As PictureBox
    Friend WithEvents fdifri As RadioButton
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ffinal As RadioButton
    Friend WithEvents ftpd As CheckBox
End Class
