<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Dialog25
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
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btntrimite = New System.Windows.Forms.Button()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.fsum = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.firma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.firma_p = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.firma_t = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trvehicul = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tr_data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.recip_uit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.cfirma_p = New System.Windows.Forms.CheckBox()
        Me.cfirma_t = New System.Windows.Forms.CheckBox()
        Me.cvehicul = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cfirma = New System.Windows.Forms.CheckBox()
        Me.ctr_data = New System.Windows.Forms.CheckBox()
        Me.DotNetBarTabcontrol1 = New ixvebex.DotNetBarTabcontrol()
        Me.TabConfirmare = New System.Windows.Forms.TabPage()
        Me.vfrefconfirmare = New System.Windows.Forms.PictureBox()
        Me.frefconfirmare = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.vfobsconfirmare = New System.Windows.Forms.PictureBox()
        Me.fobsconfirmare = New System.Windows.Forms.TextBox()
        Me.ftipconfirmare = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabModificare = New System.Windows.Forms.TabPage()
        Me.ftimpmodificare = New System.Windows.Forms.DateTimePicker()
        Me.vfrefmodificare = New System.Windows.Forms.PictureBox()
        Me.frefmodificare = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.vfnrremorca2 = New System.Windows.Forms.PictureBox()
        Me.fnrremorca2 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.vfnrremorca1 = New System.Windows.Forms.PictureBox()
        Me.fnrremorca1 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.vfnrvehicul = New System.Windows.Forms.PictureBox()
        Me.fnrvehicul = New System.Windows.Forms.TextBox()
        Me.fdatamodificare = New System.Windows.Forms.DateTimePicker()
        Me.vfobsmodificare = New System.Windows.Forms.PictureBox()
        Me.fobsmodificare = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabStergere = New System.Windows.Forms.TabPage()
        Me.vfrefstergere = New System.Windows.Forms.PictureBox()
        Me.frefstergere = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.declPostAvarie = New System.Windows.Forms.CheckBox()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DotNetBarTabcontrol1.SuspendLayout()
        Me.TabConfirmare.SuspendLayout()
        CType(Me.vfrefconfirmare, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfobsconfirmare, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabModificare.SuspendLayout()
        CType(Me.vfrefmodificare, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnrremorca2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnrremorca1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnrvehicul, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfobsmodificare, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStergere.SuspendLayout()
        CType(Me.vfrefstergere, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'btntrimite
        '
        Me.btntrimite.Location = New System.Drawing.Point(302, 427)
        Me.btntrimite.Name = "btntrimite"
        Me.btntrimite.Size = New System.Drawing.Size(100, 23)
        Me.btntrimite.TabIndex = 7
        Me.btntrimite.Text = "Trimite"
        '
        'headcb
        '
        Me.headcb.AutoCheck = False
        Me.headcb.AutoSize = True
        Me.headcb.Location = New System.Drawing.Point(15, 36)
        Me.headcb.Name = "headcb"
        Me.headcb.Size = New System.Drawing.Size(15, 14)
        Me.headcb.TabIndex = 2
        Me.headcb.UseVisualStyleBackColor = True
        '
        'fsum
        '
        Me.fsum.AutoSize = True
        Me.fsum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fsum.ForeColor = System.Drawing.Color.Green
        Me.fsum.Location = New System.Drawing.Point(566, 9)
        Me.fsum.Name = "fsum"
        Me.fsum.Size = New System.Drawing.Size(11, 13)
        Me.fsum.TabIndex = 118
        Me.fsum.Text = "."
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
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.firma, Me.firma_p, Me.firma_t, Me.trvehicul, Me.tr_data, Me.recip_uit})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(12, 31)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(680, 237)
        Me.DataGridView1.TabIndex = 1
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
        'firma
        '
        Me.firma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.firma.FillWeight = 120.0!
        Me.firma.HeaderText = "Nume"
        Me.firma.Name = "firma"
        Me.firma.ReadOnly = True
        Me.firma.Width = 120
        '
        'firma_p
        '
        Me.firma_p.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.firma_p.FillWeight = 120.0!
        Me.firma_p.HeaderText = "Partener"
        Me.firma_p.Name = "firma_p"
        Me.firma_p.ReadOnly = True
        Me.firma_p.Width = 157
        '
        'firma_t
        '
        Me.firma_t.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.firma_t.FillWeight = 120.0!
        Me.firma_t.HeaderText = "Transportator"
        Me.firma_t.Name = "firma_t"
        Me.firma_t.ReadOnly = True
        Me.firma_t.Width = 120
        '
        'trvehicul
        '
        Me.trvehicul.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trvehicul.FillWeight = 60.0!
        Me.trvehicul.HeaderText = "Vehicul"
        Me.trvehicul.Name = "trvehicul"
        Me.trvehicul.ReadOnly = True
        Me.trvehicul.Width = 60
        '
        'tr_data
        '
        Me.tr_data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.tr_data.FillWeight = 63.0!
        Me.tr_data.HeaderText = "DataTr"
        Me.tr_data.Name = "tr_data"
        Me.tr_data.ReadOnly = True
        Me.tr_data.Width = 63
        '
        'recip_uit
        '
        Me.recip_uit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.recip_uit.FillWeight = 120.0!
        Me.recip_uit.HeaderText = "UIT"
        Me.recip_uit.Name = "recip_uit"
        Me.recip_uit.ReadOnly = True
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(303, 451)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(98, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 125
        Me.pgr.Visible = False
        '
        'cfirma_p
        '
        Me.cfirma_p.AutoSize = True
        Me.cfirma_p.Location = New System.Drawing.Point(152, 9)
        Me.cfirma_p.Name = "cfirma_p"
        Me.cfirma_p.Size = New System.Drawing.Size(66, 17)
        Me.cfirma_p.TabIndex = 4
        Me.cfirma_p.Text = "Partener"
        Me.cfirma_p.UseVisualStyleBackColor = True
        '
        'cfirma_t
        '
        Me.cfirma_t.AutoSize = True
        Me.cfirma_t.Location = New System.Drawing.Point(309, 9)
        Me.cfirma_t.Name = "cfirma_t"
        Me.cfirma_t.Size = New System.Drawing.Size(89, 17)
        Me.cfirma_t.TabIndex = 5
        Me.cfirma_t.Text = "Transportator"
        Me.cfirma_t.UseVisualStyleBackColor = True
        '
        'cvehicul
        '
        Me.cvehicul.AutoSize = True
        Me.cvehicul.Location = New System.Drawing.Point(429, 9)
        Me.cvehicul.Name = "cvehicul"
        Me.cvehicul.Size = New System.Drawing.Size(61, 17)
        Me.cvehicul.TabIndex = 6
        Me.cvehicul.Text = "Vehicul"
        Me.cvehicul.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 9)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(44, 13)
        Me.Label12.TabIndex = 131
        Me.Label12.Text = "Același:"
        '
        'cfirma
        '
        Me.cfirma.AutoSize = True
        Me.cfirma.Checked = True
        Me.cfirma.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cfirma.Location = New System.Drawing.Point(62, 9)
        Me.cfirma.Name = "cfirma"
        Me.cfirma.Size = New System.Drawing.Size(54, 17)
        Me.cfirma.TabIndex = 3
        Me.cfirma.Text = "Nume"
        Me.cfirma.UseVisualStyleBackColor = True
        '
        'ctr_data
        '
        Me.ctr_data.AutoSize = True
        Me.ctr_data.Location = New System.Drawing.Point(491, 9)
        Me.ctr_data.Name = "ctr_data"
        Me.ctr_data.Size = New System.Drawing.Size(59, 17)
        Me.ctr_data.TabIndex = 132
        Me.ctr_data.Text = "DataTr"
        Me.ctr_data.UseVisualStyleBackColor = True
        '
        'DotNetBarTabcontrol1
        '
        Me.DotNetBarTabcontrol1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabConfirmare)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabModificare)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabStergere)
        Me.DotNetBarTabcontrol1.ItemSize = New System.Drawing.Size(44, 76)
        Me.DotNetBarTabcontrol1.Location = New System.Drawing.Point(12, 274)
        Me.DotNetBarTabcontrol1.Multiline = True
        Me.DotNetBarTabcontrol1.Name = "DotNetBarTabcontrol1"
        Me.DotNetBarTabcontrol1.SelectedIndex = 0
        Me.DotNetBarTabcontrol1.Size = New System.Drawing.Size(680, 147)
        Me.DotNetBarTabcontrol1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.DotNetBarTabcontrol1.TabIndex = 6
        '
        'TabConfirmare
        '
        Me.TabConfirmare.BackColor = System.Drawing.Color.White
        Me.TabConfirmare.Controls.Add(Me.vfrefconfirmare)
        Me.TabConfirmare.Controls.Add(Me.frefconfirmare)
        Me.TabConfirmare.Controls.Add(Me.Label9)
        Me.TabConfirmare.Controls.Add(Me.vfobsconfirmare)
        Me.TabConfirmare.Controls.Add(Me.fobsconfirmare)
        Me.TabConfirmare.Controls.Add(Me.ftipconfirmare)
        Me.TabConfirmare.Controls.Add(Me.Label1)
        Me.TabConfirmare.Controls.Add(Me.Label2)
        Me.TabConfirmare.Location = New System.Drawing.Point(80, 0)
        Me.TabConfirmare.Name = "TabConfirmare"
        Me.TabConfirmare.Padding = New System.Windows.Forms.Padding(3)
        Me.TabConfirmare.Size = New System.Drawing.Size(600, 147)
        Me.TabConfirmare.TabIndex = 0
        Me.TabConfirmare.Text = "Confirmare"
        '
        'vfrefconfirmare
        '
        Me.vfrefconfirmare.Image = My.Resources.Resources.at
        Me.vfrefconfirmare.Location = New System.Drawing.Point(282, 15)
        Me.vfrefconfirmare.Name = "vfrefconfirmare"
        Me.vfrefconfirmare.Size = New System.Drawing.Size(16, 16)
        Me.vfrefconfirmare.TabIndex = 164
        Me.vfrefconfirmare.TabStop = False
        Me.vfrefconfirmare.Tag = "maxim 50 caractere"
        Me.vfrefconfirmare.Visible = False
        '
        'frefconfirmare
        '
        Me.frefconfirmare.Location = New System.Drawing.Point(80, 12)
        Me.frefconfirmare.Name = "frefconfirmare"
        Me.frefconfirmare.Size = New System.Drawing.Size(200, 20)
        Me.frefconfirmare.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(31, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(50, 13)
        Me.Label9.TabIndex = 163
        Me.Label9.Text = "Referință"
        '
        'vfobsconfirmare
        '
        Me.vfobsconfirmare.Image = My.Resources.Resources.at
        Me.vfobsconfirmare.Location = New System.Drawing.Point(282, 58)
        Me.vfobsconfirmare.Name = "vfobsconfirmare"
        Me.vfobsconfirmare.Size = New System.Drawing.Size(16, 16)
        Me.vfobsconfirmare.TabIndex = 161
        Me.vfobsconfirmare.TabStop = False
        Me.vfobsconfirmare.Tag = "maxim 200 caractere"
        Me.vfobsconfirmare.Visible = False
        '
        'fobsconfirmare
        '
        Me.fobsconfirmare.Location = New System.Drawing.Point(80, 55)
        Me.fobsconfirmare.Name = "fobsconfirmare"
        Me.fobsconfirmare.Size = New System.Drawing.Size(200, 20)
        Me.fobsconfirmare.TabIndex = 3
        '
        'ftipconfirmare
        '
        Me.ftipconfirmare.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ftipconfirmare.FormattingEnabled = True
        Me.ftipconfirmare.Items.AddRange(New Object() {"Confirmat", "Confirmat parțial", "Infirmat"})
        Me.ftipconfirmare.Location = New System.Drawing.Point(80, 33)
        Me.ftipconfirmare.Name = "ftipconfirmare"
        Me.ftipconfirmare.Size = New System.Drawing.Size(200, 21)
        Me.ftipconfirmare.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(56, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Tip"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Observații"
        '
        'TabModificare
        '
        Me.TabModificare.BackColor = System.Drawing.Color.White
        Me.TabModificare.Controls.Add(Me.ftimpmodificare)
        Me.TabModificare.Controls.Add(Me.vfrefmodificare)
        Me.TabModificare.Controls.Add(Me.frefmodificare)
        Me.TabModificare.Controls.Add(Me.Label10)
        Me.TabModificare.Controls.Add(Me.vfnrremorca2)
        Me.TabModificare.Controls.Add(Me.fnrremorca2)
        Me.TabModificare.Controls.Add(Me.Label7)
        Me.TabModificare.Controls.Add(Me.vfnrremorca1)
        Me.TabModificare.Controls.Add(Me.fnrremorca1)
        Me.TabModificare.Controls.Add(Me.Label6)
        Me.TabModificare.Controls.Add(Me.vfnrvehicul)
        Me.TabModificare.Controls.Add(Me.fnrvehicul)
        Me.TabModificare.Controls.Add(Me.fdatamodificare)
        Me.TabModificare.Controls.Add(Me.vfobsmodificare)
        Me.TabModificare.Controls.Add(Me.fobsmodificare)
        Me.TabModificare.Controls.Add(Me.Label3)
        Me.TabModificare.Controls.Add(Me.Label4)
        Me.TabModificare.Controls.Add(Me.Label5)
        Me.TabModificare.Location = New System.Drawing.Point(80, 0)
        Me.TabModificare.Name = "TabModificare"
        Me.TabModificare.Padding = New System.Windows.Forms.Padding(3)
        Me.TabModificare.Size = New System.Drawing.Size(600, 147)
        Me.TabModificare.TabIndex = 1
        Me.TabModificare.Text = "Modificare"
        '
        'ftimpmodificare
        '
        Me.ftimpmodificare.CustomFormat = "hh:mm"
        Me.ftimpmodificare.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.ftimpmodificare.Location = New System.Drawing.Point(201, 33)
        Me.ftimpmodificare.Name = "ftimpmodificare"
        Me.ftimpmodificare.ShowUpDown = True
        Me.ftimpmodificare.Size = New System.Drawing.Size(79, 20)
        Me.ftimpmodificare.TabIndex = 3
        Me.ftimpmodificare.Value = New Date(2017, 1, 1, 0, 0, 0, 0)
        '
        'vfrefmodificare
        '
        Me.vfrefmodificare.Image = My.Resources.Resources.at
        Me.vfrefmodificare.Location = New System.Drawing.Point(282, 15)
        Me.vfrefmodificare.Name = "vfrefmodificare"
        Me.vfrefmodificare.Size = New System.Drawing.Size(16, 16)
        Me.vfrefmodificare.TabIndex = 180
        Me.vfrefmodificare.TabStop = False
        Me.vfrefmodificare.Tag = "maxim 50 caractere"
        Me.vfrefmodificare.Visible = False
        '
        'frefmodificare
        '
        Me.frefmodificare.Location = New System.Drawing.Point(80, 12)
        Me.frefmodificare.Name = "frefmodificare"
        Me.frefmodificare.Size = New System.Drawing.Size(200, 20)
        Me.frefmodificare.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(31, 15)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 13)
        Me.Label10.TabIndex = 179
        Me.Label10.Text = "Referință"
        '
        'vfnrremorca2
        '
        Me.vfnrremorca2.Image = My.Resources.Resources.at
        Me.vfnrremorca2.Location = New System.Drawing.Point(282, 120)
        Me.vfnrremorca2.Name = "vfnrremorca2"
        Me.vfnrremorca2.Size = New System.Drawing.Size(16, 16)
        Me.vfnrremorca2.TabIndex = 177
        Me.vfnrremorca2.TabStop = False
        Me.vfnrremorca2.Tag = "2-20 caractere 0-9 A-Z"
        Me.vfnrremorca2.Visible = False
        '
        'fnrremorca2
        '
        Me.fnrremorca2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnrremorca2.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fnrremorca2.Location = New System.Drawing.Point(80, 117)
        Me.fnrremorca2.Name = "fnrremorca2"
        Me.fnrremorca2.Size = New System.Drawing.Size(200, 20)
        Me.fnrremorca2.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 13)
        Me.Label7.TabIndex = 176
        Me.Label7.Text = "Nr. remorcă 2"
        '
        'vfnrremorca1
        '
        Me.vfnrremorca1.Image = My.Resources.Resources.at
        Me.vfnrremorca1.Location = New System.Drawing.Point(282, 99)
        Me.vfnrremorca1.Name = "vfnrremorca1"
        Me.vfnrremorca1.Size = New System.Drawing.Size(16, 16)
        Me.vfnrremorca1.TabIndex = 174
        Me.vfnrremorca1.TabStop = False
        Me.vfnrremorca1.Tag = "2-20 caractere 0-9 A-Z"
        Me.vfnrremorca1.Visible = False
        '
        'fnrremorca1
        '
        Me.fnrremorca1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnrremorca1.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fnrremorca1.Location = New System.Drawing.Point(80, 96)
        Me.fnrremorca1.Name = "fnrremorca1"
        Me.fnrremorca1.Size = New System.Drawing.Size(200, 20)
        Me.fnrremorca1.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 99)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(71, 13)
        Me.Label6.TabIndex = 173
        Me.Label6.Text = "Nr. remorcă 1"
        '
        'vfnrvehicul
        '
        Me.vfnrvehicul.Image = My.Resources.Resources.at
        Me.vfnrvehicul.Location = New System.Drawing.Point(282, 78)
        Me.vfnrvehicul.Name = "vfnrvehicul"
        Me.vfnrvehicul.Size = New System.Drawing.Size(16, 16)
        Me.vfnrvehicul.TabIndex = 171
        Me.vfnrvehicul.TabStop = False
        Me.vfnrvehicul.Tag = "2-20 caractere 0-9 A-Z"
        Me.vfnrvehicul.Visible = False
        '
        'fnrvehicul
        '
        Me.fnrvehicul.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnrvehicul.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fnrvehicul.Location = New System.Drawing.Point(80, 75)
        Me.fnrvehicul.Name = "fnrvehicul"
        Me.fnrvehicul.Size = New System.Drawing.Size(200, 20)
        Me.fnrvehicul.TabIndex = 5
        '
        'fdatamodificare
        '
        Me.fdatamodificare.CustomFormat = "dd.MM.yyyy"
        Me.fdatamodificare.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fdatamodificare.Location = New System.Drawing.Point(80, 33)
        Me.fdatamodificare.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.fdatamodificare.MinDate = New Date(2017, 1, 1, 0, 0, 0, 0)
        Me.fdatamodificare.Name = "fdatamodificare"
        Me.fdatamodificare.Size = New System.Drawing.Size(115, 20)
        Me.fdatamodificare.TabIndex = 2
        Me.fdatamodificare.Value = New Date(2017, 1, 1, 0, 0, 0, 0)
        '
        'vfobsmodificare
        '
        Me.vfobsmodificare.Image = My.Resources.Resources.at
        Me.vfobsmodificare.Location = New System.Drawing.Point(282, 57)
        Me.vfobsmodificare.Name = "vfobsmodificare"
        Me.vfobsmodificare.Size = New System.Drawing.Size(16, 16)
        Me.vfobsmodificare.TabIndex = 166
        Me.vfobsmodificare.TabStop = False
        Me.vfobsmodificare.Tag = "maxim 200 caractere"
        Me.vfobsmodificare.Visible = False
        '
        'fobsmodificare
        '
        Me.fobsmodificare.Location = New System.Drawing.Point(80, 54)
        Me.fobsmodificare.Name = "fobsmodificare"
        Me.fobsmodificare.Size = New System.Drawing.Size(200, 20)
        Me.fobsmodificare.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(46, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 163
        Me.Label3.Text = "Data"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(27, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 165
        Me.Label4.Text = "Observații"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 13)
        Me.Label5.TabIndex = 170
        Me.Label5.Text = "Nr. vehicul"
        '
        'TabStergere
        '
        Me.TabStergere.BackColor = System.Drawing.Color.White
        Me.TabStergere.Controls.Add(Me.vfrefstergere)
        Me.TabStergere.Controls.Add(Me.frefstergere)
        Me.TabStergere.Controls.Add(Me.Label11)
        Me.TabStergere.Controls.Add(Me.Label8)
        Me.TabStergere.Location = New System.Drawing.Point(80, 0)
        Me.TabStergere.Name = "TabStergere"
        Me.TabStergere.Size = New System.Drawing.Size(600, 147)
        Me.TabStergere.TabIndex = 2
        Me.TabStergere.Text = "Ștergere"
        '
        'vfrefstergere
        '
        Me.vfrefstergere.Image = My.Resources.Resources.at
        Me.vfrefstergere.Location = New System.Drawing.Point(282, 15)
        Me.vfrefstergere.Name = "vfrefstergere"
        Me.vfrefstergere.Size = New System.Drawing.Size(16, 16)
        Me.vfrefstergere.TabIndex = 181
        Me.vfrefstergere.TabStop = False
        Me.vfrefstergere.Tag = "maxim 50 caractere"
        Me.vfrefstergere.Visible = False
        '
        'frefstergere
        '
        Me.frefstergere.Location = New System.Drawing.Point(80, 12)
        Me.frefstergere.Name = "frefstergere"
        Me.frefstergere.Size = New System.Drawing.Size(200, 20)
        Me.frefstergere.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(31, 15)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(50, 13)
        Me.Label11.TabIndex = 180
        Me.Label11.Text = "Referință"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(77, 37)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(166, 13)
        Me.Label8.TabIndex = 178
        Me.Label8.Text = "Solicit ștergerea acestui transport."
        '
        'declPostAvarie
        '
        Me.declPostAvarie.AutoSize = True
        Me.declPostAvarie.Location = New System.Drawing.Point(105, 431)
        Me.declPostAvarie.Name = "declPostAvarie"
        Me.declPostAvarie.Size = New System.Drawing.Size(159, 17)
        Me.declPostAvarie.TabIndex = 133
        Me.declPostAvarie.Text = "Declarare post avarie sistem"
        Me.declPostAvarie.UseVisualStyleBackColor = True
        '
        'Dialog25
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 471)
        Me.Controls.Add(Me.declPostAvarie)
        Me.Controls.Add(Me.ctr_data)
        Me.Controls.Add(Me.cfirma)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.cvehicul)
        Me.Controls.Add(Me.cfirma_t)
        Me.Controls.Add(Me.cfirma_p)
        Me.Controls.Add(Me.pgr)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.fsum)
        Me.Controls.Add(Me.btntrimite)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.DotNetBarTabcontrol1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog25"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Acțiuni tansport"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DotNetBarTabcontrol1.ResumeLayout(False)
        Me.TabConfirmare.ResumeLayout(False)
        Me.TabConfirmare.PerformLayout()
        CType(Me.vfrefconfirmare, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfobsconfirmare, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabModificare.ResumeLayout(False)
        Me.TabModificare.PerformLayout()
        CType(Me.vfrefmodificare, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnrremorca2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnrremorca1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnrvehicul, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfobsmodificare, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStergere.ResumeLayout(False)
        Me.TabStergere.PerformLayout()
        CType(Me.vfrefstergere, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DotNetBarTabcontrol1 As ixvebex.DotNetBarTabcontrol
    Friend WithEvents TabConfirmare As TabPage
    Friend WithEvents TabModificare As TabPage
    Friend WithEvents TabStergere As TabPage
    Friend WithEvents fobsconfirmare As TextBox
    Friend WithEvents ftipconfirmare As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents vfobsconfirmare As PictureBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents vfobsmodificare As PictureBox
    Friend WithEvents fobsmodificare As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents fdatamodificare As DateTimePicker
    Friend WithEvents btntrimite As Button
    Friend WithEvents vfnrremorca2 As PictureBox
    Friend WithEvents fnrremorca2 As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents vfnrremorca1 As PictureBox
    Friend WithEvents fnrremorca1 As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents vfnrvehicul As PictureBox
    Friend WithEvents fnrvehicul As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents vfrefconfirmare As PictureBox
    Friend WithEvents frefconfirmare As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents vfrefmodificare As PictureBox
    Friend WithEvents frefmodificare As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents vfrefstergere As PictureBox
    Friend WithEvents frefstergere As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents ftimpmodificare As DateTimePicker
    Friend WithEvents headcb As CheckBox
    Friend WithEvents fsum As Label
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents pgr As ProgressBar
    Friend WithEvents cfirma_p As CheckBox
    Friend WithEvents cfirma_t As CheckBox
    Friend WithEvents cvehicul As CheckBox
    Friend WithEvents Label12 As Label
    Friend WithEvents id As DataGridViewTextBoxColumn
    Friend WithEvents sel As DataGridViewCheckBoxColumn
    Friend WithEvents firma As DataGridViewTextBoxColumn
    Friend WithEvents firma_p As DataGridViewTextBoxColumn
    Friend WithEvents firma_t As DataGridViewTextBoxColumn
    Friend WithEvents trvehicul As DataGridViewTextBoxColumn
    Friend WithEvents tr_data As DataGridViewTextBoxColumn
    Friend WithEvents recip_uit As DataGridViewTextBoxColumn
    Friend WithEvents cfirma As CheckBox
    Friend WithEvents ctr_data As CheckBox
    Friend WithEvents declPostAvarie As CheckBox
End Class
