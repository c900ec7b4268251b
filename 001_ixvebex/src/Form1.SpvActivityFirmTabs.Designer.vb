Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.sp_id, Me.spfirma, Me.spcui, Me.spdata, Me.spdescarcat, Me.sptip, Me.spdetalii, Me.spstare_text, Me.spanafId, Me.spsolicitare, Me.spsolicitat, Me.spintrebare, Me.spemail_sp_stare, Me.spplati, Me.spusn})
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView2.GridColor = System.Drawing.Color.White
        Me.DataGridView2.Location = New System.Drawing.Point(3, 57)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.ShowCellToolTips = False
        Me.DataGridView2.Size = New System.Drawing.Size(558, 229)
        Me.DataGridView2.TabIndex = 13
        '
        'sp_id
        '
        Me.sp_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.sp_id.HeaderText = "id"
        Me.sp_id.Name = "sp_id"
        Me.sp_id.ReadOnly = True
        Me.sp_id.Visible = False
        '
        'spfirma
        '
        Me.spfirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spfirma.HeaderText = "Nume"
        Me.spfirma.Name = "spfirma"
        Me.spfirma.ReadOnly = True
        Me.spfirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spfirma.Width = 120
        '
        'spcui
        '
        Me.spcui.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spcui.HeaderText = "CIF"
        Me.spcui.Name = "spcui"
        Me.spcui.ReadOnly = True
        Me.spcui.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spcui.Visible = False
        Me.spcui.Width = 56
        '
        'spdata
        '
        Me.spdata.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spdata.HeaderText = "Data"
        Me.spdata.Name = "spdata"
        Me.spdata.ReadOnly = True
        Me.spdata.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spdata.Width = 63
        '
        'spdescarcat
        '
        Me.spdescarcat.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spdescarcat.HeaderText = "Descărcat"
        Me.spdescarcat.Name = "spdescarcat"
        Me.spdescarcat.ReadOnly = True
        Me.spdescarcat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spdescarcat.Visible = False
        Me.spdescarcat.Width = 93
        '
        'sptip
        '
        Me.sptip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.sptip.FillWeight = 50.0!
        Me.sptip.HeaderText = "Tip"
        Me.sptip.Name = "sptip"
        Me.sptip.ReadOnly = True
        Me.sptip.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.sptip.Visible = False
        Me.sptip.Width = 70
        '
        'spdetalii
        '
        Me.spdetalii.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spdetalii.FillWeight = 50.0!
        Me.spdetalii.HeaderText = "Detalii"
        Me.spdetalii.Name = "spdetalii"
        Me.spdetalii.ReadOnly = True
        Me.spdetalii.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spdetalii.Width = 200
        '
        'spstare_text
        '
        Me.spstare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.spstare_text.HeaderText = "Stare"
        Me.spstare_text.Name = "spstare_text"
        Me.spstare_text.ReadOnly = True
        Me.spstare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'spanafId
        '
        Me.spanafId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spanafId.HeaderText = "Index"
        Me.spanafId.Name = "spanafId"
        Me.spanafId.ReadOnly = True
        Me.spanafId.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spanafId.Visible = False
        Me.spanafId.Width = 65
        '
        'spsolicitare
        '
        Me.spsolicitare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spsolicitare.HeaderText = "Solicitare"
        Me.spsolicitare.Name = "spsolicitare"
        Me.spsolicitare.ReadOnly = True
        Me.spsolicitare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spsolicitare.Visible = False
        Me.spsolicitare.Width = 75
        '
        'spsolicitat
        '
        Me.spsolicitat.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spsolicitat.HeaderText = "Solicitat"
        Me.spsolicitat.Name = "spsolicitat"
        Me.spsolicitat.ReadOnly = True
        Me.spsolicitat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spsolicitat.Visible = False
        Me.spsolicitat.Width = 93
        '
        'spintrebare
        '
        Me.spintrebare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spintrebare.HeaderText = "Întrebare"
        Me.spintrebare.Name = "spintrebare"
        Me.spintrebare.ReadOnly = True
        Me.spintrebare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spintrebare.Visible = False
        Me.spintrebare.Width = 150
        '
        'spemail_sp_stare
        '
        Me.spemail_sp_stare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.spemail_sp_stare.DefaultCellStyle = DataGridViewCellStyle16
        Me.spemail_sp_stare.FillWeight = 50.0!
        Me.spemail_sp_stare.HeaderText = "Tr.Email"
        Me.spemail_sp_stare.Name = "spemail_sp_stare"
        Me.spemail_sp_stare.ReadOnly = True
        Me.spemail_sp_stare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spemail_sp_stare.Visible = False
        Me.spemail_sp_stare.Width = 50
        '
        'spplati
        '
        Me.spplati.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.spplati.DefaultCellStyle = DataGridViewCellStyle17
        Me.spplati.HeaderText = "Plăți"
        Me.spplati.Name = "spplati"
        Me.spplati.ReadOnly = True
        Me.spplati.Visible = False
        Me.spplati.Width = 50
        '
        'spusn
        '
        Me.spusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.spusn.HeaderText = "User"
        Me.spusn.Name = "spusn"
        Me.spusn.ReadOnly = True
        Me.spusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.spusn.Visible = False
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Transparent
        Me.Panel4.Controls.Add(Me.spvbtninstrumente)
        Me.Panel4.Controls.Add(Me.spurmz)
        Me.Panel4.Controls.Add(Me.panelspsearch)
        Me.Panel4.Controls.Add(Me.spvupd)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 31)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(558, 26)
        Me.Panel4.TabIndex = 8
        '
        'spvbtninstrumente
        '
        Me.spvbtninstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spvbtninstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.spvbtninstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.spvbtninstrumente.Image = My.Resources.Resources.ard
        Me.spvbtninstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.spvbtninstrumente.Location = New System.Drawing.Point(260, 2)
        Me.spvbtninstrumente.Name = "spvbtninstrumente"
        Me.spvbtninstrumente.Size = New System.Drawing.Size(80, 22)
        Me.spvbtninstrumente.TabIndex = 18
        Me.spvbtninstrumente.Text = "Instrumente"
        Me.spvbtninstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.spvbtninstrumente.UseVisualStyleBackColor = True
        '
        'spurmz
        '
        Me.spurmz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spurmz.BackColor = System.Drawing.Color.Transparent
        Me.spurmz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.spurmz.Location = New System.Drawing.Point(480, 3)
        Me.spurmz.Name = "spurmz"
        Me.spurmz.Size = New System.Drawing.Size(50, 20)
        Me.spurmz.TabIndex = 56
        Me.spurmz.Text = "-"
        Me.spurmz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'panelspsearch
        '
        Me.panelspsearch.BackColor = System.Drawing.Color.White
        Me.panelspsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelspsearch.Controls.Add(Me.spfss)
        Me.panelspsearch.Controls.Add(Me.spfsearch)
        Me.panelspsearch.Controls.Add(Me.spfsc)
        Me.panelspsearch.Location = New System.Drawing.Point(0, 2)
        Me.panelspsearch.Name = "panelspsearch"
        Me.panelspsearch.Size = New System.Drawing.Size(260, 22)
        Me.panelspsearch.TabIndex = 55
        '
        'spfss
        '
        Me.spfss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spfss.BackColor = System.Drawing.Color.White
        Me.spfss.Image = My.Resources.Resources.refresh
        Me.spfss.ImageLocation = ""
        Me.spfss.Location = New System.Drawing.Point(242, 2)
        Me.spfss.Name = "spfss"
        Me.spfss.Size = New System.Drawing.Size(16, 16)
        Me.spfss.TabIndex = 64
        Me.spfss.TabStop = False
        '
        'spfsearch
        '
        Me.spfsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.spfsearch.DetectUrls = False
        Me.spfsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.spfsearch.ForeColor = System.Drawing.Color.Silver
        Me.spfsearch.Location = New System.Drawing.Point(0, 0)
        Me.spfsearch.Multiline = False
        Me.spfsearch.Name = "spfsearch"
        Me.spfsearch.Size = New System.Drawing.Size(135, 18)
        Me.spfsearch.TabIndex = 2
        Me.spfsearch.Text = "Caută..."
        '
        'spfsc
        '
        Me.spfsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spfsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.spfsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.spfsc.Location = New System.Drawing.Point(218, 4)
        Me.spfsc.Name = "spfsc"
        Me.spfsc.Size = New System.Drawing.Size(25, 12)
        Me.spfsc.TabIndex = 65
        Me.spfsc.Text = "9999"
        Me.spfsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'spvupd
        '
        Me.spvupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spvupd.AutoSize = True
        Me.spvupd.Location = New System.Drawing.Point(346, 7)
        Me.spvupd.Name = "spvupd"
        Me.spvupd.Size = New System.Drawing.Size(10, 13)
        Me.spvupd.TabIndex = 19
        Me.spvupd.Text = "."
        '
        'spvibox
        '
        Me.spvibox.BackColor = System.Drawing.Color.Orange
        Me.spvibox.Dock = System.Windows.Forms.DockStyle.Top
        Me.spvibox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.spvibox.Location = New System.Drawing.Point(3, 3)
        Me.spvibox.Name = "spvibox"
        Me.spvibox.Size = New System.Drawing.Size(558, 28)
        Me.spvibox.TabIndex = 20
        Me.spvibox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.spvibox.Visible = False
        '
        'tabac
        '
        Me.tabac.BackColor = System.Drawing.Color.White
        Me.tabac.Controls.Add(Me.DataGridView6)
        Me.tabac.Controls.Add(Me.Panel6)
        Me.tabac.Location = New System.Drawing.Point(80, 0)
        Me.tabac.Name = "tabac"
        Me.tabac.Padding = New System.Windows.Forms.Padding(3)
        Me.tabac.Size = New System.Drawing.Size(564, 289)
        Me.tabac.TabIndex = 7
        Me.tabac.Text = "Activități"
        '
        'DataGridView6
        '
        Me.DataGridView6.AllowUserToAddRows = False
        Me.DataGridView6.AllowUserToDeleteRows = False
        Me.DataGridView6.AllowUserToResizeRows = False
        Me.DataGridView6.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView6.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView6.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView6.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridView6.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView6.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ac_id, Me.acfirma, Me.accui, Me.accontract, Me.acactivitate, Me.acdata_init, Me.acdata_final, Me.acres, Me.acstare_text, Me.acfurnizor, Me.acemail_ac_stare, Me.acusn})
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView6.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView6.GridColor = System.Drawing.Color.White
        Me.DataGridView6.Location = New System.Drawing.Point(3, 29)
        Me.DataGridView6.Name = "DataGridView6"
        Me.DataGridView6.ReadOnly = True
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView6.RowHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridView6.RowHeadersVisible = False
        Me.DataGridView6.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView6.ShowCellToolTips = False
        Me.DataGridView6.Size = New System.Drawing.Size(558, 257)
        Me.DataGridView6.TabIndex = 59
        '
        'ac_id
        '
        Me.ac_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ac_id.HeaderText = "id"
        Me.ac_id.Name = "ac_id"
        Me.ac_id.ReadOnly = True
        Me.ac_id.Visible = False
        '
        'acfirma
        '
        Me.acfirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acfirma.HeaderText = "Nume"
        Me.acfirma.Name = "acfirma"
        Me.acfirma.ReadOnly = True
        Me.acfirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acfirma.Width = 120
        '
        'accui
        '
        Me.accui.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.accui.HeaderText = "CIF"
        Me.accui.Name = "accui"
        Me.accui.ReadOnly = True
        Me.accui.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.accui.Visible = False
        Me.accui.Width = 56
        '
        'accontract
        '
        Me.accontract.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.accontract.HeaderText = "Contract"
        Me.accontract.Name = "accontract"
        Me.accontract.ReadOnly = True
        Me.accontract.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.accontract.Visible = False
        Me.accontract.Width = 90
        '
        'acactivitate
        '
        Me.acactivitate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acactivitate.HeaderText = "Activitate"
        Me.acactivitate.Name = "acactivitate"
        Me.acactivitate.ReadOnly = True
        Me.acactivitate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acactivitate.Width = 140
        '
        'acdata_init
        '
        Me.acdata_init.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acdata_init.HeaderText = "Inițiată"
        Me.acdata_init.Name = "acdata_init"
        Me.acdata_init.ReadOnly = True
        Me.acdata_init.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acdata_init.Width = 63
        '
        'acdata_final
        '
        Me.acdata_final.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acdata_final.HeaderText = "Finalizată"
        Me.acdata_final.Name = "acdata_final"
        Me.acdata_final.ReadOnly = True
        Me.acdata_final.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acdata_final.Visible = False
        Me.acdata_final.Width = 63
        '
        'acres
        '
        Me.acres.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acres.HeaderText = "Responsabil"
        Me.acres.Name = "acres"
        Me.acres.ReadOnly = True
        Me.acres.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acres.Width = 70
        '
        'acstare_text
        '
        Me.acstare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.acstare_text.HeaderText = "Stare"
        Me.acstare_text.Name = "acstare_text"
        Me.acstare_text.ReadOnly = True
        Me.acstare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'acfurnizor
        '
        Me.acfurnizor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acfurnizor.HeaderText = "Furnizor"
        Me.acfurnizor.Name = "acfurnizor"
        Me.acfurnizor.ReadOnly = True
        Me.acfurnizor.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acfurnizor.Visible = False
        Me.acfurnizor.Width = 56
        '
        'acemail_ac_stare
        '
        Me.acemail_ac_stare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acemail_ac_stare.DefaultCellStyle = DataGridViewCellStyle9
        Me.acemail_ac_stare.FillWeight = 50.0!
        Me.acemail_ac_stare.HeaderText = "Tr.Email"
        Me.acemail_ac_stare.Name = "acemail_ac_stare"
        Me.acemail_ac_stare.ReadOnly = True
        Me.acemail_ac_stare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acemail_ac_stare.Visible = False
        Me.acemail_ac_stare.Width = 50
        '
        'acusn
        '
        Me.acusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acusn.HeaderText = "User"
        Me.acusn.Name = "acusn"
        Me.acusn.ReadOnly = True
        Me.acusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.acusn.Visible = False
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.Transparent
        Me.Panel6.Controls.Add(Me.AcInstrumente)
        Me.Panel6.Controls.Add(Me.acupd)
        Me.Panel6.Controls.Add(Me.acurmz)
        Me.Panel6.Controls.Add(Me.panelacsearch)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(3, 3)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(558, 26)
        Me.Panel6.TabIndex = 58
        '
        'AcInstrumente
        '
        Me.AcInstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AcInstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.AcInstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AcInstrumente.Image = My.Resources.Resources.ard
        Me.AcInstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AcInstrumente.Location = New System.Drawing.Point(260, 2)
        Me.AcInstrumente.Name = "AcInstrumente"
        Me.AcInstrumente.Size = New System.Drawing.Size(80, 22)
        Me.AcInstrumente.TabIndex = 56
        Me.AcInstrumente.Text = "Instrumente"
        Me.AcInstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AcInstrumente.UseVisualStyleBackColor = True
        '
        'acupd
        '
        Me.acupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.acupd.AutoSize = True
        Me.acupd.Location = New System.Drawing.Point(346, 7)
        Me.acupd.Name = "acupd"
        Me.acupd.Size = New System.Drawing.Size(10, 13)
        Me.acupd.TabIndex = 58
        Me.acupd.Text = "."
        '
        'acurmz
        '
        Me.acurmz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.acurmz.BackColor = System.Drawing.Color.Transparent
        Me.acurmz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.acurmz.Location = New System.Drawing.Point(480, 3)
        Me.acurmz.Name = "acurmz"
        Me.acurmz.Size = New System.Drawing.Size(50, 20)
        Me.acurmz.TabIndex = 57
        Me.acurmz.Text = "-"
        Me.acurmz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'panelacsearch
        '
        Me.panelacsearch.BackColor = System.Drawing.Color.White
        Me.panelacsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelacsearch.Controls.Add(Me.acfss)
        Me.panelacsearch.Controls.Add(Me.acfsearch)
        Me.panelacsearch.Controls.Add(Me.acfsc)
        Me.panelacsearch.Location = New System.Drawing.Point(0, 2)
        Me.panelacsearch.Name = "panelacsearch"
        Me.panelacsearch.Size = New System.Drawing.Size(260, 22)
        Me.panelacsearch.TabIndex = 55
        '
        'acfss
        '
        Me.acfss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.acfss.BackColor = System.Drawing.Color.White
        Me.acfss.Image = My.Resources.Resources.refresh
        Me.acfss.ImageLocation = ""
        Me.acfss.Location = New System.Drawing.Point(242, 2)
        Me.acfss.Name = "acfss"
        Me.acfss.Size = New System.Drawing.Size(16, 16)
        Me.acfss.TabIndex = 65
        Me.acfss.TabStop = False
        '
        'acfsearch
        '
        Me.acfsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acfsearch.DetectUrls = False
        Me.acfsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.acfsearch.ForeColor = System.Drawing.Color.Silver
        Me.acfsearch.Location = New System.Drawing.Point(0, 0)
        Me.acfsearch.Multiline = False
        Me.acfsearch.Name = "acfsearch"
        Me.acfsearch.Size = New System.Drawing.Size(135, 18)
        Me.acfsearch.TabIndex = 2
        Me.acfsearch.Text = "Caută..."
        '
        'acfsc
        '
        Me.acfsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.acfsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.acfsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.acfsc.Location = New System.Drawing.Point(218, 4)
        Me.acfsc.Name = "acfsc"
        Me.acfsc.Size = New System.Drawing.Size(25, 12)
        Me.acfsc.TabIndex = 66
        Me.acfsc.Text = "9999"
        Me.acfsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tabcf
        '
        Me.tabcf.BackColor = System.Drawing.Color.White
        Me.tabcf.Controls.Add(Me.DataGridView3)
        Me.tabcf.Controls.Add(Me.Panel5)
        Me.tabcf.Controls.Add(Me.fiibox)
        Me.tabcf.Location = New System.Drawing.Point(80, 0)
        Me.tabcf.Name = "tabcf"
        Me.tabcf.Padding = New System.Windows.Forms.Padding(3)
        Me.tabcf.Size = New System.Drawing.Size(564, 289)
        Me.tabcf.TabIndex = 5
        Me.tabcf.Text = "Firme"
        '
        'DataGridView3
        '
        Me.DataGridView3.AllowUserToAddRows = False
        Me.DataGridView3.AllowUserToDeleteRows = False
        Me.DataGridView3.AllowUserToResizeRows = False
        Me.DataGridView3.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView3.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.fiid, Me.fifirma, Me.fiali, Me.fi_id, Me.firegcom, Me.fiadresa, Me.ficert, Me.fivector, Me.fiobs, Me.fires, Me.fitrez, Me.ficaen, Me.fiemail, Me.fitel, Me.firep, Me.figrupa, Me.fiprts, Me.fiemls, Me.fiab, Me.fiac, Me.fispv, Me.fiefa, Me.fietr, Me.fiepl, Me.fistp, Me.fiusn})
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView3.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView3.GridColor = System.Drawing.Color.White
        Me.DataGridView3.Location = New System.Drawing.Point(3, 57)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.ReadOnly = True
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView3.RowHeadersVisible = False
        Me.DataGridView3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView3.ShowCellToolTips = False
        Me.DataGridView3.Size = New System.Drawing.Size(558, 229)
        Me.DataGridView3.TabIndex = 57
        '
        'fiid
        '
        Me.fiid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fiid.HeaderText = "id"
        Me.fiid.Name = "fiid"
        Me.fiid.ReadOnly = True
        Me.fiid.Visible = False
        '
        'fifirma
        '
        Me.fifirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fifirma.HeaderText = "Nume"
        Me.fifirma.Name = "fifirma"
        Me.fifirma.ReadOnly = True
        Me.fifirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fifirma.Width = 120
        '
        'fiali
        '
        Me.fiali.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fiali.HeaderText = "Alias"
        Me.fiali.Name = "fiali"
        Me.fiali.ReadOnly = True
        Me.fiali.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiali.Visible = False
        '
        'fi_id
        '
        Me.fi_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fi_id.HeaderText = "CIF"
        Me.fi_id.Name = "fi_id"
        Me.fi_id.ReadOnly = True
        Me.fi_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fi_id.Visible = False
        Me.fi_id.Width = 56
        '
        'firegcom
        '
        Me.firegcom.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.firegcom.HeaderText = "Reg.Comerț"
        Me.firegcom.Name = "firegcom"
        Me.firegcom.ReadOnly = True
        Me.firegcom.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.firegcom.Visible = False
        Me.firegcom.Width = 88
        '
        'fiadresa
        '
        Me.fiadresa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fiadresa.HeaderText = "Adresa"
        Me.fiadresa.Name = "fiadresa"
        Me.fiadresa.ReadOnly = True
        Me.fiadresa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiadresa.Visible = False
        Me.fiadresa.Width = 150
        '
        'ficert
        '
        Me.ficert.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ficert.HeaderText = "Certificat"
        Me.ficert.Name = "ficert"
        Me.ficert.ReadOnly = True
        Me.ficert.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.ficert.Width = 63
        '
        'fivector
        '
        Me.fivector.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.fivector.HeaderText = "Vector"
        Me.fivector.Name = "fivector"
        Me.fivector.ReadOnly = True
        Me.fivector.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'fiobs
        '
        Me.fiobs.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fiobs.HeaderText = "Obs"
        Me.fiobs.Name = "fiobs"
        Me.fiobs.ReadOnly = True
        Me.fiobs.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiobs.Visible = False
        Me.fiobs.Width = 50
        '
        'fires
        '
        Me.fires.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fires.HeaderText = "Responsabil"
        Me.fires.Name = "fires"
        Me.fires.ReadOnly = True
        Me.fires.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fires.Visible = False
        Me.fires.Width = 50
        '
        'fitrez
        '
        Me.fitrez.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fitrez.HeaderText = "Trez"
        Me.fitrez.Name = "fitrez"
        Me.fitrez.ReadOnly = True
        Me.fitrez.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fitrez.Visible = False
        Me.fitrez.Width = 33
        '
        'ficaen
        '
        Me.ficaen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ficaen.HeaderText = "CAEN"
        Me.ficaen.Name = "ficaen"
        Me.ficaen.ReadOnly = True
        Me.ficaen.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.ficaen.Visible = False
        Me.ficaen.Width = 38
        '
        'fiemail
        '
        Me.fiemail.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fiemail.HeaderText = "Email"
        Me.fiemail.Name = "fiemail"
        Me.fiemail.ReadOnly = True
        Me.fiemail.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiemail.Visible = False
        Me.fiemail.Width = 33
        '
        'fitel
        '
        Me.fitel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fitel.HeaderText = "Tel"
        Me.fitel.Name = "fitel"
        Me.fitel.ReadOnly = True
        Me.fitel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fitel.Visible = False
        Me.fitel.Width = 33
        '
        'firep
        '
        Me.firep.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.firep.HeaderText = "Reprezentant"
        Me.firep.Name = "firep"
        Me.firep.ReadOnly = True
        Me.firep.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.firep.Visible = False
        Me.firep.Width = 50
        '
        'figrupa
        '
        Me.figrupa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.figrupa.FillWeight = 38.0!
        Me.figrupa.HeaderText = "Grupa"
        Me.figrupa.Name = "figrupa"
        Me.figrupa.ReadOnly = True
        Me.figrupa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.figrupa.Visible = False
        Me.figrupa.Width = 38
        '
        'fiprts
        '
        Me.fiprts.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.fiprts.DefaultCellStyle = DataGridViewCellStyle4
        Me.fiprts.FillWeight = 40.0!
        Me.fiprts.HeaderText = "F.Tipar"
        Me.fiprts.Name = "fiprts"
        Me.fiprts.ReadOnly = True
        Me.fiprts.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fiprts.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.fiprts.Visible = False
        Me.fiprts.Width = 40
        '
        'fiemls
        '
        Me.fiemls.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.fiemls.DefaultCellStyle = DataGridViewCellStyle5
        Me.fiemls.FillWeight = 40.0!
        Me.fiemls.HeaderText = "F.Email"
        Me.fiemls.Name = "fiemls"
        Me.fiemls.ReadOnly = True
        Me.fiemls.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fiemls.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.fiemls.Visible = False
        Me.fiemls.Width = 40
        '
        'fiab
        '
        Me.fiab.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.fiab.DefaultCellStyle = DataGridViewCellStyle18
        Me.fiab.FillWeight = 40.0!
        Me.fiab.HeaderText = "Abon"
        Me.fiab.Name = "fiab"
        Me.fiab.ReadOnly = True
        Me.fiab.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fiab.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.fiab.Visible = False
        Me.fiab.Width = 40
        '
        'fiac
        '
        Me.fiac.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.fiac.DefaultCellStyle = DataGridViewCellStyle19
        Me.fiac.FillWeight = 40.0!
        Me.fiac.HeaderText = "Activ"
        Me.fiac.Name = "fiac"
        Me.fiac.ReadOnly = True
        Me.fiac.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fiac.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.fiac.Visible = False
        Me.fiac.Width = 40
        '
        'fispv
        '
        Me.fispv.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle20.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fispv.DefaultCellStyle = DataGridViewCellStyle20
        Me.fispv.FillWeight = 33.0!
        Me.fispv.HeaderText = "SPV"
        Me.fispv.Name = "fispv"
        Me.fispv.ReadOnly = True
        Me.fispv.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fispv.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fispv.Width = 33
        '
        'fiefa
        '
        Me.fiefa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle21.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fiefa.DefaultCellStyle = DataGridViewCellStyle21
        Me.fiefa.FillWeight = 33.0!
        Me.fiefa.HeaderText = "eFa"
        Me.fiefa.Name = "fiefa"
        Me.fiefa.ReadOnly = True
        Me.fiefa.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fiefa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiefa.Visible = False
        Me.fiefa.Width = 33
        '
        'fietr
        '
        Me.fietr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle22.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fietr.DefaultCellStyle = DataGridViewCellStyle22
        Me.fietr.FillWeight = 33.0!
        Me.fietr.HeaderText = "eTr"
        Me.fietr.Name = "fietr"
        Me.fietr.ReadOnly = True
        Me.fietr.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fietr.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fietr.Visible = False
        Me.fietr.Width = 33
        '
        'fiepl
        '
        Me.fiepl.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle23.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fiepl.DefaultCellStyle = DataGridViewCellStyle23
        Me.fiepl.FillWeight = 33.0!
        Me.fiepl.HeaderText = "EPL"
        Me.fiepl.Name = "fiepl"
        Me.fiepl.ReadOnly = True
        Me.fiepl.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fiepl.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiepl.Width = 33
        '
        'fistp
        '
        Me.fistp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle24.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fistp.DefaultCellStyle = DataGridViewCellStyle24
        Me.fistp.FillWeight = 33.0!
        Me.fistp.HeaderText = "STP"
        Me.fistp.Name = "fistp"
        Me.fistp.ReadOnly = True
        Me.fistp.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fistp.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fistp.Width = 33
        '
        'fiusn
        '
        Me.fiusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fiusn.HeaderText = "User"
        Me.fiusn.Name = "fiusn"
        Me.fiusn.ReadOnly = True
        Me.fiusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fiusn.Visible = False
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Transparent
        Me.Panel5.Controls.Add(Me.fibtninstrumente)
        Me.Panel5.Controls.Add(Me.fiupd)
        Me.Panel5.Controls.Add(Me.panelfisearch)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(3, 31)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(558, 26)
        Me.Panel5.TabIndex = 2
        '
        'fibtninstrumente
        '
        Me.fibtninstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fibtninstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.fibtninstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.fibtninstrumente.Image = My.Resources.Resources.ard
        Me.fibtninstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.fibtninstrumente.Location = New System.Drawing.Point(260, 2)
        Me.fibtninstrumente.Name = "fibtninstrumente"
        Me.fibtninstrumente.Size = New System.Drawing.Size(80, 22)
        Me.fibtninstrumente.TabIndex = 56
        Me.fibtninstrumente.Text = "Instrumente"
        Me.fibtninstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.fibtninstrumente.UseVisualStyleBackColor = True
        '
        'fiupd
        '
        Me.fiupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fiupd.AutoSize = True
        Me.fiupd.Location = New System.Drawing.Point(346, 7)
        Me.fiupd.Name = "fiupd"
        Me.fiupd.Size = New System.Drawing.Size(10, 13)
        Me.fiupd.TabIndex = 59
        Me.fiupd.Text = "."
        '
        'panelfisearch
        '
        Me.panelfisearch.BackColor = System.Drawing.Color.White
        Me.panelfisearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelfisearch.Controls.Add(Me.fifss)
        Me.panelfisearch.Controls.Add(Me.fifsearch)
        Me.panelfisearch.Controls.Add(Me.fifsc)
        Me.panelfisearch.Location = New System.Drawing.Point(0, 2)
        Me.panelfisearch.Name = "panelfisearch"
        Me.panelfisearch.Size = New System.Drawing.Size(260, 22)
        Me.panelfisearch.TabIndex = 55
        '
        'fifss
        '
        Me.fifss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fifss.BackColor = System.Drawing.Color.White
        Me.fifss.Image = My.Resources.Resources.refresh
        Me.fifss.ImageLocation = ""
        Me.fifss.Location = New System.Drawing.Point(242, 2)
        Me.fifss.Name = "fifss"
        Me.fifss.Size = New System.Drawing.Size(16, 16)
        Me.fifss.TabIndex = 65
        Me.fifss.TabStop = False
        '
        'fifsearch
        '
        Me.fifsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.fifsearch.DetectUrls = False
        Me.fifsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.fifsearch.ForeColor = System.Drawing.Color.Silver
        Me.fifsearch.Location = New System.Drawing.Point(0, 0)
        Me.fifsearch.Multiline = False
        Me.fifsearch.Name = "fifsearch"
    End Sub

End Class
