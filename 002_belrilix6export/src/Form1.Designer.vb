Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ffirma = New System.Windows.Forms.ComboBox()
        Me.fluna = New System.Windows.Forms.ComboBox()
        Me.bexport = New System.Windows.Forms.Button()
        Me.StatusLabel2 = New System.Windows.Forms.Label()
        Me.ProgressIndicator = New System.Windows.Forms.ProgressBar()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.amsel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.IdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amgest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amclient = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amacti = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasalei = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VatZeroColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VatFiveColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VatNineColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VatNineteenColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ampl9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.amcasa9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.wmgest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm371ZeroColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm378ZeroColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm371FiveColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm378FiveColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm371NineColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm378NineColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm371NineteenColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Wm378NineteenColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.HeaderCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.bpreluare = New System.Windows.Forms.Button()
        Me.bsalvare = New System.Windows.Forms.Button()
        Me.fiesiri = New System.Windows.Forms.CheckBox()
        Me.bsterge = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fsoft = New System.Windows.Forms.ComboBox()
        Me.fzzero = New System.Windows.Forms.CheckBox()
        Me.NoNuiCheckBox = New System.Windows.Forms.CheckBox()
        Me.LocationButton = New System.Windows.Forms.Button()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ffirma
        '
        Me.ffirma.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ffirma.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ffirma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ffirma.DropDownWidth = 500
        Me.ffirma.FormattingEnabled = True
        Me.ffirma.Location = New System.Drawing.Point(10, 12)
        Me.ffirma.Name = "ffirma"
        Me.ffirma.Size = New System.Drawing.Size(332, 21)
        Me.ffirma.TabIndex = 0
        '
        'fluna
        '
        Me.fluna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fluna.FormattingEnabled = True
        Me.fluna.Location = New System.Drawing.Point(343, 12)
        Me.fluna.Name = "fluna"
        Me.fluna.Size = New System.Drawing.Size(80, 21)
        Me.fluna.TabIndex = 1
        '
        'bexport
        '
        Me.bexport.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.bexport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.bexport.Location = New System.Drawing.Point(254, 226)
        Me.bexport.Name = "bexport"
        Me.bexport.Size = New System.Drawing.Size(90, 23)
        Me.bexport.TabIndex = 11
        Me.bexport.Text = "Start Export"
        Me.bexport.UseVisualStyleBackColor = True
        '
        'StatusLabel2
        '
        Me.StatusLabel2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.StatusLabel2.AutoSize = True
        Me.StatusLabel2.Location = New System.Drawing.Point(449, 231)
        Me.StatusLabel2.Name = "sta"
        Me.StatusLabel2.Size = New System.Drawing.Size(16, 13)
        Me.StatusLabel2.TabIndex = 3
        Me.StatusLabel2.Text = "..."
        '
        'ProgressIndicator
        '
        Me.ProgressIndicator.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ProgressIndicator.Location = New System.Drawing.Point(344, 227)
        Me.ProgressIndicator.Name = "pgr"
        Me.ProgressIndicator.Size = New System.Drawing.Size(90, 21)
        Me.ProgressIndicator.TabIndex = 11
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.amsel, Me.IdColumn, Me.amgest, Me.amclient, Me.amacti, Me.amcasalei, Me.VatZeroColumn, Me.VatFiveColumn, Me.VatNineColumn, Me.VatNineteenColumn, Me.ampl1, Me.amcasa1, Me.ampl2, Me.amcasa2, Me.ampl3, Me.amcasa3, Me.ampl4, Me.amcasa4, Me.ampl5, Me.amcasa5, Me.ampl6, Me.amcasa6, Me.ampl7, Me.amcasa7, Me.ampl8, Me.amcasa8, Me.ampl9, Me.amcasa9})
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Left
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(10, 0)
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(331, 183)
        Me.DataGridView1.TabIndex = 6
        Me.DataGridView1.TabStop = False
        '
        'amsel
        '
        Me.amsel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amsel.FillWeight = 20.0!
        Me.amsel.Frozen = True
        Me.amsel.HeaderText = ""
        Me.amsel.Name = "amsel"
        Me.amsel.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.amsel.Width = 20
        '
        'IdColumn
        '
        Me.IdColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.IdColumn.FillWeight = 68.0!
        Me.IdColumn.Frozen = True
        Me.IdColumn.HeaderText = "AMEF"
        Me.IdColumn.Name = "amid"
        Me.IdColumn.ReadOnly = True
        Me.IdColumn.Width = 68
        '
        'amgest
        '
        Me.amgest.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.amgest.FillWeight = 68.0!
        Me.amgest.HeaderText = "Gestiune"
        Me.amgest.MinimumWidth = 68
        Me.amgest.Name = "amgest"
        '
        'amclient
        '
        Me.amclient.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amclient.FillWeight = 50.0!
        Me.amclient.HeaderText = "Client"
        Me.amclient.Name = "amclient"
        Me.amclient.Width = 50
        '
        'amacti
        '
        Me.amacti.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amacti.FillWeight = 50.0!
        Me.amacti.HeaderText = "Activitate"
        Me.amacti.Name = "amacti"
        Me.amacti.Width = 50
        '
        'amcasalei
        '
        Me.amcasalei.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasalei.FillWeight = 60.0!
        Me.amcasalei.HeaderText = "CasaLei"
        Me.amcasalei.Name = "amcasalei"
        Me.amcasalei.Width = 60
        '
        'VatZeroColumn
        '
        Me.VatZeroColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.VatZeroColumn.FillWeight = 50.0!
        Me.VatZeroColumn.HeaderText = "TVA0%"
        Me.VatZeroColumn.Name = "amtva0"
        Me.VatZeroColumn.Width = 50
        '
        'VatFiveColumn
        '
        Me.VatFiveColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.VatFiveColumn.FillWeight = 50.0!
        Me.VatFiveColumn.HeaderText = "TVA5%"
        Me.VatFiveColumn.Name = "amtva5"
        Me.VatFiveColumn.Width = 50
        '
        'VatNineColumn
        '
        Me.VatNineColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.VatNineColumn.FillWeight = 50.0!
        Me.VatNineColumn.HeaderText = "TVA9%"
        Me.VatNineColumn.Name = "amtva9"
        Me.VatNineColumn.Width = 50
        '
        'VatNineteenColumn
        '
        Me.VatNineteenColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.VatNineteenColumn.FillWeight = 50.0!
        Me.VatNineteenColumn.HeaderText = "TVA19%"
        Me.VatNineteenColumn.Name = "amtva19"
        Me.VatNineteenColumn.Width = 50
        '
        'ampl1
        '
        Me.ampl1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl1.FillWeight = 40.0!
        Me.ampl1.HeaderText = "Card"
        Me.ampl1.Name = "ampl1"
        Me.ampl1.Width = 40
        '
        'amcasa1
        '
        Me.amcasa1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa1.FillWeight = 60.0!
        Me.amcasa1.HeaderText = "CasaCard"
        Me.amcasa1.Name = "amcasa1"
        Me.amcasa1.Width = 60
        '
        'ampl2
        '
        Me.ampl2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl2.FillWeight = 40.0!
        Me.ampl2.HeaderText = "Avans"
        Me.ampl2.Name = "ampl2"
        Me.ampl2.Width = 40
        '
        'amcasa2
        '
        Me.amcasa2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa2.FillWeight = 60.0!
        Me.amcasa2.HeaderText = "CasaAvans"
        Me.amcasa2.Name = "amcasa2"
        Me.amcasa2.Width = 60
        '
        'ampl3
        '
        Me.ampl3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl3.FillWeight = 40.0!
        Me.ampl3.HeaderText = "Numerar"
        Me.ampl3.Name = "ampl3"
        Me.ampl3.Width = 40
        '
        'amcasa3
        '
        Me.amcasa3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa3.FillWeight = 60.0!
        Me.amcasa3.HeaderText = "CasaNumerar"
        Me.amcasa3.Name = "amcasa3"
        Me.amcasa3.Width = 60
        '
        'ampl4
        '
        Me.ampl4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl4.FillWeight = 40.0!
        Me.ampl4.HeaderText = "Tichete"
        Me.ampl4.Name = "ampl4"
        Me.ampl4.Width = 40
        '
        'amcasa4
        '
        Me.amcasa4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa4.FillWeight = 60.0!
        Me.amcasa4.HeaderText = "CasaTichete"
        Me.amcasa4.Name = "amcasa4"
        Me.amcasa4.Width = 60
        '
        'ampl5
        '
        Me.ampl5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl5.FillWeight = 40.0!
        Me.ampl5.HeaderText = "BonVal"
        Me.ampl5.Name = "ampl5"
        Me.ampl5.Width = 40
        '
        'amcasa5
        '
        Me.amcasa5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa5.FillWeight = 60.0!
        Me.amcasa5.HeaderText = "CasaBonVal"
        Me.amcasa5.Name = "amcasa5"
        Me.amcasa5.Width = 60
        '
        'ampl6
        '
        Me.ampl6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl6.FillWeight = 40.0!
        Me.ampl6.HeaderText = "Voucher"
        Me.ampl6.Name = "ampl6"
        Me.ampl6.Width = 40
        '
        'amcasa6
        '
        Me.amcasa6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa6.FillWeight = 60.0!
        Me.amcasa6.HeaderText = "CasaVoucher"
        Me.amcasa6.Name = "amcasa6"
        Me.amcasa6.Width = 60
        '
        'ampl7
        '
        Me.ampl7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl7.FillWeight = 40.0!
        Me.ampl7.HeaderText = "Credit"
        Me.ampl7.Name = "ampl7"
        Me.ampl7.Width = 40
        '
        'amcasa7
        '
        Me.amcasa7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa7.FillWeight = 60.0!
        Me.amcasa7.HeaderText = "CasaCredit"
        Me.amcasa7.Name = "amcasa7"
        Me.amcasa7.Width = 60
        '
        'ampl8
        '
        Me.ampl8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl8.FillWeight = 40.0!
        Me.ampl8.HeaderText = "Modern"
        Me.ampl8.Name = "ampl8"
        Me.ampl8.Width = 40
        '
        'amcasa8
        '
        Me.amcasa8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa8.FillWeight = 60.0!
        Me.amcasa8.HeaderText = "CasaModern"
        Me.amcasa8.Name = "amcasa8"
        Me.amcasa8.Width = 60
        '
        'ampl9
        '
        Me.ampl9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ampl9.FillWeight = 40.0!
        Me.ampl9.HeaderText = "Altele"
        Me.ampl9.Name = "ampl9"
        Me.ampl9.Width = 40
        '
        'amcasa9
        '
        Me.amcasa9.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.amcasa9.FillWeight = 60.0!
        Me.amcasa9.HeaderText = "CasaAltele"
        Me.amcasa9.Name = "amcasa9"
        Me.amcasa9.Width = 60
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle17
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.wmgest, Me.Wm371ZeroColumn, Me.Wm378ZeroColumn, Me.Wm371FiveColumn, Me.Wm378FiveColumn, Me.Wm371NineColumn, Me.Wm378NineColumn, Me.Wm371NineteenColumn, Me.Wm378NineteenColumn})
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle18
        Me.DataGridView2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DataGridView2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView2.GridColor = System.Drawing.Color.White
        Me.DataGridView2.Location = New System.Drawing.Point(343, 0)
        Me.DataGridView2.Name = "DataGridView2"
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.ShowCellToolTips = False
        Me.DataGridView2.Size = New System.Drawing.Size(331, 183)
        Me.DataGridView2.TabIndex = 7
        Me.DataGridView2.TabStop = False
        '
        'wmgest
        '
        Me.wmgest.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.wmgest.FillWeight = 68.0!
        Me.wmgest.Frozen = True
        Me.wmgest.HeaderText = "Gestiune"
        Me.wmgest.Name = "wmgest"
        Me.wmgest.ReadOnly = True
        Me.wmgest.Width = 68
        '
        'Wm371ZeroColumn
        '
        Me.Wm371ZeroColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm371ZeroColumn.FillWeight = 60.0!
        Me.Wm371ZeroColumn.HeaderText = "371_0%"
        Me.Wm371ZeroColumn.Name = "wm371_0"
        Me.Wm371ZeroColumn.Width = 60
        '
        'Wm378ZeroColumn
        '
        Me.Wm378ZeroColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm378ZeroColumn.FillWeight = 60.0!
        Me.Wm378ZeroColumn.HeaderText = "378_0%"
        Me.Wm378ZeroColumn.Name = "wm378_0"
        Me.Wm378ZeroColumn.Width = 60
        '
        'Wm371FiveColumn
        '
        Me.Wm371FiveColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm371FiveColumn.FillWeight = 60.0!
        Me.Wm371FiveColumn.HeaderText = "371_5%"
        Me.Wm371FiveColumn.Name = "wm371_5"
        Me.Wm371FiveColumn.Width = 60
        '
        'Wm378FiveColumn
        '
        Me.Wm378FiveColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm378FiveColumn.FillWeight = 60.0!
        Me.Wm378FiveColumn.HeaderText = "378_5%"
        Me.Wm378FiveColumn.Name = "wm378_5"
        Me.Wm378FiveColumn.Width = 60
        '
        'Wm371NineColumn
        '
        Me.Wm371NineColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm371NineColumn.FillWeight = 60.0!
        Me.Wm371NineColumn.HeaderText = "371_9%"
        Me.Wm371NineColumn.Name = "wm371_9"
        Me.Wm371NineColumn.Width = 60
        '
        'Wm378NineColumn
        '
        Me.Wm378NineColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm378NineColumn.FillWeight = 60.0!
        Me.Wm378NineColumn.HeaderText = "378_9%"
        Me.Wm378NineColumn.Name = "wm378_9"
        Me.Wm378NineColumn.Width = 60
        '
        'Wm371NineteenColumn
        '
        Me.Wm371NineteenColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm371NineteenColumn.FillWeight = 60.0!
        Me.Wm371NineteenColumn.HeaderText = "371_19%"
        Me.Wm371NineteenColumn.Name = "wm371_19"
        Me.Wm371NineteenColumn.Width = 60
        '
        'Wm378NineteenColumn
        '
        Me.Wm378NineteenColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Wm378NineteenColumn.FillWeight = 60.0!
        Me.Wm378NineteenColumn.HeaderText = "378_19%"
        Me.Wm378NineteenColumn.Name = "wm378_19"
        Me.Wm378NineteenColumn.Width = 60
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(684, 35)
        Me.Label1.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.HeaderCheckBox)
        Me.Panel1.Controls.Add(Me.DataGridView1)
        Me.Panel1.Controls.Add(Me.DataGridView2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 35)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.Panel1.Size = New System.Drawing.Size(684, 183)
        Me.Panel1.TabIndex = 10
        '
        'HeaderCheckBox
        '
        Me.HeaderCheckBox.AutoCheck = False
        Me.HeaderCheckBox.AutoSize = True
        Me.HeaderCheckBox.Location = New System.Drawing.Point(13, 5)
        Me.HeaderCheckBox.Name = "headcb"
        Me.HeaderCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.HeaderCheckBox.TabIndex = 3
        Me.HeaderCheckBox.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label2.Location = New System.Drawing.Point(0, 218)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(684, 43)
        Me.Label2.TabIndex = 11
        '
        'bpreluare
        '
        Me.bpreluare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bpreluare.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.bpreluare.Location = New System.Drawing.Point(10, 226)
        Me.bpreluare.Name = "bpreluare"
        Me.bpreluare.Size = New System.Drawing.Size(77, 23)
        Me.bpreluare.TabIndex = 8
        Me.bpreluare.Text = "Preluare conturi"
        Me.bpreluare.UseVisualStyleBackColor = True
        '
        'bsalvare
        '
        Me.bsalvare.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bsalvare.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.bsalvare.Location = New System.Drawing.Point(86, 226)
        Me.bsalvare.Name = "bsalvare"
        Me.bsalvare.Size = New System.Drawing.Size(77, 23)
        Me.bsalvare.TabIndex = 9
        Me.bsalvare.Text = "Salvare conturi"
        Me.bsalvare.UseVisualStyleBackColor = True
        '
        'fiesiri
        '
        Me.fiesiri.AutoSize = True
        Me.fiesiri.Location = New System.Drawing.Point(623, 15)
        Me.fiesiri.Name = "fiesiri"
        Me.fiesiri.Size = New System.Drawing.Size(46, 17)
        Me.fiesiri.TabIndex = 5
        Me.fiesiri.Text = "ieșiri"
        Me.fiesiri.UseVisualStyleBackColor = True
        '
        'bsterge
        '
        Me.bsterge.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bsterge.ForeColor = System.Drawing.Color.Red
        Me.bsterge.Location = New System.Drawing.Point(584, 226)
        Me.bsterge.Name = "bsterge"
        Me.bsterge.Size = New System.Drawing.Size(90, 23)
        Me.bsterge.TabIndex = 12
        Me.bsterge.Text = "Șterge Export"
        Me.bsterge.UseVisualStyleBackColor = True
        '
        'fsoft
        '
        Me.fsoft.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fsoft.FormattingEnabled = True
        Me.fsoft.Items.AddRange(New Object() {"", "Altele", "Excel", "Ciel", "Saga", "Winmentor", "WME"})
        Me.fsoft.Location = New System.Drawing.Point(424, 12)
        Me.fsoft.Name = "fsoft"
        Me.fsoft.Size = New System.Drawing.Size(80, 21)
        Me.fsoft.TabIndex = 2
        '
        'fzzero
        '
        Me.fzzero.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.fzzero.AutoSize = True
        Me.fzzero.Location = New System.Drawing.Point(185, 230)
        Me.fzzero.Name = "fzzero"
        Me.fzzero.Size = New System.Drawing.Size(74, 17)
        Me.fzzero.TabIndex = 10
        Me.fzzero.Text = "Valoare≠0"
        Me.fzzero.UseVisualStyleBackColor = True
        '
        'NoNuiCheckBox
        '
        Me.NoNuiCheckBox.AutoSize = True
        Me.NoNuiCheckBox.Location = New System.Drawing.Point(566, 15)
        Me.NoNuiCheckBox.Name = "fznui"
        Me.NoNuiCheckBox.Size = New System.Drawing.Size(58, 17)
        Me.NoNuiCheckBox.TabIndex = 4
        Me.NoNuiCheckBox.Text = "Z+NUI"
        Me.NoNuiCheckBox.UseVisualStyleBackColor = True
        '
        'LocationButton
        '
        Me.LocationButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LocationButton.Image = My.Resources.Resources.folder
        Me.LocationButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LocationButton.Location = New System.Drawing.Point(504, 11)
        Me.LocationButton.Name = "ploc"
        Me.LocationButton.Size = New System.Drawing.Size(60, 23)
        Me.LocationButton.TabIndex = 3
        Me.LocationButton.Text = "Locație"
        Me.LocationButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LocationButton.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 261)
        Me.Controls.Add(Me.LocationButton)
        Me.Controls.Add(Me.fiesiri)
        Me.Controls.Add(Me.NoNuiCheckBox)
        Me.Controls.Add(Me.bexport)
        Me.Controls.Add(Me.fzzero)
        Me.Controls.Add(Me.fsoft)
        Me.Controls.Add(Me.bsterge)
        Me.Controls.Add(Me.bsalvare)
        Me.Controls.Add(Me.bpreluare)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ProgressIndicator)
        Me.Controls.Add(Me.StatusLabel2)
        Me.Controls.Add(Me.fluna)
        Me.Controls.Add(Me.ffirma)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(700, 300)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxveBex - Export date AMEF"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
