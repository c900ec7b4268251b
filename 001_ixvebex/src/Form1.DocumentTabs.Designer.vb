Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle34 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle35 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle36 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle28 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.AcSterge.Size = New System.Drawing.Size(165, 22)
        Me.AcSterge.Text = "Șterge"
        Me.AcCautaLu.Image = Global.ixvebex.My.Resources.Resources.magnifier
        Me.AcCautaLu.Name = "AcCautaLu"
        Me.AcCautaLu.Size = New System.Drawing.Size(165, 22)
        Me.AcCautaLu.Text = "Cauta Lu"
        Me.AcCauta.Image = Global.ixvebex.My.Resources.Resources.magnifier
        Me.AcCauta.Name = "AcCauta"
        Me.AcCauta.Size = New System.Drawing.Size(165, 22)
        Me.AcCauta.Text = "Caută"
        Me.AcMenuTbl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.v_accui, Me.v_accontract, Me.v_acactivitate, Me.v_acdata_init, Me.v_acdata_final, Me.v_acres, Me.v_acfurnizor, Me.v_acemail_ac_stare, Me.v_acusn, Me.ToolStripSeparator1, Me.AcReseteazaColoane, Me.AcOrdonareImplicita})
        Me.AcMenuTbl.Name = "MenuTbl"
        Me.AcMenuTbl.ShowCheckMargin = True
        Me.AcMenuTbl.ShowImageMargin = False
        Me.AcMenuTbl.Size = New System.Drawing.Size(174, 252)
        '
        'v_accui
        '
        Me.v_accui.CheckOnClick = True
        Me.v_accui.Name = "v_accui"
        Me.v_accui.Size = New System.Drawing.Size(173, 22)
        Me.v_accui.Text = "CIF"
        '
        'v_accontract
        '
        Me.v_accontract.CheckOnClick = True
        Me.v_accontract.Name = "v_accontract"
        Me.v_accontract.Size = New System.Drawing.Size(173, 22)
        Me.v_accontract.Text = "Contract"
        '
        'v_acactivitate
        '
        Me.v_acactivitate.CheckOnClick = True
        Me.v_acactivitate.Name = "v_acactivitate"
        Me.v_acactivitate.Size = New System.Drawing.Size(173, 22)
        Me.v_acactivitate.Text = "Activitate"
        '
        'v_acdata_init
        '
        Me.v_acdata_init.CheckOnClick = True
        Me.v_acdata_init.Name = "v_acdata_init"
        Me.v_acdata_init.Size = New System.Drawing.Size(173, 22)
        Me.v_acdata_init.Text = "Inițiată"
        '
        'v_acdata_final
        '
        Me.v_acdata_final.CheckOnClick = True
        Me.v_acdata_final.Name = "v_acdata_final"
        Me.v_acdata_final.Size = New System.Drawing.Size(173, 22)
        Me.v_acdata_final.Text = "Finalizată"
        '
        'v_acres
        '
        Me.v_acres.CheckOnClick = True
        Me.v_acres.Name = "v_acres"
        Me.v_acres.Size = New System.Drawing.Size(173, 22)
        Me.v_acres.Text = "Responsabil"
        '
        'v_acfurnizor
        '
        Me.v_acfurnizor.CheckOnClick = True
        Me.v_acfurnizor.Name = "v_acfurnizor"
        Me.v_acfurnizor.Size = New System.Drawing.Size(173, 22)
        Me.v_acfurnizor.Text = "Furnizor"
        '
        'v_acemail_ac_stare
        '
        Me.v_acemail_ac_stare.CheckOnClick = True
        Me.v_acemail_ac_stare.Name = "v_acemail_ac_stare"
        Me.v_acemail_ac_stare.Size = New System.Drawing.Size(173, 22)
        Me.v_acemail_ac_stare.Text = "Tr.Email"
        '
        'v_acusn
        '
        Me.v_acusn.CheckOnClick = True
        Me.v_acusn.Name = "v_acusn"
        Me.v_acusn.Size = New System.Drawing.Size(173, 22)
        Me.v_acusn.Text = "User"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(170, 6)
        '
        'AcReseteazaColoane
        '
        Me.AcReseteazaColoane.Name = "AcReseteazaColoane"
        Me.AcReseteazaColoane.Size = New System.Drawing.Size(173, 22)
        Me.AcReseteazaColoane.Text = "Resetează coloane"
        '
        'AcOrdonareImplicita
        '
        Me.AcOrdonareImplicita.Name = "AcOrdonareImplicita"
        Me.AcOrdonareImplicita.Size = New System.Drawing.Size(173, 22)
        Me.AcOrdonareImplicita.Text = "Ordonare implicită"
        '
        'AcMenuInstrumente
        '
        Me.AcMenuInstrumente.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AcAdaugaSolicitare, Me.AcActualizeaza, Me.AcRaportActivitati, Me.AcViz, Me.AcTransmiteEmailSMS, Me.AcAfisareColoane})
        Me.AcMenuInstrumente.Name = "spvMenuInstrumente"
        Me.AcMenuInstrumente.Size = New System.Drawing.Size(186, 136)
        '
        'AcAdaugaSolicitare
        '
        Me.AcAdaugaSolicitare.Image = Global.ixvebex.My.Resources.Resources.asterisk
        Me.AcAdaugaSolicitare.Name = "AcAdaugaSolicitare"
        Me.AcAdaugaSolicitare.Size = New System.Drawing.Size(185, 22)
        Me.AcAdaugaSolicitare.Text = "Adaugă solicitare"
        '
        'AcActualizeaza
        '
        Me.AcActualizeaza.Image = Global.ixvebex.My.Resources.Resources.refresh
        Me.AcActualizeaza.Name = "AcActualizeaza"
        Me.AcActualizeaza.Size = New System.Drawing.Size(185, 22)
        Me.AcActualizeaza.Text = "Actualizează lista"
        '
        'AcRaportActivitati
        '
        Me.AcRaportActivitati.Image = Global.ixvebex.My.Resources.Resources.list
        Me.AcRaportActivitati.Name = "AcRaportActivitati"
        Me.AcRaportActivitati.Size = New System.Drawing.Size(185, 22)
        Me.AcRaportActivitati.Text = "Raport activități"
        '
        'AcViz
        '
        Me.AcViz.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AcAscundeLista, Me.AcAscundeToate, Me.AcArataLista, Me.AcArataToate})
        Me.AcViz.Name = "AcViz"
        Me.AcViz.Size = New System.Drawing.Size(185, 22)
        Me.AcViz.Text = "Vizibilitate"
        '
        'AcAscundeLista
        '
        Me.AcAscundeLista.Image = Global.ixvebex.My.Resources.Resources.eyebar
        Me.AcAscundeLista.Name = "AcAscundeLista"
        Me.AcAscundeLista.Size = New System.Drawing.Size(150, 22)
        Me.AcAscundeLista.Text = "Ascunde lista"
        '
        'AcAscundeToate
        '
        Me.AcAscundeToate.Image = Global.ixvebex.My.Resources.Resources.eyebar
        Me.AcAscundeToate.Name = "AcAscundeToate"
        Me.AcAscundeToate.Size = New System.Drawing.Size(150, 22)
        Me.AcAscundeToate.Text = "Ascunde toate"
        '
        'AcArataLista
        '
        Me.AcArataLista.Image = Global.ixvebex.My.Resources.Resources.eye
        Me.AcArataLista.Name = "AcArataLista"
        Me.AcArataLista.Size = New System.Drawing.Size(150, 22)
        Me.AcArataLista.Text = "Arată lista"
        '
        'AcArataToate
        '
        Me.AcArataToate.Image = Global.ixvebex.My.Resources.Resources.eye
        Me.AcArataToate.Name = "AcArataToate"
        Me.AcArataToate.Size = New System.Drawing.Size(150, 22)
        Me.AcArataToate.Text = "Arată toate"
        '
        'AcTransmiteEmailSMS
        '
        Me.AcTransmiteEmailSMS.Image = Global.ixvebex.My.Resources.Resources.email
        Me.AcTransmiteEmailSMS.Name = "AcTransmiteEmailSMS"
        Me.AcTransmiteEmailSMS.Size = New System.Drawing.Size(185, 22)
        Me.AcTransmiteEmailSMS.Text = "Transmite email/SMS"
        '
        'AcAfisareColoane
        '
        Me.AcAfisareColoane.Image = Global.ixvebex.My.Resources.Resources.cols
        Me.AcAfisareColoane.Name = "AcAfisareColoane"
        Me.AcAfisareColoane.Size = New System.Drawing.Size(185, 22)
        Me.AcAfisareColoane.Text = "Afișare coloane"
        '
        'btn_update
        '
        Me.btn_update.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_update.BackColor = System.Drawing.Color.RoyalBlue
        Me.btn_update.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_update.ForeColor = System.Drawing.Color.White
        Me.btn_update.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_update.Location = New System.Drawing.Point(558, 4)
        Me.btn_update.Name = "btn_update"
        Me.btn_update.Size = New System.Drawing.Size(81, 22)
        Me.btn_update.TabIndex = 56
        Me.btn_update.Text = "Actualizează"
        Me.btn_update.UseVisualStyleBackColor = False
        Me.btn_update.Visible = False
        '
        'iver
        '
        Me.iver.BackColor = System.Drawing.Color.DodgerBlue
        Me.iver.Dock = System.Windows.Forms.DockStyle.Top
        Me.iver.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.iver.ForeColor = System.Drawing.Color.White
        Me.iver.Location = New System.Drawing.Point(0, 0)
        Me.iver.Name = "iver"
        Me.iver.Size = New System.Drawing.Size(644, 30)
        Me.iver.TabIndex = 57
        Me.iver.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.iver.Visible = False
        '
        'DotNetBarTabcontrol1
        '
        Me.DotNetBarTabcontrol1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabde)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabfa)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabtr)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabsp)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabac)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabcf)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.tabae)
        Me.DotNetBarTabcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DotNetBarTabcontrol1.ItemSize = New System.Drawing.Size(40, 76)
        Me.DotNetBarTabcontrol1.Location = New System.Drawing.Point(0, 30)
        Me.DotNetBarTabcontrol1.Multiline = True
        Me.DotNetBarTabcontrol1.Name = "DotNetBarTabcontrol1"
        Me.DotNetBarTabcontrol1.SelectedIndex = 0
        Me.DotNetBarTabcontrol1.Size = New System.Drawing.Size(644, 289)
        Me.DotNetBarTabcontrol1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.DotNetBarTabcontrol1.TabIndex = 1
        '
        'tabde
        '
        Me.tabde.BackColor = System.Drawing.Color.White
        Me.tabde.Controls.Add(Me.DataGridView1)
        Me.tabde.Controls.Add(Me.Panel1)
        Me.tabde.Controls.Add(Me.ibox)
        Me.tabde.Controls.Add(Me.destart)
        Me.tabde.Location = New System.Drawing.Point(80, 0)
        Me.tabde.Name = "tabde"
        Me.tabde.Padding = New System.Windows.Forms.Padding(3)
        Me.tabde.Size = New System.Drawing.Size(564, 289)
        Me.tabde.TabIndex = 0
        Me.tabde.Text = "Declarații"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.de_id, Me.defirma, Me.decui, Me.deluna, Me.detip, Me.deamef, Me.destare_text, Me.derecip_id, Me.derecip_data, Me.deemail_de_stare, Me.deplati, Me.deusn})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(3, 57)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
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
        Me.DataGridView1.Size = New System.Drawing.Size(558, 99)
        Me.DataGridView1.TabIndex = 12
        '
        'de_id
        '
        Me.de_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.de_id.HeaderText = "id"
        Me.de_id.Name = "de_id"
        Me.de_id.ReadOnly = True
        Me.de_id.Visible = False
        '
        'defirma
        '
        Me.defirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.defirma.HeaderText = "Nume"
        Me.defirma.Name = "defirma"
        Me.defirma.ReadOnly = True
        Me.defirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.defirma.Width = 120
        '
        'decui
        '
        Me.decui.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.decui.HeaderText = "CIF"
        Me.decui.Name = "decui"
        Me.decui.ReadOnly = True
        Me.decui.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.decui.Visible = False
        Me.decui.Width = 56
        '
        'deluna
        '
        Me.deluna.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.deluna.FillWeight = 50.0!
        Me.deluna.HeaderText = "Luna"
        Me.deluna.Name = "deluna"
        Me.deluna.ReadOnly = True
        Me.deluna.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.deluna.Width = 50
        '
        'detip
        '
        Me.detip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.detip.FillWeight = 45.0!
        Me.detip.HeaderText = "Tip"
        Me.detip.Name = "detip"
        Me.detip.ReadOnly = True
        Me.detip.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.detip.Width = 45
        '
        'deamef
        '
        Me.deamef.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.deamef.FillWeight = 130.0!
        Me.deamef.HeaderText = "AMEF"
        Me.deamef.Name = "deamef"
        Me.deamef.ReadOnly = True
        Me.deamef.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.deamef.Visible = False
        Me.deamef.Width = 130
        '
        'destare_text
        '
        Me.destare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.destare_text.FillWeight = 50.0!
        Me.destare_text.HeaderText = "Stare"
        Me.destare_text.Name = "destare_text"
        Me.destare_text.ReadOnly = True
        Me.destare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'derecip_id
        '
        Me.derecip_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.derecip_id.HeaderText = "Index"
        Me.derecip_id.Name = "derecip_id"
        Me.derecip_id.ReadOnly = True
        Me.derecip_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.derecip_id.Visible = False
        Me.derecip_id.Width = 63
        '
        'derecip_data
        '
        Me.derecip_data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.derecip_data.HeaderText = "Data"
        Me.derecip_data.Name = "derecip_data"
        Me.derecip_data.ReadOnly = True
        Me.derecip_data.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.derecip_data.Visible = False
        Me.derecip_data.Width = 63
        '
        'deemail_de_stare
        '
        Me.deemail_de_stare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.deemail_de_stare.DefaultCellStyle = DataGridViewCellStyle14
        Me.deemail_de_stare.FillWeight = 50.0!
        Me.deemail_de_stare.HeaderText = "Tr.Email"
        Me.deemail_de_stare.Name = "deemail_de_stare"
        Me.deemail_de_stare.ReadOnly = True
        Me.deemail_de_stare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.deemail_de_stare.Visible = False
        Me.deemail_de_stare.Width = 50
        '
        'deplati
        '
        Me.deplati.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle34.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.deplati.DefaultCellStyle = DataGridViewCellStyle34
        Me.deplati.HeaderText = "Plăți"
        Me.deplati.Name = "deplati"
        Me.deplati.ReadOnly = True
        Me.deplati.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.deplati.Width = 50
        '
        'deusn
        '
        Me.deusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.deusn.HeaderText = "User"
        Me.deusn.Name = "deusn"
        Me.deusn.ReadOnly = True
        Me.deusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.deusn.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.btninstrumente)
        Me.Panel1.Controls.Add(Me.depp)
        Me.Panel1.Controls.Add(Me.deurmz)
        Me.Panel1.Controls.Add(Me.paneldesearch)
        Me.Panel1.Controls.Add(Me.upd)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(3, 31)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(558, 26)
        Me.Panel1.TabIndex = 1
        '
        'btninstrumente
        '
        Me.btninstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btninstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btninstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btninstrumente.Image = Global.ixvebex.My.Resources.Resources.ard
        Me.btninstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btninstrumente.Location = New System.Drawing.Point(260, 2)
        Me.btninstrumente.Name = "btninstrumente"
        Me.btninstrumente.Size = New System.Drawing.Size(80, 22)
        Me.btninstrumente.TabIndex = 17
        Me.btninstrumente.Text = "Instrumente"
        Me.btninstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btninstrumente.UseVisualStyleBackColor = True
        '
        'depp
        '
        Me.depp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.depp.Location = New System.Drawing.Point(535, 2)
        Me.depp.Name = "depp"
        Me.depp.Size = New System.Drawing.Size(20, 20)
        Me.depp.TabIndex = 57
        Me.depp.TabStop = False
        '
        'deurmz
        '
        Me.deurmz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.deurmz.BackColor = System.Drawing.Color.Transparent
        Me.deurmz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.deurmz.Location = New System.Drawing.Point(480, 3)
        Me.deurmz.Name = "deurmz"
        Me.deurmz.Size = New System.Drawing.Size(50, 20)
        Me.deurmz.TabIndex = 0
        Me.deurmz.Text = "-"
        Me.deurmz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'paneldesearch
        '
        Me.paneldesearch.BackColor = System.Drawing.Color.White
        Me.paneldesearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.paneldesearch.Controls.Add(Me.defss)
        Me.paneldesearch.Controls.Add(Me.defsearch)
        Me.paneldesearch.Controls.Add(Me.defsc)
        Me.paneldesearch.Location = New System.Drawing.Point(0, 2)
        Me.paneldesearch.Name = "paneldesearch"
        Me.paneldesearch.Size = New System.Drawing.Size(260, 22)
        Me.paneldesearch.TabIndex = 54
        '
        'defss
        '
        Me.defss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.defss.BackColor = System.Drawing.Color.White
        Me.defss.Image = Global.ixvebex.My.Resources.Resources.refresh
        Me.defss.ImageLocation = ""
        Me.defss.Location = New System.Drawing.Point(242, 2)
        Me.defss.Name = "defss"
        Me.defss.Size = New System.Drawing.Size(16, 16)
        Me.defss.TabIndex = 63
        Me.defss.TabStop = False
        '
        'defsearch
        '
        Me.defsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.defsearch.DetectUrls = False
        Me.defsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.defsearch.ForeColor = System.Drawing.Color.Silver
        Me.defsearch.Location = New System.Drawing.Point(0, 0)
        Me.defsearch.Multiline = False
        Me.defsearch.Name = "defsearch"
        Me.defsearch.Size = New System.Drawing.Size(135, 18)
        Me.defsearch.TabIndex = 2
        Me.defsearch.Text = "Caută..."
        '
        'defsc
        '
        Me.defsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.defsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.defsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.defsc.Location = New System.Drawing.Point(218, 4)
        Me.defsc.Name = "defsc"
        Me.defsc.Size = New System.Drawing.Size(25, 12)
        Me.defsc.TabIndex = 64
        Me.defsc.Text = "9999"
        Me.defsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'upd
        '
        Me.upd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.upd.AutoSize = True
        Me.upd.Location = New System.Drawing.Point(346, 7)
        Me.upd.Name = "upd"
        Me.upd.Size = New System.Drawing.Size(10, 13)
        Me.upd.TabIndex = 55
        Me.upd.Text = "."
        '
        'ibox
        '
        Me.ibox.BackColor = System.Drawing.Color.Orange
        Me.ibox.Dock = System.Windows.Forms.DockStyle.Top
        Me.ibox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ibox.Location = New System.Drawing.Point(3, 3)
        Me.ibox.Name = "ibox"
        Me.ibox.Size = New System.Drawing.Size(558, 28)
        Me.ibox.TabIndex = 18
        Me.ibox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ibox.Visible = False
        '
        'destart
        '
        Me.destart.BackColor = System.Drawing.Color.DarkViolet
        Me.destart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.destart.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.destart.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.destart.Image = Global.ixvebex.My.Resources.Resources.upcloud
        Me.destart.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.destart.Location = New System.Drawing.Point(3, 156)
        Me.destart.Name = "destart"
        Me.destart.Padding = New System.Windows.Forms.Padding(10)
        Me.destart.Size = New System.Drawing.Size(558, 130)
        Me.destart.TabIndex = 15
        Me.destart.Text = "..."
        Me.destart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.destart.Visible = False
        '
        'tabfa
        '
        Me.tabfa.BackColor = System.Drawing.Color.White
        Me.tabfa.Controls.Add(Me.DataGridView4)
        Me.tabfa.Controls.Add(Me.Panel3)
        Me.tabfa.Controls.Add(Me.faibox)
        Me.tabfa.Controls.Add(Me.fastart)
        Me.tabfa.Location = New System.Drawing.Point(80, 0)
        Me.tabfa.Name = "tabfa"
        Me.tabfa.Padding = New System.Windows.Forms.Padding(3)
        Me.tabfa.Size = New System.Drawing.Size(564, 289)
        Me.tabfa.TabIndex = 1
        Me.tabfa.Text = "Facturi"
        '
        'DataGridView4
        '
        Me.DataGridView4.AllowUserToAddRows = False
        Me.DataGridView4.AllowUserToDeleteRows = False
        Me.DataGridView4.AllowUserToResizeRows = False
        Me.DataGridView4.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView4.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle35.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle35.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle35.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle35.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle35.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle35.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView4.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle35
        Me.DataGridView4.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView4.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.fa_id, Me.fatip, Me.facif, Me.fafirma_f, Me.facif_f, Me.fafirma_c, Me.facif_c, Me.fafirma_l, Me.fafact_id, Me.fafact_data, Me.fafact_sum, Me.fafact_ctr, Me.fafact_ord, Me.faaviz_id, Me.fastare_text, Me.farecip_id, Me.famesaj_id, Me.farecip_data, Me.faemail_fa_stare, Me.fausn})
        DataGridViewCellStyle36.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle36.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle36.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle36.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle36.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle36.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView4.DefaultCellStyle = DataGridViewCellStyle36
        Me.DataGridView4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView4.GridColor = System.Drawing.Color.White
        Me.DataGridView4.Location = New System.Drawing.Point(3, 57)
        Me.DataGridView4.Name = "DataGridView4"
        Me.DataGridView4.ReadOnly = True
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView4.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridView4.RowHeadersVisible = False
        Me.DataGridView4.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView4.ShowCellToolTips = False
        Me.DataGridView4.Size = New System.Drawing.Size(558, 99)
        Me.DataGridView4.TabIndex = 22
        '
        'fa_id
        '
        Me.fa_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fa_id.HeaderText = "id"
        Me.fa_id.Name = "fa_id"
        Me.fa_id.ReadOnly = True
        Me.fa_id.Visible = False
        '
        'fatip
        '
        Me.fatip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fatip.HeaderText = "Tip"
        Me.fatip.Name = "fatip"
        Me.fatip.ReadOnly = True
        Me.fatip.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fatip.Width = 40
        '
        'facif
        '
        Me.facif.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.facif.HeaderText = "CIF_SPV"
        Me.facif.Name = "facif"
        Me.facif.ReadOnly = True
        Me.facif.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.facif.Visible = False
        Me.facif.Width = 56
        '
        'fafirma_f
        '
        Me.fafirma_f.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafirma_f.HeaderText = "Furnizor"
        Me.fafirma_f.Name = "fafirma_f"
        Me.fafirma_f.ReadOnly = True
        Me.fafirma_f.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafirma_f.Width = 110
        '
        'facif_f
        '
        Me.facif_f.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.facif_f.HeaderText = "CIF_Fu"
        Me.facif_f.Name = "facif_f"
        Me.facif_f.ReadOnly = True
        Me.facif_f.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.facif_f.Visible = False
        Me.facif_f.Width = 56
        '
        'fafirma_c
        '
        Me.fafirma_c.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafirma_c.HeaderText = "Cumpărător"
        Me.fafirma_c.Name = "fafirma_c"
        Me.fafirma_c.ReadOnly = True
        Me.fafirma_c.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafirma_c.Width = 110
        '
        'facif_c
        '
        Me.facif_c.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.facif_c.HeaderText = "CIF_Cu"
        Me.facif_c.Name = "facif_c"
        Me.facif_c.ReadOnly = True
        Me.facif_c.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.facif_c.Visible = False
        Me.facif_c.Width = 56
        '
        'fafirma_l
        '
        Me.fafirma_l.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafirma_l.HeaderText = "Livrare"
        Me.fafirma_l.Name = "fafirma_l"
        Me.fafirma_l.ReadOnly = True
        Me.fafirma_l.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafirma_l.Visible = False
        Me.fafirma_l.Width = 110
        '
        'fafact_id
        '
        Me.fafact_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafact_id.HeaderText = "NrFact"
        Me.fafact_id.Name = "fafact_id"
        Me.fafact_id.ReadOnly = True
        Me.fafact_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafact_id.Visible = False
        Me.fafact_id.Width = 60
        '
        'fafact_data
        '
        Me.fafact_data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafact_data.HeaderText = "DataFact"
        Me.fafact_data.Name = "fafact_data"
        Me.fafact_data.ReadOnly = True
        Me.fafact_data.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafact_data.Visible = False
        Me.fafact_data.Width = 63
        '
        'fafact_sum
        '
        Me.fafact_sum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.fafact_sum.DefaultCellStyle = DataGridViewCellStyle23
        Me.fafact_sum.HeaderText = "Sumă"
        Me.fafact_sum.Name = "fafact_sum"
        Me.fafact_sum.ReadOnly = True
        Me.fafact_sum.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafact_sum.Width = 60
        '
        'fafact_ctr
        '
        Me.fafact_ctr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafact_ctr.HeaderText = "Contract"
        Me.fafact_ctr.Name = "fafact_ctr"
        Me.fafact_ctr.ReadOnly = True
        Me.fafact_ctr.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafact_ctr.Visible = False
        '
        'fafact_ord
        '
        Me.fafact_ord.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fafact_ord.HeaderText = "Comandă"
        Me.fafact_ord.Name = "fafact_ord"
        Me.fafact_ord.ReadOnly = True
        Me.fafact_ord.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fafact_ord.Visible = False
        '
        'faaviz_id
        '
        Me.faaviz_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.faaviz_id.HeaderText = "Aviz"
        Me.faaviz_id.Name = "faaviz_id"
        Me.faaviz_id.ReadOnly = True
        Me.faaviz_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.faaviz_id.Visible = False
        Me.faaviz_id.Width = 60
        '
        'fastare_text
        '
        Me.fastare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.fastare_text.FillWeight = 50.0!
        Me.fastare_text.HeaderText = "Stare"
        Me.fastare_text.Name = "fastare_text"
        Me.fastare_text.ReadOnly = True
        Me.fastare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'farecip_id
        '
        Me.farecip_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.farecip_id.HeaderText = "ID_Încărcare"
        Me.farecip_id.Name = "farecip_id"
        Me.farecip_id.ReadOnly = True
        Me.farecip_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.farecip_id.Visible = False
        Me.farecip_id.Width = 70
        '
        'famesaj_id
        '
        Me.famesaj_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.famesaj_id.HeaderText = "ID_Descărcare"
        Me.famesaj_id.Name = "famesaj_id"
        Me.famesaj_id.ReadOnly = True
        Me.famesaj_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.famesaj_id.Visible = False
        Me.famesaj_id.Width = 70
        '
        'farecip_data
        '
        Me.farecip_data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.farecip_data.HeaderText = "Data"
        Me.farecip_data.Name = "farecip_data"
        Me.farecip_data.ReadOnly = True
        Me.farecip_data.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.farecip_data.Width = 63
        '
        'faemail_fa_stare
        '
        Me.faemail_fa_stare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle26.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.faemail_fa_stare.DefaultCellStyle = DataGridViewCellStyle26
        Me.faemail_fa_stare.FillWeight = 50.0!
        Me.faemail_fa_stare.HeaderText = "Tr.Email"
        Me.faemail_fa_stare.Name = "faemail_fa_stare"
        Me.faemail_fa_stare.ReadOnly = True
        Me.faemail_fa_stare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.faemail_fa_stare.Visible = False
        Me.faemail_fa_stare.Width = 50
        '
        'fausn
        '
        Me.fausn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.fausn.HeaderText = "User"
        Me.fausn.Name = "fausn"
        Me.fausn.ReadOnly = True
        Me.fausn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.fausn.Visible = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.fabtninstrumente)
        Me.Panel3.Controls.Add(Me.faurmz)
        Me.Panel3.Controls.Add(Me.fvpp)
        Me.Panel3.Controls.Add(Me.faupd)
        Me.Panel3.Controls.Add(Me.panelfasearch)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(3, 31)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(558, 26)
        Me.Panel3.TabIndex = 21
        '
        'fabtninstrumente
        '
        Me.fabtninstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fabtninstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.fabtninstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.fabtninstrumente.Image = Global.ixvebex.My.Resources.Resources.ard
        Me.fabtninstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.fabtninstrumente.Location = New System.Drawing.Point(260, 2)
        Me.fabtninstrumente.Name = "fabtninstrumente"
        Me.fabtninstrumente.Size = New System.Drawing.Size(80, 22)
        Me.fabtninstrumente.TabIndex = 56
        Me.fabtninstrumente.Text = "Instrumente"
        Me.fabtninstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.fabtninstrumente.UseVisualStyleBackColor = True
        '
        'faurmz
        '
        Me.faurmz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.faurmz.BackColor = System.Drawing.Color.Transparent
        Me.faurmz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.faurmz.Location = New System.Drawing.Point(480, 3)
        Me.faurmz.Name = "faurmz"
        Me.faurmz.Size = New System.Drawing.Size(50, 20)
        Me.faurmz.TabIndex = 12
        Me.faurmz.Text = "-"
        Me.faurmz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fvpp
        '
        Me.fvpp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fvpp.Location = New System.Drawing.Point(535, 2)
        Me.fvpp.Name = "fvpp"
        Me.fvpp.Size = New System.Drawing.Size(20, 20)
        Me.fvpp.TabIndex = 59
        Me.fvpp.TabStop = False
        '
        'faupd
        '
        Me.faupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.faupd.AutoSize = True
        Me.faupd.Location = New System.Drawing.Point(346, 7)
        Me.faupd.Name = "faupd"
        Me.faupd.Size = New System.Drawing.Size(10, 13)
        Me.faupd.TabIndex = 57
        Me.faupd.Text = "."
        '
        'panelfasearch
        '
        Me.panelfasearch.BackColor = System.Drawing.Color.White
        Me.panelfasearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelfasearch.Controls.Add(Me.fafss)
        Me.panelfasearch.Controls.Add(Me.fafsearch)
        Me.panelfasearch.Controls.Add(Me.fafsc)
        Me.panelfasearch.Location = New System.Drawing.Point(0, 2)
        Me.panelfasearch.Name = "panelfasearch"
        Me.panelfasearch.Size = New System.Drawing.Size(260, 22)
        Me.panelfasearch.TabIndex = 58
        '
        'fafss
        '
        Me.fafss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fafss.BackColor = System.Drawing.Color.White
        Me.fafss.Image = Global.ixvebex.My.Resources.Resources.refresh
        Me.fafss.ImageLocation = ""
        Me.fafss.Location = New System.Drawing.Point(242, 2)
        Me.fafss.Name = "fafss"
        Me.fafss.Size = New System.Drawing.Size(16, 16)
        Me.fafss.TabIndex = 64
        Me.fafss.TabStop = False
        '
        'fafsearch
        '
        Me.fafsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.fafsearch.DetectUrls = False
        Me.fafsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.fafsearch.ForeColor = System.Drawing.Color.Silver
        Me.fafsearch.Location = New System.Drawing.Point(0, 0)
        Me.fafsearch.Multiline = False
        Me.fafsearch.Name = "fafsearch"
        Me.fafsearch.Size = New System.Drawing.Size(135, 18)
        Me.fafsearch.TabIndex = 2
        Me.fafsearch.Text = "Caută..."
        '
        'fafsc
        '
        Me.fafsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fafsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fafsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.fafsc.Location = New System.Drawing.Point(218, 4)
        Me.fafsc.Name = "fafsc"
        Me.fafsc.Size = New System.Drawing.Size(25, 12)
        Me.fafsc.TabIndex = 65
        Me.fafsc.Text = "9999"
        Me.fafsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'faibox
        '
        Me.faibox.BackColor = System.Drawing.Color.Orange
        Me.faibox.Dock = System.Windows.Forms.DockStyle.Top
        Me.faibox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.faibox.Location = New System.Drawing.Point(3, 3)
        Me.faibox.Name = "faibox"
        Me.faibox.Size = New System.Drawing.Size(558, 28)
        Me.faibox.TabIndex = 23
        Me.faibox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.faibox.Visible = False
        '
        'fastart
        '
        Me.fastart.BackColor = System.Drawing.Color.DarkViolet
        Me.fastart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fastart.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fastart.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.fastart.Image = Global.ixvebex.My.Resources.Resources.upcloud
        Me.fastart.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.fastart.Location = New System.Drawing.Point(3, 156)
        Me.fastart.Name = "fastart"
        Me.fastart.Padding = New System.Windows.Forms.Padding(10)
        Me.fastart.Size = New System.Drawing.Size(558, 130)
        Me.fastart.TabIndex = 24
        Me.fastart.Text = "..."
        Me.fastart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.fastart.Visible = False
        '
        'tabtr
        '
        Me.tabtr.BackColor = System.Drawing.Color.White
        Me.tabtr.Controls.Add(Me.DataGridView5)
        Me.tabtr.Controls.Add(Me.Panel2)
        Me.tabtr.Controls.Add(Me.tribox)
        Me.tabtr.Controls.Add(Me.trstart)
        Me.tabtr.Location = New System.Drawing.Point(80, 0)
        Me.tabtr.Name = "tabtr"
        Me.tabtr.Padding = New System.Windows.Forms.Padding(3)
        Me.tabtr.Size = New System.Drawing.Size(564, 289)
        Me.tabtr.TabIndex = 6
        Me.tabtr.Text = "Transporturi"
        '
        'DataGridView5
        '
        Me.DataGridView5.AllowUserToAddRows = False
        Me.DataGridView5.AllowUserToDeleteRows = False
        Me.DataGridView5.AllowUserToResizeRows = False
        Me.DataGridView5.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView5.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView5.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridView5.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView5.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.tr_id, Me.trfirma, Me.trcif, Me.trfirma_p, Me.trfirma_t, Me.trtr_tipop, Me.trvehicul, Me.trtr_data, Me.trtr_ref, Me.trstare_text, Me.trrecip_uit, Me.trrecip_id, Me.trrecip_data, Me.tremail_tr_stare, Me.trusn})
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView5.DefaultCellStyle = DataGridViewCellStyle17
        Me.DataGridView5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView5.GridColor = System.Drawing.Color.White
        Me.DataGridView5.Location = New System.Drawing.Point(3, 57)
        Me.DataGridView5.Name = "DataGridView5"
        Me.DataGridView5.ReadOnly = True
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView5.RowHeadersDefaultCellStyle = DataGridViewCellStyle18
        Me.DataGridView5.RowHeadersVisible = False
        Me.DataGridView5.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView5.ShowCellToolTips = False
        Me.DataGridView5.Size = New System.Drawing.Size(558, 99)
        Me.DataGridView5.TabIndex = 25
        '
        'tr_id
        '
        Me.tr_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.tr_id.HeaderText = "id"
        Me.tr_id.Name = "tr_id"
        Me.tr_id.ReadOnly = True
        Me.tr_id.Visible = False
        '
        'trfirma
        '
        Me.trfirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trfirma.HeaderText = "Nume"
        Me.trfirma.Name = "trfirma"
        Me.trfirma.ReadOnly = True
        Me.trfirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trfirma.Width = 120
        '
        'trcif
        '
        Me.trcif.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trcif.HeaderText = "CIF_SPV"
        Me.trcif.Name = "trcif"
        Me.trcif.ReadOnly = True
        Me.trcif.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trcif.Visible = False
        Me.trcif.Width = 56
        '
        'trfirma_p
        '
        Me.trfirma_p.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trfirma_p.HeaderText = "Partener"
        Me.trfirma_p.Name = "trfirma_p"
        Me.trfirma_p.ReadOnly = True
        Me.trfirma_p.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trfirma_p.Width = 120
        '
        'trfirma_t
        '
        Me.trfirma_t.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trfirma_t.HeaderText = "Transportator"
        Me.trfirma_t.Name = "trfirma_t"
        Me.trfirma_t.ReadOnly = True
        Me.trfirma_t.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trfirma_t.Visible = False
        Me.trfirma_t.Width = 120
        '
        'trtr_tipop
        '
        Me.trtr_tipop.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trtr_tipop.FillWeight = 40.0!
        Me.trtr_tipop.HeaderText = "TipOp"
        Me.trtr_tipop.Name = "trtr_tipop"
        Me.trtr_tipop.ReadOnly = True
        Me.trtr_tipop.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trtr_tipop.Visible = False
        Me.trtr_tipop.Width = 40
        '
        'trvehicul
        '
        Me.trvehicul.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trvehicul.FillWeight = 60.0!
        Me.trvehicul.HeaderText = "Vehicul"
        Me.trvehicul.Name = "trvehicul"
        Me.trvehicul.ReadOnly = True
        Me.trvehicul.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trvehicul.Visible = False
        Me.trvehicul.Width = 60
        '
        'trtr_data
        '
        Me.trtr_data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trtr_data.HeaderText = "DataTr"
        Me.trtr_data.Name = "trtr_data"
        Me.trtr_data.ReadOnly = True
        Me.trtr_data.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trtr_data.Visible = False
        Me.trtr_data.Width = 63
        '
        'trtr_ref
        '
        Me.trtr_ref.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trtr_ref.HeaderText = "Ref"
        Me.trtr_ref.Name = "trtr_ref"
        Me.trtr_ref.ReadOnly = True
        Me.trtr_ref.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trtr_ref.Visible = False
        Me.trtr_ref.Width = 60
        '
        'trstare_text
        '
        Me.trstare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.trstare_text.FillWeight = 50.0!
        Me.trstare_text.HeaderText = "Stare"
        Me.trstare_text.Name = "trstare_text"
        Me.trstare_text.ReadOnly = True
        Me.trstare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'trrecip_uit
        '
        Me.trrecip_uit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trrecip_uit.HeaderText = "UIT"
        Me.trrecip_uit.Name = "trrecip_uit"
        Me.trrecip_uit.ReadOnly = True
        Me.trrecip_uit.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trrecip_uit.Width = 120
        '
        'trrecip_id
        '
        Me.trrecip_id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trrecip_id.HeaderText = "Index"
        Me.trrecip_id.Name = "trrecip_id"
        Me.trrecip_id.ReadOnly = True
        Me.trrecip_id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trrecip_id.Visible = False
        Me.trrecip_id.Width = 68
        '
        'trrecip_data
        '
        Me.trrecip_data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trrecip_data.HeaderText = "Data"
        Me.trrecip_data.Name = "trrecip_data"
        Me.trrecip_data.ReadOnly = True
        Me.trrecip_data.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trrecip_data.Width = 63
        '
        'tremail_tr_stare
        '
        Me.tremail_tr_stare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle28.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle28.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tremail_tr_stare.DefaultCellStyle = DataGridViewCellStyle28
        Me.tremail_tr_stare.FillWeight = 50.0!
        Me.tremail_tr_stare.HeaderText = "Tr.Email"
        Me.tremail_tr_stare.Name = "tremail_tr_stare"
        Me.tremail_tr_stare.ReadOnly = True
        Me.tremail_tr_stare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.tremail_tr_stare.Visible = False
        Me.tremail_tr_stare.Width = 50
        '
        'trusn
        '
        Me.trusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.trusn.HeaderText = "User"
        Me.trusn.Name = "trusn"
        Me.trusn.ReadOnly = True
        Me.trusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.trusn.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.trbtninstrumente)
        Me.Panel2.Controls.Add(Me.trurmz)
        Me.Panel2.Controls.Add(Me.tvpp)
        Me.Panel2.Controls.Add(Me.trupd)
        Me.Panel2.Controls.Add(Me.paneltrsearch)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(3, 31)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(558, 26)
        Me.Panel2.TabIndex = 24
        '
        'trbtninstrumente
        '
        Me.trbtninstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbtninstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.trbtninstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.trbtninstrumente.Image = Global.ixvebex.My.Resources.Resources.ard
        Me.trbtninstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.trbtninstrumente.Location = New System.Drawing.Point(260, 2)
        Me.trbtninstrumente.Name = "trbtninstrumente"
        Me.trbtninstrumente.Size = New System.Drawing.Size(80, 22)
        Me.trbtninstrumente.TabIndex = 56
        Me.trbtninstrumente.Text = "Instrumente"
        Me.trbtninstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.trbtninstrumente.UseVisualStyleBackColor = True
        '
        'trurmz
        '
        Me.trurmz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trurmz.BackColor = System.Drawing.Color.Transparent
        Me.trurmz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.trurmz.Location = New System.Drawing.Point(480, 3)
        Me.trurmz.Name = "trurmz"
        Me.trurmz.Size = New System.Drawing.Size(50, 20)
        Me.trurmz.TabIndex = 12
        Me.trurmz.Text = "-"
        Me.trurmz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tvpp
        '
        Me.tvpp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvpp.Location = New System.Drawing.Point(535, 2)
        Me.tvpp.Name = "tvpp"
        Me.tvpp.Size = New System.Drawing.Size(20, 20)
        Me.tvpp.TabIndex = 59
        Me.tvpp.TabStop = False
        '
        'trupd
        '
        Me.trupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trupd.AutoSize = True
        Me.trupd.Location = New System.Drawing.Point(346, 7)
        Me.trupd.Name = "trupd"
        Me.trupd.Size = New System.Drawing.Size(10, 13)
        Me.trupd.TabIndex = 57
        Me.trupd.Text = "."
        '
        'paneltrsearch
        '
        Me.paneltrsearch.BackColor = System.Drawing.Color.White
        Me.paneltrsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.paneltrsearch.Controls.Add(Me.trfss)
        Me.paneltrsearch.Controls.Add(Me.trfsearch)
        Me.paneltrsearch.Controls.Add(Me.trfsc)
        Me.paneltrsearch.Location = New System.Drawing.Point(0, 2)
        Me.paneltrsearch.Name = "paneltrsearch"
        Me.paneltrsearch.Size = New System.Drawing.Size(260, 22)
        Me.paneltrsearch.TabIndex = 58
        '
        'trfss
        '
        Me.trfss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trfss.BackColor = System.Drawing.Color.White
        Me.trfss.Image = Global.ixvebex.My.Resources.Resources.refresh
        Me.trfss.ImageLocation = ""
        Me.trfss.Location = New System.Drawing.Point(242, 2)
        Me.trfss.Name = "trfss"
        Me.trfss.Size = New System.Drawing.Size(16, 16)
        Me.trfss.TabIndex = 64
        Me.trfss.TabStop = False
        '
        'trfsearch
        '
        Me.trfsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trfsearch.DetectUrls = False
        Me.trfsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.trfsearch.ForeColor = System.Drawing.Color.Silver
        Me.trfsearch.Location = New System.Drawing.Point(0, 0)
        Me.trfsearch.Multiline = False
        Me.trfsearch.Name = "trfsearch"
        Me.trfsearch.Size = New System.Drawing.Size(135, 18)
        Me.trfsearch.TabIndex = 2
        Me.trfsearch.Text = "Caută..."
        '
        'trfsc
        '
        Me.trfsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trfsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.trfsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.trfsc.Location = New System.Drawing.Point(218, 4)
        Me.trfsc.Name = "trfsc"
        Me.trfsc.Size = New System.Drawing.Size(25, 12)
        Me.trfsc.TabIndex = 65
        Me.trfsc.Text = "9999"
        Me.trfsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tribox
        '
        Me.tribox.BackColor = System.Drawing.Color.Orange
        Me.tribox.Dock = System.Windows.Forms.DockStyle.Top
        Me.tribox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tribox.Location = New System.Drawing.Point(3, 3)
        Me.tribox.Name = "tribox"
        Me.tribox.Size = New System.Drawing.Size(558, 28)
        Me.tribox.TabIndex = 26
        Me.tribox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tribox.Visible = False
        '
        'trstart
        '
        Me.trstart.BackColor = System.Drawing.Color.DarkViolet
        Me.trstart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.trstart.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.trstart.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.trstart.Image = Global.ixvebex.My.Resources.Resources.upcloud
        Me.trstart.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.trstart.Location = New System.Drawing.Point(3, 156)
        Me.trstart.Name = "trstart"
        Me.trstart.Padding = New System.Windows.Forms.Padding(10)
        Me.trstart.Size = New System.Drawing.Size(558, 130)
        Me.trstart.TabIndex = 27
        Me.trstart.Text = "..."
        Me.trstart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.trstart.Visible = False
        '
        'tabsp
        '
        Me.tabsp.BackColor = System.Drawing.Color.White
        Me.tabsp.Controls.Add(Me.DataGridView2)
        Me.tabsp.Controls.Add(Me.Panel4)
        Me.tabsp.Controls.Add(Me.spvibox)
        Me.tabsp.Location = New System.Drawing.Point(80, 0)
        Me.tabsp.Name = "tabsp"
        Me.tabsp.Padding = New System.Windows.Forms.Padding(3)
        Me.tabsp.Size = New System.Drawing.Size(564, 289)
        Me.tabsp.TabIndex = 4
        Me.tabsp.Text = "SPV"
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.White
    End Sub

End Class
