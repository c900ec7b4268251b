Partial Class Dialog7
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog7))
        Dim DataGridViewCellStyle958 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle959 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle960 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle961 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle962 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle963 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle964 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle965 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle966 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle967 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle968 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle969 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle970 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle971 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle972 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle973 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle974 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle975 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle976 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle977 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle978 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuVector = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.VeModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.VeSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuVars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.VaModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.VaSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAb = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AbModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.AbAddAc = New System.Windows.Forms.ToolStripMenuItem()
        Me.AbSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAc = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AcModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuFi = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FiModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.DotNetBarTabcontrol1 = New ixvebex.DotNetBarTabcontrol()
        Me.TabIdentificare = New System.Windows.Forms.TabPage()
        Me.ftpdopfv = New System.Windows.Forms.CheckBox()
        Me.vfcert = New System.Windows.Forms.PictureBox()
        Me.ftiptva = New System.Windows.Forms.ComboBox()
        Me.vfcp = New System.Windows.Forms.PictureBox()
        Me.fcp = New System.Windows.Forms.TextBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.vfali = New System.Windows.Forms.PictureBox()
        Me.fali = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.vfemaildecl = New System.Windows.Forms.PictureBox()
        Me.femaildecl = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.festopfv = New System.Windows.Forms.CheckBox()
        Me.fetr = New System.Windows.Forms.CheckBox()
        Me.fefa = New System.Windows.Forms.CheckBox()
        Me.fnropfv = New System.Windows.Forms.NumericUpDown()
        Me.vfcaen = New System.Windows.Forms.PictureBox()
        Me.vfiban = New System.Windows.Forms.PictureBox()
        Me.vfres = New System.Windows.Forms.PictureBox()
        Me.vfrepfun = New System.Windows.Forms.PictureBox()
        Me.vfrep = New System.Windows.Forms.PictureBox()
        Me.vftel = New System.Windows.Forms.PictureBox()
        Me.vfemail = New System.Windows.Forms.PictureBox()
        Me.vfregcom = New System.Windows.Forms.PictureBox()
        Me.vfadresa = New System.Windows.Forms.PictureBox()
        Me.vfnume = New System.Windows.Forms.PictureBox()
        Me.vfcui = New System.Windows.Forms.PictureBox()
        Me.fctr = New System.Windows.Forms.TextBox()
        Me.btnCtrImport = New System.Windows.Forms.Button()
        Me.btnCtrExport = New System.Windows.Forms.Button()
        Me.fnume = New System.Windows.Forms.TextBox()
        Me.femail = New System.Windows.Forms.TextBox()
        Me.fspv = New System.Windows.Forms.CheckBox()
        Me.fgrupa = New System.Windows.Forms.ComboBox()
        Me.loading = New System.Windows.Forms.PictureBox()
        Me.vcaen = New System.Windows.Forms.Label()
        Me.fcaen = New System.Windows.Forms.TextBox()
        Me.ftel = New System.Windows.Forms.TextBox()
        Me.tipopfv = New System.Windows.Forms.ComboBox()
        Me.fadresaspan = New System.Windows.Forms.Panel()
        Me.fadresa = New System.Windows.Forms.RichTextBox()
        Me.fcert = New System.Windows.Forms.ComboBox()
        Me.factiva = New System.Windows.Forms.CheckBox()
        Me.fres = New System.Windows.Forms.ComboBox()
        Me.fsuopfv = New System.Windows.Forms.CheckBox()
        Me.fcui = New System.Windows.Forms.TextBox()
        Me.fiban = New System.Windows.Forms.TextBox()
        Me.ftrez = New System.Windows.Forms.ComboBox()
        Me.fstp = New System.Windows.Forms.CheckBox()
        Me.frep = New System.Windows.Forms.TextBox()
        Me.fepl = New System.Windows.Forms.CheckBox()
        Me.frepfun = New System.Windows.Forms.TextBox()
        Me.fregcom = New System.Windows.Forms.TextBox()
        Me.fobs = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.femailplus = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.TabVector = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.veid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.obe = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.nue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.per = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vestart = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vestop = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.od = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.vvstart = New System.Windows.Forms.PictureBox()
        Me.vvobe = New System.Windows.Forms.PictureBox()
        Me.vnec = New System.Windows.Forms.CheckBox()
        Me.vtes = New System.Windows.Forms.ComboBox()
        Me.vtip = New System.Windows.Forms.ComboBox()
        Me.vnue = New System.Windows.Forms.TextBox()
        Me.btnRenuntaVe = New System.Windows.Forms.Button()
        Me.vobe = New System.Windows.Forms.ComboBox()
        Me.vexpl = New System.Windows.Forms.Label()
        Me.vper = New System.Windows.Forms.ComboBox()
        Me.btnModifVe = New System.Windows.Forms.Button()
        Me.vstop = New System.Windows.Forms.ComboBox()
        Me.vter = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.vstart = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Labelvab = New System.Windows.Forms.Label()
        Me.btnAddVe = New System.Windows.Forms.Button()
        Me.veval = New System.Windows.Forms.CheckBox()
        Me.TabVariabile = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.vvaid = New System.Windows.Forms.PictureBox()
        Me.vaid = New System.Windows.Forms.ComboBox()
        Me.vaval = New System.Windows.Forms.TextBox()
        Me.btnRenVar = New System.Windows.Forms.Button()
        Me.btnModVar = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.varid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.varval = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAddVar = New System.Windows.Forms.Button()
        Me.TabFisiere = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.fesel = New System.Windows.Forms.CheckBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.fpsel = New System.Windows.Forms.CheckBox()
        Me.vfemailfi = New System.Windows.Forms.PictureBox()
        Me.femailfi = New System.Windows.Forms.TextBox()
        Me.btnFiCancel = New System.Windows.Forms.Button()
        Me.btnFiSave = New System.Windows.Forms.Button()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.btnfsall = New System.Windows.Forms.Button()
        Me.headcbp = New System.Windows.Forms.CheckBox()
        Me.headcbe = New System.Windows.Forms.CheckBox()
        Me.DataGridView3 = New System.Windows.Forms.DataGridView()
        Me.ptip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.psel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.esel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cemailfi = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabActivitati = New System.Windows.Forms.TabPage()
        Me.btnAddAc = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.cdata = New System.Windows.Forms.DateTimePicker()
        Me.vcnume = New System.Windows.Forms.PictureBox()
        Me.cnotif = New System.Windows.Forms.CheckBox()
        Me.curm = New System.Windows.Forms.Label()
        Me.cnume = New System.Windows.Forms.ComboBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.cult_luna = New System.Windows.Forms.ComboBox()
        Me.cper = New System.Windows.Forms.ComboBox()
        Me.cum = New System.Windows.Forms.ComboBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.czi = New System.Windows.Forms.NumericUpDown()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.cmon = New System.Windows.Forms.ComboBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.cval = New System.Windows.Forms.NumericUpDown()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.ccontract = New System.Windows.Forms.ComboBox()
        Me.btnRenuntaAc = New System.Windows.Forms.Button()
        Me.btnSavAc = New System.Windows.Forms.Button()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.csarcl = New System.Windows.Forms.CheckBox()
        Me.DataGridView5 = New System.Windows.Forms.DataGridView()
        Me.acid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.accontract = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acnume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acper = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acval = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAddAb = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.vbnume = New System.Windows.Forms.PictureBox()
        Me.vbcontract = New System.Windows.Forms.PictureBox()
        Me.vbfurnizor = New System.Windows.Forms.PictureBox()
        Me.bper = New System.Windows.Forms.ComboBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.burm = New System.Windows.Forms.Label()
        Me.bnume = New System.Windows.Forms.ComboBox()
        Me.bult_luna = New System.Windows.Forms.ComboBox()
        Me.bstop = New System.Windows.Forms.ComboBox()
        Me.bstart = New System.Windows.Forms.ComboBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.bter = New System.Windows.Forms.NumericUpDown()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.bavans = New System.Windows.Forms.CheckBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.bzi = New System.Windows.Forms.NumericUpDown()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.bmon = New System.Windows.Forms.ComboBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.bval = New System.Windows.Forms.NumericUpDown()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.bfurnizor = New System.Windows.Forms.ComboBox()
        Me.bcontract = New System.Windows.Forms.TextBox()
        Me.btnRenuntaAb = New System.Windows.Forms.Button()
        Me.btnSavAb = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.DataGridView4 = New System.Windows.Forms.DataGridView()
        Me.abcontract = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.abluna_start = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.abluna_stop = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.abval = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MenuVector.SuspendLayout()
        Me.MenuVars.SuspendLayout()
        Me.MenuAb.SuspendLayout()
        Me.MenuAc.SuspendLayout()
        Me.MenuFi.SuspendLayout()
        Me.DotNetBarTabcontrol1.SuspendLayout()
        Me.TabIdentificare.SuspendLayout()
        CType(Me.vfcert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfcp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfali, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfemaildecl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fnropfv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfcaen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfiban, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfres, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfrepfun, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfrep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vftel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfemail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfregcom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfadresa, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfcui, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fadresaspan.SuspendLayout()
        Me.TabVector.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.vvstart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vvobe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabVariabile.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.vvaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabFisiere.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.vfemailfi, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabActivitati.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.vcnume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.czi, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        CType(Me.vbnume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vbcontract, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vbfurnizor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bzi, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuVector
        '
        Me.MenuVector.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VeModifica, Me.VeSterge})
        Me.MenuVector.Name = "MenuFirma"
        Me.MenuVector.Size = New System.Drawing.Size(122, 48)
        '
        'VeModifica
        '
        Me.VeModifica.Image = My.Resources.Resources.wrench
        Me.VeModifica.Name = "VeModifica"
        Me.VeModifica.Size = New System.Drawing.Size(121, 22)
        Me.VeModifica.Text = "Modifică"
        '
        'VeSterge
        '
        Me.VeSterge.Image = My.Resources.Resources.cross
        Me.VeSterge.Name = "VeSterge"
        Me.VeSterge.Size = New System.Drawing.Size(121, 22)
        Me.VeSterge.Text = "Șterge"
        '
        'MenuVars
        '
        Me.MenuVars.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VaModifica, Me.VaSterge})
        Me.MenuVars.Name = "MenuFirma"
        Me.MenuVars.Size = New System.Drawing.Size(122, 48)
        '
        'VaModifica
        '
        Me.VaModifica.Image = My.Resources.Resources.wrench
        Me.VaModifica.Name = "VaModifica"
        Me.VaModifica.Size = New System.Drawing.Size(121, 22)
        Me.VaModifica.Text = "Modifică"
        '
        'VaSterge
        '
        Me.VaSterge.Image = My.Resources.Resources.cross
        Me.VaSterge.Name = "VaSterge"
        Me.VaSterge.Size = New System.Drawing.Size(121, 22)
        Me.VaSterge.Text = "Șterge"
        '
        'MenuAb
        '
        Me.MenuAb.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AbModifica, Me.AbAddAc, Me.AbSterge})
        Me.MenuAb.Name = "MenuFirma"
        Me.MenuAb.Size = New System.Drawing.Size(167, 70)
        '
        'AbModifica
        '
        Me.AbModifica.Image = My.Resources.Resources.wrench
        Me.AbModifica.Name = "AbModifica"
        Me.AbModifica.Size = New System.Drawing.Size(166, 22)
        Me.AbModifica.Text = "Modifică"
        '
        'AbAddAc
        '
        Me.AbAddAc.Image = My.Resources.Resources.asterisk
        Me.AbAddAc.Name = "AbAddAc"
        Me.AbAddAc.Size = New System.Drawing.Size(166, 22)
        Me.AbAddAc.Text = "Adaugă activitate"
        '
        'AbSterge
        '
        Me.AbSterge.Image = My.Resources.Resources.cross
        Me.AbSterge.Name = "AbSterge"
        Me.AbSterge.Size = New System.Drawing.Size(166, 22)
        Me.AbSterge.Text = "Șterge"
        '
        'MenuAc
        '
        Me.MenuAc.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AcModifica, Me.AcSterge})
        Me.MenuAc.Name = "MenuFirma"
        Me.MenuAc.Size = New System.Drawing.Size(122, 48)
        '
        'AcModifica
        '
        Me.AcModifica.Image = My.Resources.Resources.wrench
        Me.AcModifica.Name = "AcModifica"
        Me.AcModifica.Size = New System.Drawing.Size(121, 22)
        Me.AcModifica.Text = "Modifică"
        '
        'AcSterge
        '
        Me.AcSterge.Image = My.Resources.Resources.cross
        Me.AcSterge.Name = "AcSterge"
        Me.AcSterge.Size = New System.Drawing.Size(121, 22)
        Me.AcSterge.Text = "Șterge"
        '
        'MenuFi
        '
        Me.MenuFi.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FiModifica})
        Me.MenuFi.Name = "MenuFirma"
        Me.MenuFi.Size = New System.Drawing.Size(122, 26)
        '
        'FiModifica
        '
        Me.FiModifica.Image = My.Resources.Resources.wrench
        Me.FiModifica.Name = "FiModifica"
        Me.FiModifica.Size = New System.Drawing.Size(121, 22)
        Me.FiModifica.Text = "Modifică"
        '
        'DotNetBarTabcontrol1
        '
        Me.DotNetBarTabcontrol1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabIdentificare)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabVector)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabVariabile)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabFisiere)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabActivitati)
        Me.DotNetBarTabcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DotNetBarTabcontrol1.ItemSize = New System.Drawing.Size(44, 76)
        Me.DotNetBarTabcontrol1.Location = New System.Drawing.Point(0, 0)
        Me.DotNetBarTabcontrol1.Multiline = True
        Me.DotNetBarTabcontrol1.Name = "DotNetBarTabcontrol1"
        Me.DotNetBarTabcontrol1.SelectedIndex = 0
        Me.DotNetBarTabcontrol1.Size = New System.Drawing.Size(664, 406)
        Me.DotNetBarTabcontrol1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.DotNetBarTabcontrol1.TabIndex = 159
        '
        'TabIdentificare
        '
        Me.TabIdentificare.BackColor = System.Drawing.Color.White
        Me.TabIdentificare.Controls.Add(Me.ftpdopfv)
        Me.TabIdentificare.Controls.Add(Me.vfcert)
        Me.TabIdentificare.Controls.Add(Me.ftiptva)
        Me.TabIdentificare.Controls.Add(Me.vfcp)
        Me.TabIdentificare.Controls.Add(Me.fcp)
        Me.TabIdentificare.Controls.Add(Me.Label56)
        Me.TabIdentificare.Controls.Add(Me.vfali)
        Me.TabIdentificare.Controls.Add(Me.fali)
        Me.TabIdentificare.Controls.Add(Me.Label46)
        Me.TabIdentificare.Controls.Add(Me.vfemaildecl)
        Me.TabIdentificare.Controls.Add(Me.femaildecl)
        Me.TabIdentificare.Controls.Add(Me.Label45)
        Me.TabIdentificare.Controls.Add(Me.festopfv)
        Me.TabIdentificare.Controls.Add(Me.fetr)
        Me.TabIdentificare.Controls.Add(Me.fefa)
        Me.TabIdentificare.Controls.Add(Me.fnropfv)
        Me.TabIdentificare.Controls.Add(Me.vfcaen)
        Me.TabIdentificare.Controls.Add(Me.vfiban)
        Me.TabIdentificare.Controls.Add(Me.vfres)
        Me.TabIdentificare.Controls.Add(Me.vfrepfun)
        Me.TabIdentificare.Controls.Add(Me.vfrep)
        Me.TabIdentificare.Controls.Add(Me.vftel)
        Me.TabIdentificare.Controls.Add(Me.vfemail)
        Me.TabIdentificare.Controls.Add(Me.vfregcom)
        Me.TabIdentificare.Controls.Add(Me.vfadresa)
        Me.TabIdentificare.Controls.Add(Me.vfnume)
        Me.TabIdentificare.Controls.Add(Me.vfcui)
        Me.TabIdentificare.Controls.Add(Me.fctr)
        Me.TabIdentificare.Controls.Add(Me.btnCtrImport)
        Me.TabIdentificare.Controls.Add(Me.btnCtrExport)
        Me.TabIdentificare.Controls.Add(Me.fnume)
        Me.TabIdentificare.Controls.Add(Me.femail)
        Me.TabIdentificare.Controls.Add(Me.fspv)
        Me.TabIdentificare.Controls.Add(Me.fgrupa)
        Me.TabIdentificare.Controls.Add(Me.loading)
        Me.TabIdentificare.Controls.Add(Me.vcaen)
        Me.TabIdentificare.Controls.Add(Me.fcaen)
        Me.TabIdentificare.Controls.Add(Me.ftel)
        Me.TabIdentificare.Controls.Add(Me.tipopfv)
        Me.TabIdentificare.Controls.Add(Me.fadresaspan)
        Me.TabIdentificare.Controls.Add(Me.fcert)
        Me.TabIdentificare.Controls.Add(Me.factiva)
        Me.TabIdentificare.Controls.Add(Me.fres)
        Me.TabIdentificare.Controls.Add(Me.fsuopfv)
        Me.TabIdentificare.Controls.Add(Me.fcui)
        Me.TabIdentificare.Controls.Add(Me.fiban)
        Me.TabIdentificare.Controls.Add(Me.ftrez)
        Me.TabIdentificare.Controls.Add(Me.fstp)
        Me.TabIdentificare.Controls.Add(Me.frep)
        Me.TabIdentificare.Controls.Add(Me.fepl)
        Me.TabIdentificare.Controls.Add(Me.frepfun)
        Me.TabIdentificare.Controls.Add(Me.fregcom)
        Me.TabIdentificare.Controls.Add(Me.fobs)
        Me.TabIdentificare.Controls.Add(Me.Label22)
        Me.TabIdentificare.Controls.Add(Me.Label19)
        Me.TabIdentificare.Controls.Add(Me.Label2)
        Me.TabIdentificare.Controls.Add(Me.Label16)
        Me.TabIdentificare.Controls.Add(Me.Label21)
        Me.TabIdentificare.Controls.Add(Me.Label17)
        Me.TabIdentificare.Controls.Add(Me.Label23)
        Me.TabIdentificare.Controls.Add(Me.Label24)
        Me.TabIdentificare.Controls.Add(Me.Label28)
        Me.TabIdentificare.Controls.Add(Me.Label18)
        Me.TabIdentificare.Controls.Add(Me.Label42)
        Me.TabIdentificare.Controls.Add(Me.Label41)
        Me.TabIdentificare.Controls.Add(Me.Label11)
        Me.TabIdentificare.Controls.Add(Me.Label13)
        Me.TabIdentificare.Controls.Add(Me.Label14)
        Me.TabIdentificare.Controls.Add(Me.Label9)
        Me.TabIdentificare.Controls.Add(Me.Label10)
        Me.TabIdentificare.Controls.Add(Me.Label20)
        Me.TabIdentificare.Controls.Add(Me.Label40)
        Me.TabIdentificare.Controls.Add(Me.Label33)
        Me.TabIdentificare.Controls.Add(Me.femailplus)
        Me.TabIdentificare.Controls.Add(Me.Label57)
        Me.TabIdentificare.Location = New System.Drawing.Point(80, 0)
        Me.TabIdentificare.Name = "TabIdentificare"
        Me.TabIdentificare.Padding = New System.Windows.Forms.Padding(3)
        Me.TabIdentificare.Size = New System.Drawing.Size(584, 406)
        Me.TabIdentificare.TabIndex = 0
        Me.TabIdentificare.Text = "Identificare"
        '
        'ftpdopfv
        '
        Me.ftpdopfv.AutoSize = True
        Me.ftpdopfv.Location = New System.Drawing.Point(351, 211)
        Me.ftpdopfv.Name = "ftpdopfv"
        Me.ftpdopfv.Size = New System.Drawing.Size(143, 17)
        Me.ftpdopfv.TabIndex = 184
        Me.ftpdopfv.Text = "Toate într-un singur PDF"
        Me.ftpdopfv.UseVisualStyleBackColor = True
        '
        'vfcert
        '
        Me.vfcert.Image = My.Resources.Resources.at
        Me.vfcert.Location = New System.Drawing.Point(280, 307)
        Me.vfcert.Name = "vfcert"
        Me.vfcert.Size = New System.Drawing.Size(16, 16)
        Me.vfcert.TabIndex = 183
        Me.vfcert.TabStop = False
        Me.vfcert.Tag = "Câmp obligatoriu"
        Me.vfcert.Visible = False
        '
        'ftiptva
        '
        Me.ftiptva.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ftiptva.FormattingEnabled = True
        Me.ftiptva.Items.AddRange(New Object() {"Neînregistrată în scopuri de TVA", "Înregistrată în scopuri de TVA", "Cod de TVA intracomunitar"})
        Me.ftiptva.Location = New System.Drawing.Point(77, 112)
        Me.ftiptva.Name = "ftiptva"
        Me.ftiptva.Size = New System.Drawing.Size(200, 21)
        Me.ftiptva.TabIndex = 10
        '
        'vfcp
        '
        Me.vfcp.Image = My.Resources.Resources.at
        Me.vfcp.Location = New System.Drawing.Point(280, 73)
        Me.vfcp.Name = "vfcp"
        Me.vfcp.Size = New System.Drawing.Size(16, 16)
        Me.vfcp.TabIndex = 181
        Me.vfcp.TabStop = False
        Me.vfcp.Tag = "Exact 6 cifre"
        Me.vfcp.Visible = False
        '
        'fcp
        '
        Me.fcp.Location = New System.Drawing.Point(77, 70)
        Me.fcp.Name = "fcp"
        Me.fcp.Size = New System.Drawing.Size(200, 20)
        Me.fcp.TabIndex = 8
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(21, 72)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(57, 13)
        Me.Label56.TabIndex = 180
        Me.Label56.Text = "Cod poștal"
        '
        'vfali
        '
        Me.vfali.Image = My.Resources.Resources.at
        Me.vfali.Location = New System.Drawing.Point(280, 94)
        Me.vfali.Name = "vfali"
        Me.vfali.Size = New System.Drawing.Size(16, 16)
        Me.vfali.TabIndex = 177
        Me.vfali.TabStop = False
        Me.vfali.Tag = "Maxim 250 caractere"
        Me.vfali.Visible = False
        '
        'fali
        '
        Me.fali.Location = New System.Drawing.Point(77, 91)
        Me.fali.Name = "fali"
        Me.fali.Size = New System.Drawing.Size(200, 20)
        Me.fali.TabIndex = 9
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(49, 93)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(29, 13)
        Me.Label46.TabIndex = 176
        Me.Label46.Text = "Alias"
        '
        'vfemaildecl
        '
        Me.vfemaildecl.Image = My.Resources.Resources.at
        Me.vfemaildecl.Location = New System.Drawing.Point(280, 179)
        Me.vfemaildecl.Name = "vfemaildecl"
        Me.vfemaildecl.Size = New System.Drawing.Size(16, 16)
        Me.vfemaildecl.TabIndex = 174
        Me.vfemaildecl.TabStop = False
        Me.vfemaildecl.Tag = "Adresă de email"
        Me.vfemaildecl.Visible = False
        '
        'femaildecl
        '
        Me.femaildecl.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.femaildecl.Location = New System.Drawing.Point(77, 176)
        Me.femaildecl.Name = "femaildecl"
        Me.femaildecl.Size = New System.Drawing.Size(200, 20)
        Me.femaildecl.TabIndex = 13
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(1, 179)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(77, 13)
        Me.Label45.TabIndex = 173
        Me.Label45.Text = "Email declarații"
        '
        'festopfv
        '
        Me.festopfv.AutoSize = True
        Me.festopfv.Location = New System.Drawing.Point(351, 194)
        Me.festopfv.Name = "festopfv"
        Me.festopfv.Size = New System.Drawing.Size(177, 17)
        Me.festopfv.TabIndex = 27
        Me.festopfv.Text = "Include sume estimate din D212"
        Me.festopfv.UseVisualStyleBackColor = True
        '
        'fetr
        '
        Me.fetr.AutoSize = True
        Me.fetr.Location = New System.Drawing.Point(382, 10)
        Me.fetr.Name = "fetr"
        Me.fetr.Size = New System.Drawing.Size(80, 17)
        Me.fetr.TabIndex = 5
        Me.fetr.Text = "e-Transport"
        Me.fetr.UseVisualStyleBackColor = True
        '
        'fefa
        '
        Me.fefa.AutoSize = True
        Me.fefa.Location = New System.Drawing.Point(309, 10)
        Me.fefa.Name = "fefa"
        Me.fefa.Size = New System.Drawing.Size(71, 17)
        Me.fefa.TabIndex = 4
        Me.fefa.Text = "e-Factura"
        Me.fefa.UseVisualStyleBackColor = True
        '
        'fnropfv
        '
        Me.fnropfv.Location = New System.Drawing.Point(352, 153)
        Me.fnropfv.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.fnropfv.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.fnropfv.Name = "fnropfv"
        Me.fnropfv.Size = New System.Drawing.Size(58, 20)
        Me.fnropfv.TabIndex = 25
        Me.fnropfv.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'vfcaen
        '
        Me.vfcaen.Image = My.Resources.Resources.at
        Me.vfcaen.Location = New System.Drawing.Point(389, 315)
        Me.vfcaen.Name = "vfcaen"
        Me.vfcaen.Size = New System.Drawing.Size(16, 16)
        Me.vfcaen.TabIndex = 170
        Me.vfcaen.TabStop = False
        Me.vfcaen.Tag = "Cod existent în lista CAEN v.2"
        Me.vfcaen.Visible = False
        '
        'vfiban
        '
        Me.vfiban.Image = My.Resources.Resources.at
        Me.vfiban.Location = New System.Drawing.Point(553, 95)
        Me.vfiban.Name = "vfiban"
        Me.vfiban.Size = New System.Drawing.Size(16, 16)
        Me.vfiban.TabIndex = 168
        Me.vfiban.TabStop = False
        Me.vfiban.Tag = "Coduri IBAN de la bănci din România, câte unul pe fiecare rând"
        Me.vfiban.Visible = False
        '
        'vfres
        '
        Me.vfres.Image = My.Resources.Resources.at
        Me.vfres.Location = New System.Drawing.Point(280, 285)
        Me.vfres.Name = "vfres"
        Me.vfres.Size = New System.Drawing.Size(16, 16)
        Me.vfres.TabIndex = 167
        Me.vfres.TabStop = False
        Me.vfres.Tag = "Caractere A-Z 0-9 - \"
        Me.vfres.Visible = False
        '
        'vfrepfun
        '
        Me.vfrepfun.Image = My.Resources.Resources.at
        Me.vfrepfun.Location = New System.Drawing.Point(280, 242)
        Me.vfrepfun.Name = "vfrepfun"
        Me.vfrepfun.Size = New System.Drawing.Size(16, 16)
        Me.vfrepfun.TabIndex = 166
        Me.vfrepfun.TabStop = False
        Me.vfrepfun.Tag = "Minim 3 caractere A-Z 0-9 -"
        Me.vfrepfun.Visible = False
        '
        'vfrep
        '
        Me.vfrep.Image = My.Resources.Resources.at
        Me.vfrep.Location = New System.Drawing.Point(280, 221)
        Me.vfrep.Name = "vfrep"
        Me.vfrep.Size = New System.Drawing.Size(16, 16)
        Me.vfrep.TabIndex = 165
        Me.vfrep.TabStop = False
        Me.vfrep.Tag = "Minim 6 caractere A-Z 0-9 -"
        Me.vfrep.Visible = False
        '
        'vftel
        '
        Me.vftel.Image = My.Resources.Resources.at
        Me.vftel.Location = New System.Drawing.Point(280, 200)
        Me.vftel.Name = "vftel"
        Me.vftel.Size = New System.Drawing.Size(16, 16)
        Me.vftel.TabIndex = 164
        Me.vftel.TabStop = False
        Me.vftel.Tag = "Grupuri de 10 cifre separate prin virgulă, care încep cu 07"
        Me.vftel.Visible = False
        '
        'vfemail
        '
        Me.vfemail.Image = My.Resources.Resources.at
        Me.vfemail.Location = New System.Drawing.Point(280, 158)
        Me.vfemail.Name = "vfemail"
        Me.vfemail.Size = New System.Drawing.Size(16, 16)
        Me.vfemail.TabIndex = 163
        Me.vfemail.TabStop = False
        Me.vfemail.Tag = "Adrese de email separate prin virgulă"
        Me.vfemail.Visible = False
        '
        'vfregcom
        '
        Me.vfregcom.Image = My.Resources.Resources.at
        Me.vfregcom.Location = New System.Drawing.Point(280, 137)
        Me.vfregcom.Name = "vfregcom"
        Me.vfregcom.Size = New System.Drawing.Size(16, 16)
        Me.vfregcom.TabIndex = 162
        Me.vfregcom.TabStop = False
        Me.vfregcom.Tag = "Format Jnn/nnnn/yyyy sau necompletat"
        Me.vfregcom.Visible = False
        '
        'vfadresa
        '
        Me.vfadresa.Image = My.Resources.Resources.at
        Me.vfadresa.Location = New System.Drawing.Point(553, 51)
        Me.vfadresa.Name = "vfadresa"
        Me.vfadresa.Size = New System.Drawing.Size(16, 16)
        Me.vfadresa.TabIndex = 161
        Me.vfadresa.TabStop = False
        Me.vfadresa.Tag = "Format: JUDEȚ, LOCALITATE, Str. STRADA, Nr.NUMĂR, Bl.B2, Sc.SCARĂ, Et.ETAJ, Ap.APART" &
    "AMENT"
        Me.vfadresa.Visible = False
        '
        'vfnume
        '
        Me.vfnume.Image = My.Resources.Resources.at
        Me.vfnume.Location = New System.Drawing.Point(553, 31)
        Me.vfnume.Name = "vfnume"
        Me.vfnume.Size = New System.Drawing.Size(16, 16)
        Me.vfnume.TabIndex = 160
        Me.vfnume.TabStop = False
        Me.vfnume.Tag = "Minim 4 caractere"
        Me.vfnume.Visible = False
        '
        'vfcui
        '
        Me.vfcui.Image = My.Resources.Resources.at
        Me.vfcui.Location = New System.Drawing.Point(180, 10)
        Me.vfcui.Name = "vfcui"
        Me.vfcui.Size = New System.Drawing.Size(16, 16)
        Me.vfcui.TabIndex = 159
        Me.vfcui.TabStop = False
        Me.vfcui.Tag = "Cod de identificare fiscală sau Cod Numeric Personal"
        Me.vfcui.Visible = False
        '
        'fctr
        '
        Me.fctr.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.fctr.Location = New System.Drawing.Point(77, 335)
        Me.fctr.Name = "fctr"
        Me.fctr.ReadOnly = True
        Me.fctr.Size = New System.Drawing.Size(34, 20)
        Me.fctr.TabIndex = 20
        Me.fctr.TabStop = False
        Me.fctr.Text = "0000"
        '
        'btnCtrImport
        '
        Me.btnCtrImport.Image = My.Resources.Resources.xls
        Me.btnCtrImport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCtrImport.Location = New System.Drawing.Point(176, 334)
        Me.btnCtrImport.Name = "btnCtrImport"
        Me.btnCtrImport.Size = New System.Drawing.Size(66, 24)
        Me.btnCtrImport.TabIndex = 22
        Me.btnCtrImport.Text = "     Import"
        Me.btnCtrImport.UseVisualStyleBackColor = True
        '
        'btnCtrExport
        '
        Me.btnCtrExport.Image = My.Resources.Resources.xls
        Me.btnCtrExport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCtrExport.Location = New System.Drawing.Point(111, 334)
        Me.btnCtrExport.Name = "btnCtrExport"
        Me.btnCtrExport.Size = New System.Drawing.Size(66, 24)
        Me.btnCtrExport.TabIndex = 21
        Me.btnCtrExport.Text = "     Export"
        Me.btnCtrExport.UseVisualStyleBackColor = True
        '
        'fnume
        '
        Me.fnume.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnume.Location = New System.Drawing.Point(77, 28)
        Me.fnume.Name = "fnume"
        Me.fnume.Size = New System.Drawing.Size(474, 20)
        Me.fnume.TabIndex = 6
        '
        'femail
        '
        Me.femail.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.femail.Location = New System.Drawing.Point(77, 155)
        Me.femail.Name = "femail"
        Me.femail.Size = New System.Drawing.Size(200, 20)
        Me.femail.TabIndex = 12
        '
        'fspv
        '
        Me.fspv.AutoSize = True
        Me.fspv.Location = New System.Drawing.Point(260, 10)
        Me.fspv.Name = "fspv"
        Me.fspv.Size = New System.Drawing.Size(47, 17)
        Me.fspv.TabIndex = 3
        Me.fspv.Text = "SPV"
        Me.fspv.UseVisualStyleBackColor = True
        '
        'fgrupa
        '
        Me.fgrupa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fgrupa.FormattingEnabled = True
        Me.fgrupa.Items.AddRange(New Object() {"", "mici", "mijlocii", "mari"})
        Me.fgrupa.Location = New System.Drawing.Point(77, 260)
        Me.fgrupa.Name = "fgrupa"
        Me.fgrupa.Size = New System.Drawing.Size(200, 21)
        Me.fgrupa.TabIndex = 17
        '
        'loading
        '
        Me.loading.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.loading.Image = CType(resources.GetObject("loading.Image"), System.Drawing.Image)
        Me.loading.Location = New System.Drawing.Point(258, 30)
        Me.loading.Name = "loading"
        Me.loading.Size = New System.Drawing.Size(16, 16)
        Me.loading.TabIndex = 57
        Me.loading.TabStop = False
        Me.loading.Visible = False
        '
        'vcaen
        '
        Me.vcaen.Location = New System.Drawing.Point(392, 315)
        Me.vcaen.Name = "vcaen"
        Me.vcaen.Size = New System.Drawing.Size(159, 86)
        Me.vcaen.TabIndex = 147
        Me.vcaen.Text = "-"
        '
        'fcaen
        '
        Me.fcaen.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.fcaen.Location = New System.Drawing.Point(351, 312)
        Me.fcaen.MaxLength = 4
        Me.fcaen.Name = "fcaen"
        Me.fcaen.Size = New System.Drawing.Size(35, 20)
        Me.fcaen.TabIndex = 32
        Me.fcaen.Text = "0000"
        '
        'ftel
        '
        Me.ftel.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ftel.Location = New System.Drawing.Point(77, 197)
        Me.ftel.Name = "ftel"
        Me.ftel.Size = New System.Drawing.Size(200, 20)
        Me.ftel.TabIndex = 14
        '
        'tipopfv
        '
        Me.tipopfv.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tipopfv.FormattingEnabled = True
        Me.tipopfv.Items.AddRange(New Object() {"FV", "OP", "OPME", "PDF", "XLSX", "CSV"})
        Me.tipopfv.Location = New System.Drawing.Point(407, 232)
        Me.tipopfv.Name = "tipopfv"
        Me.tipopfv.Size = New System.Drawing.Size(144, 21)
        Me.tipopfv.TabIndex = 28
        '
        'fadresaspan
        '
        Me.fadresaspan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fadresaspan.Controls.Add(Me.fadresa)
        Me.fadresaspan.Location = New System.Drawing.Point(77, 49)
        Me.fadresaspan.Name = "fadresaspan"
        Me.fadresaspan.Size = New System.Drawing.Size(474, 20)
        Me.fadresaspan.TabIndex = 7
        '
        'fadresa
        '
        Me.fadresa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.fadresa.DetectUrls = False
        Me.fadresa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fadresa.Font = New System.Drawing.Font("Arial Narrow", 9.75!)
        Me.fadresa.Location = New System.Drawing.Point(0, 0)
        Me.fadresa.Multiline = False
        Me.fadresa.Name = "fadresa"
        Me.fadresa.Size = New System.Drawing.Size(472, 18)
        Me.fadresa.TabIndex = 7
        Me.fadresa.Text = ""
        '
        'fcert
        '
        Me.fcert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fcert.DropDownWidth = 400
        Me.fcert.FormattingEnabled = True
        Me.fcert.Location = New System.Drawing.Point(77, 304)
        Me.fcert.Name = "fcert"
        Me.fcert.Size = New System.Drawing.Size(200, 21)
        Me.fcert.TabIndex = 19
        '
        'factiva
        '
        Me.factiva.AutoSize = True
        Me.factiva.Checked = True
        Me.factiva.CheckState = System.Windows.Forms.CheckState.Checked
        Me.factiva.Location = New System.Drawing.Point(202, 10)
        Me.factiva.Name = "factiva"
        Me.factiva.Size = New System.Drawing.Size(56, 17)
        Me.factiva.TabIndex = 2
        Me.factiva.Text = "Activă"
        Me.factiva.UseVisualStyleBackColor = True
        '
        'fres
        '
        Me.fres.FormattingEnabled = True
        Me.fres.Location = New System.Drawing.Point(77, 282)
        Me.fres.Name = "fres"
        Me.fres.Size = New System.Drawing.Size(200, 21)
        Me.fres.TabIndex = 18
        '
        'fsuopfv
        '
        Me.fsuopfv.AutoSize = True
        Me.fsuopfv.Checked = True
        Me.fsuopfv.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fsuopfv.Location = New System.Drawing.Point(351, 177)
        Me.fsuopfv.Name = "fsuopfv"
        Me.fsuopfv.Size = New System.Drawing.Size(156, 17)
        Me.fsuopfv.TabIndex = 26
        Me.fsuopfv.Text = "Însumare după cod bugetar"
        Me.fsuopfv.UseVisualStyleBackColor = True
        '
        'fcui
        '
        Me.fcui.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fcui.Location = New System.Drawing.Point(77, 7)
        Me.fcui.Name = "fcui"
        Me.fcui.Size = New System.Drawing.Size(100, 20)
        Me.fcui.TabIndex = 1
        '
        'fiban
        '
        Me.fiban.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fiban.Location = New System.Drawing.Point(351, 92)
        Me.fiban.Multiline = True
        Me.fiban.Name = "fiban"
        Me.fiban.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fiban.Size = New System.Drawing.Size(200, 60)
        Me.fiban.TabIndex = 24
        '
        'ftrez
        '
        Me.ftrez.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ftrez.DropDownWidth = 56
        Me.ftrez.FormattingEnabled = True
        Me.ftrez.Location = New System.Drawing.Point(351, 70)
        Me.ftrez.Name = "ftrez"
        Me.ftrez.Size = New System.Drawing.Size(200, 21)
        Me.ftrez.TabIndex = 23
        '
        'fstp
        '
        Me.fstp.AutoSize = True
        Me.fstp.Location = New System.Drawing.Point(455, 291)
        Me.fstp.Name = "fstp"
        Me.fstp.Size = New System.Drawing.Size(124, 17)
        Me.fstp.TabIndex = 31
        Me.fstp.Text = "SMS total plăți (STP)"
        Me.fstp.UseVisualStyleBackColor = True
        '
        'frep
        '
        Me.frep.Location = New System.Drawing.Point(77, 218)
        Me.frep.Name = "frep"
        Me.frep.Size = New System.Drawing.Size(200, 20)
        Me.frep.TabIndex = 15
        '
        'fepl
        '
        Me.fepl.AutoSize = True
        Me.fepl.Location = New System.Drawing.Point(351, 291)
        Me.fepl.Name = "fepl"
        Me.fepl.Size = New System.Drawing.Size(102, 17)
        Me.fepl.TabIndex = 30
        Me.fepl.Text = "Email plăți (EPL)"
        Me.fepl.UseVisualStyleBackColor = True
        '
        'frepfun
        '
        Me.frepfun.Location = New System.Drawing.Point(77, 239)
        Me.frepfun.Name = "frepfun"
        Me.frepfun.Size = New System.Drawing.Size(200, 20)
        Me.frepfun.TabIndex = 16
        '
        'fregcom
        '
        Me.fregcom.Location = New System.Drawing.Point(77, 134)
        Me.fregcom.Name = "fregcom"
        Me.fregcom.Size = New System.Drawing.Size(200, 20)
        Me.fregcom.TabIndex = 11
        '
        'fobs
        '
        Me.fobs.Location = New System.Drawing.Point(351, 254)
        Me.fobs.Name = "fobs"
        Me.fobs.Size = New System.Drawing.Size(200, 20)
        Me.fobs.TabIndex = 29
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label22.Location = New System.Drawing.Point(21, 10)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(57, 13)
        Me.Label22.TabIndex = 21
        Me.Label22.Text = "CIF/CNP"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(42, 263)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(36, 13)
        Me.Label19.TabIndex = 153
        Me.Label19.Text = "Grupă"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(39, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Nume"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(4, 158)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(74, 13)
        Me.Label16.TabIndex = 50
        Me.Label16.Text = "Email notificări"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(24, 338)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(53, 13)
        Me.Label21.TabIndex = 154
        Me.Label21.Text = "Contracte"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 200)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(70, 13)
        Me.Label17.TabIndex = 65
        Me.Label17.Text = "Telefon mobil"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(20, 307)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(58, 13)
        Me.Label23.TabIndex = 69
        Me.Label23.Text = "Certificat"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(13, 286)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(65, 13)
        Me.Label24.TabIndex = 71
        Me.Label24.Text = "Responsabil"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(38, 51)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(40, 13)
        Me.Label28.TabIndex = 80
        Me.Label28.Text = "Adresa"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(7, 221)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(71, 13)
        Me.Label18.TabIndex = 110
        Me.Label18.Text = "Reprezentant"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(36, 242)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(42, 13)
        Me.Label42.TabIndex = 115
        Me.Label42.Text = "Funcție"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(12, 136)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(66, 13)
        Me.Label41.TabIndex = 117
        Me.Label41.Text = "Reg. Comerț"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(294, 315)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 13)
        Me.Label11.TabIndex = 146
        Me.Label11.Text = "Cod CAEN"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(298, 72)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(54, 13)
        Me.Label13.TabIndex = 45
        Me.Label13.Text = "Trezorerie"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(320, 95)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(32, 13)
        Me.Label14.TabIndex = 46
        Me.Label14.Text = "IBAN"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(300, 157)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(52, 13)
        Me.Label9.TabIndex = 56
        Me.Label9.Text = "Nr. OPFV"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(299, 236)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(110, 13)
        Me.Label10.TabIndex = 140
        Me.Label10.Text = "Doc. de plată preferat"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(327, 156)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(26, 13)
        Me.Label20.TabIndex = 52
        Me.Label20.Text = "Obs"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(298, 257)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(54, 13)
        Me.Label40.TabIndex = 111
        Me.Label40.Text = "Observații"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(298, 276)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(258, 12)
        Me.Label33.TabIndex = 171
        Me.Label33.Text = "După transmiterea tuturor declarațiilor conform vector, trimite:"
        '
        'femailplus
        '
        Me.femailplus.AutoSize = True
        Me.femailplus.Location = New System.Drawing.Point(277, 158)
        Me.femailplus.Name = "femailplus"
        Me.femailplus.Size = New System.Drawing.Size(16, 13)
        Me.femailplus.TabIndex = 178
        Me.femailplus.Text = "..."
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(32, 115)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(46, 13)
        Me.Label57.TabIndex = 182
        Me.Label57.Text = "Tip TVA"
        '
        'TabVector
        '
        Me.TabVector.BackColor = System.Drawing.Color.White
        Me.TabVector.Controls.Add(Me.DataGridView1)
        Me.TabVector.Controls.Add(Me.Panel1)
        Me.TabVector.Controls.Add(Me.Labelvab)
        Me.TabVector.Controls.Add(Me.btnAddVe)
        Me.TabVector.Controls.Add(Me.veval)
        Me.TabVector.Location = New System.Drawing.Point(80, 0)
        Me.TabVector.Name = "TabVector"
        Me.TabVector.Padding = New System.Windows.Forms.Padding(3)
        Me.TabVector.Size = New System.Drawing.Size(584, 406)
        Me.TabVector.TabIndex = 1
        Me.TabVector.Text = "Vector"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle958.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle958.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle958.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle958.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle958.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle958.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle958.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle958
        Me.DataGridView1.ColumnHeadersHeight = 20
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.veid, Me.obe, Me.nue, Me.per, Me.ter, Me.vestart, Me.vestop, Me.od})
        DataGridViewCellStyle959.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle959.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle959.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle959.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle959.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle959.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle959.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle959
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(6, 6)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle960.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle960.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle960.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle960.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle960.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle960.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle960.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle960
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(566, 213)
        Me.DataGridView1.TabIndex = 1
        Me.DataGridView1.TabStop = False
        '
        'veid
        '
        Me.veid.HeaderText = "id"
        Me.veid.Name = "veid"
        Me.veid.ReadOnly = True
        Me.veid.Visible = False
        '
        'obe
        '
        Me.obe.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.obe.FillWeight = 68.0!
        Me.obe.HeaderText = "Obiect"
        Me.obe.Name = "obe"
        Me.obe.ReadOnly = True
        Me.obe.Width = 68
        '
        'nue
        '
        Me.nue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.nue.FillWeight = 68.0!
        Me.nue.HeaderText = "Descriere"
        Me.nue.Name = "nue"
        Me.nue.ReadOnly = True
        '
        'per
        '
        Me.per.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle961.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.per.DefaultCellStyle = DataGridViewCellStyle961
        Me.per.FillWeight = 45.0!
        Me.per.HeaderText = "Perioada"
        Me.per.Name = "per"
        Me.per.ReadOnly = True
        Me.per.Width = 50
        '
        'ter
        '
        Me.ter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle962.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ter.DefaultCellStyle = DataGridViewCellStyle962
        Me.ter.FillWeight = 45.0!
        Me.ter.HeaderText = "Termen"
        Me.ter.Name = "ter"
        Me.ter.ReadOnly = True
        Me.ter.Width = 50
        '
        'vestart
        '
        Me.vestart.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.vestart.FillWeight = 50.0!
        Me.vestart.HeaderText = "Start"
        Me.vestart.Name = "vestart"
        Me.vestart.ReadOnly = True
        Me.vestart.Width = 50
        '
        'vestop
        '
        Me.vestop.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.vestop.FillWeight = 50.0!
        Me.vestop.HeaderText = "Stop"
        Me.vestop.Name = "vestop"
        Me.vestop.ReadOnly = True
        Me.vestop.Width = 50
        '
        'od
        '
        Me.od.HeaderText = "od"
        Me.od.Name = "od"
        Me.od.ReadOnly = True
        Me.od.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.vvstart)
        Me.Panel1.Controls.Add(Me.vvobe)
        Me.Panel1.Controls.Add(Me.vnec)
        Me.Panel1.Controls.Add(Me.vtes)
        Me.Panel1.Controls.Add(Me.vtip)
        Me.Panel1.Controls.Add(Me.vnue)
        Me.Panel1.Controls.Add(Me.btnRenuntaVe)
        Me.Panel1.Controls.Add(Me.vobe)
        Me.Panel1.Controls.Add(Me.vexpl)
        Me.Panel1.Controls.Add(Me.vper)
        Me.Panel1.Controls.Add(Me.btnModifVe)
        Me.Panel1.Controls.Add(Me.vstop)
        Me.Panel1.Controls.Add(Me.vter)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.vstart)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Location = New System.Drawing.Point(4, 225)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(568, 178)
        Me.Panel1.TabIndex = 4
        Me.Panel1.Visible = False
        '
        'vvstart
        '
        Me.vvstart.Image = My.Resources.Resources.at
        Me.vvstart.Location = New System.Drawing.Point(270, 135)
        Me.vvstart.Name = "vvstart"
        Me.vvstart.Size = New System.Drawing.Size(16, 16)
        Me.vvstart.TabIndex = 162
        Me.vvstart.TabStop = False
        Me.vvstart.Tag = "Luna inițială trebuie să fie mai mică sau egală cu luna finală"
        Me.vvstart.Visible = False
        '
        'vvobe
        '
        Me.vvobe.Image = My.Resources.Resources.at
        Me.vvobe.Location = New System.Drawing.Point(270, 26)
        Me.vvobe.Name = "vvobe"
        Me.vvobe.Size = New System.Drawing.Size(16, 16)
        Me.vvobe.TabIndex = 161
        Me.vvobe.TabStop = False
        Me.vvobe.Tag = "Minim 1 caracter A-Z 0-9"
        Me.vvobe.Visible = False
        '
        'vnec
        '
        Me.vnec.AutoSize = True
        Me.vnec.Checked = True
        Me.vnec.CheckState = System.Windows.Forms.CheckState.Checked
        Me.vnec.Location = New System.Drawing.Point(172, 4)
        Me.vnec.Name = "vnec"
        Me.vnec.Size = New System.Drawing.Size(66, 17)
        Me.vnec.TabIndex = 2
        Me.vnec.Text = "Necesar"
        Me.vnec.UseVisualStyleBackColor = True
        '
        'vtes
        '
        Me.vtes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vtes.FormattingEnabled = True
        Me.vtes.Items.AddRange(New Object() {"", "iulie", "august", "septembrie", "octombrie", "noiembrie", "decembrie"})
        Me.vtes.Location = New System.Drawing.Point(172, 110)
        Me.vtes.Name = "vtes"
        Me.vtes.Size = New System.Drawing.Size(95, 21)
        Me.vtes.TabIndex = 7
        '
        'vtip
        '
        Me.vtip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vtip.FormattingEnabled = True
        Me.vtip.Items.AddRange(New Object() {"AMEF", "Declarație", "Obligație"})
        Me.vtip.Location = New System.Drawing.Point(67, 1)
        Me.vtip.Name = "vtip"
        Me.vtip.Size = New System.Drawing.Size(95, 21)
        Me.vtip.TabIndex = 1
        '
        'vnue
        '
        Me.vnue.Location = New System.Drawing.Point(67, 45)
        Me.vnue.Name = "vnue"
        Me.vnue.Size = New System.Drawing.Size(200, 20)
        Me.vnue.TabIndex = 4
        '
        'btnRenuntaVe
        '
        Me.btnRenuntaVe.Location = New System.Drawing.Point(171, 153)
        Me.btnRenuntaVe.Name = "btnRenuntaVe"
        Me.btnRenuntaVe.Size = New System.Drawing.Size(97, 23)
        Me.btnRenuntaVe.TabIndex = 11
        Me.btnRenuntaVe.Text = "Renunță"
        Me.btnRenuntaVe.UseVisualStyleBackColor = True
        '
        'vobe
        '
        Me.vobe.FormattingEnabled = True
        Me.vobe.Location = New System.Drawing.Point(67, 23)
        Me.vobe.Name = "vobe"
        Me.vobe.Size = New System.Drawing.Size(200, 21)
        Me.vobe.TabIndex = 3
        '
        'vexpl
        '
        Me.vexpl.Location = New System.Drawing.Point(294, 26)
        Me.vexpl.Name = "vexpl"
        Me.vexpl.Size = New System.Drawing.Size(271, 127)
        Me.vexpl.TabIndex = 27
        Me.vexpl.Text = "."
        '
        'vper
        '
        Me.vper.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vper.FormattingEnabled = True
        Me.vper.Items.AddRange(New Object() {"Lunară", "Trimestrială", "Semestrială", "Anuală"})
        Me.vper.Location = New System.Drawing.Point(67, 66)
        Me.vper.Name = "vper"
        Me.vper.Size = New System.Drawing.Size(200, 21)
        Me.vper.TabIndex = 5
        '
        'btnModifVe
        '
        Me.btnModifVe.Location = New System.Drawing.Point(66, 153)
        Me.btnModifVe.Name = "btnModifVe"
        Me.btnModifVe.Size = New System.Drawing.Size(97, 23)
        Me.btnModifVe.TabIndex = 10
        Me.btnModifVe.Text = "Modifică"
        Me.btnModifVe.UseVisualStyleBackColor = True
        '
        'vstop
        '
        Me.vstop.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.vstop.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.vstop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vstop.FormattingEnabled = True
        Me.vstop.Location = New System.Drawing.Point(172, 132)
        Me.vstop.Name = "vstop"
        Me.vstop.Size = New System.Drawing.Size(95, 21)
        Me.vstop.TabIndex = 9
        '
        'vter
        '
        Me.vter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vter.FormattingEnabled = True
        Me.vter.Items.AddRange(New Object() {"", "ianuarie", "februarie", "martie", "aprilie", "mai", "iunie", "iulie", "august", "septembrie", "octombrie", "noiembrie", "decembrie"})
        Me.vter.Location = New System.Drawing.Point(172, 88)
        Me.vter.Name = "vter"
        Me.vter.Size = New System.Drawing.Size(95, 21)
        Me.vter.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 124
        Me.Label4.Text = "Descriere"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(46, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 13)
        Me.Label1.TabIndex = 120
        Me.Label1.Text = "Tip"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(30, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 122
        Me.Label3.Text = "Obiect"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(19, 70)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(49, 13)
        Me.Label8.TabIndex = 132
        Me.Label8.Text = "Perioada"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(1, 92)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(174, 13)
        Me.Label6.TabIndex = 128
        Me.Label6.Text = "Termen la sfârșitul anului precedent"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(19, 113)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(155, 13)
        Me.Label12.TabIndex = 139
        Me.Label12.Text = "Termen la mijlocul anului curent"
        '
        'vstart
        '
        Me.vstart.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.vstart.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.vstart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vstart.FormattingEnabled = True
        Me.vstart.Location = New System.Drawing.Point(67, 132)
        Me.vstart.Name = "vstart"
        Me.vstart.Size = New System.Drawing.Size(95, 21)
        Me.vstart.TabIndex = 8
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(163, 135)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(10, 13)
        Me.Label15.TabIndex = 138
        Me.Label15.Text = "-"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 135)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 13)
        Me.Label5.TabIndex = 125
        Me.Label5.Text = "Valabilitate"
        '
        'Labelvab
        '
        Me.Labelvab.AutoSize = True
        Me.Labelvab.ForeColor = System.Drawing.Color.Red
        Me.Labelvab.Location = New System.Drawing.Point(12, 227)
        Me.Labelvab.Name = "Labelvab"
        Me.Labelvab.Size = New System.Drawing.Size(549, 13)
        Me.Labelvab.TabIndex = 163
        Me.Labelvab.Text = "Vector neaplicabil deoarece niciun contract de abonament din tab-ul Activități nu " &
    "se află în perioada de valabilitate."
        Me.Labelvab.Visible = False
        '
        'btnAddVe
        '
        Me.btnAddVe.Image = My.Resources.Resources.asterisk
        Me.btnAddVe.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddVe.Location = New System.Drawing.Point(5, 228)
        Me.btnAddVe.Name = "btnAddVe"
        Me.btnAddVe.Size = New System.Drawing.Size(100, 24)
        Me.btnAddVe.TabIndex = 2
        Me.btnAddVe.Text = "     Adaugă vector"
        Me.btnAddVe.UseVisualStyleBackColor = True
        '
        'veval
        '
        Me.veval.AutoSize = True
        Me.veval.Location = New System.Drawing.Point(111, 232)
        Me.veval.Name = "veval"
        Me.veval.Size = New System.Drawing.Size(213, 17)
        Me.veval.TabIndex = 3
        Me.veval.Text = "Afișează doar vectorii valabili în prezent"
        Me.veval.UseVisualStyleBackColor = True
        '
        'TabVariabile
        '
        Me.TabVariabile.BackColor = System.Drawing.Color.White
        Me.TabVariabile.Controls.Add(Me.Panel2)
        Me.TabVariabile.Controls.Add(Me.DataGridView2)
        Me.TabVariabile.Controls.Add(Me.btnAddVar)
        Me.TabVariabile.Location = New System.Drawing.Point(80, 0)
        Me.TabVariabile.Name = "TabVariabile"
        Me.TabVariabile.Size = New System.Drawing.Size(584, 406)
        Me.TabVariabile.TabIndex = 2
        Me.TabVariabile.Text = "Variabile"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.vvaid)
        Me.Panel2.Controls.Add(Me.vaid)
        Me.Panel2.Controls.Add(Me.vaval)
        Me.Panel2.Controls.Add(Me.btnRenVar)
        Me.Panel2.Controls.Add(Me.btnModVar)
        Me.Panel2.Controls.Add(Me.Label25)
        Me.Panel2.Controls.Add(Me.Label26)
        Me.Panel2.Location = New System.Drawing.Point(4, 326)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(568, 77)
        Me.Panel2.TabIndex = 3
        Me.Panel2.Visible = False
        '
        'vvaid
        '
        Me.vvaid.Image = My.Resources.Resources.at
        Me.vvaid.Location = New System.Drawing.Point(271, 4)
        Me.vvaid.Name = "vvaid"
        Me.vvaid.Size = New System.Drawing.Size(16, 16)
        Me.vvaid.TabIndex = 160
        Me.vvaid.TabStop = False
        Me.vvaid.Tag = "Minim 1 caracter A-Z"
        Me.vvaid.Visible = False
        '
        'vaid
        '
        Me.vaid.FormattingEnabled = True
        Me.vaid.Location = New System.Drawing.Point(68, 1)
        Me.vaid.Name = "vaid"
        Me.vaid.Size = New System.Drawing.Size(200, 21)
        Me.vaid.TabIndex = 1
        '
        'vaval
        '
        Me.vaval.Location = New System.Drawing.Point(68, 23)
        Me.vaval.Name = "vaval"
        Me.vaval.Size = New System.Drawing.Size(200, 20)
        Me.vaval.TabIndex = 2
        '
        'btnRenVar
        '
        Me.btnRenVar.Location = New System.Drawing.Point(171, 43)
        Me.btnRenVar.Name = "btnRenVar"
        Me.btnRenVar.Size = New System.Drawing.Size(97, 23)
        Me.btnRenVar.TabIndex = 4
        Me.btnRenVar.Text = "Renunță"
        Me.btnRenVar.UseVisualStyleBackColor = True
        '
        'btnModVar
        '
        Me.btnModVar.Location = New System.Drawing.Point(66, 43)
        Me.btnModVar.Name = "btnModVar"
        Me.btnModVar.Size = New System.Drawing.Size(97, 23)
        Me.btnModVar.TabIndex = 3
        Me.btnModVar.Text = "Modifică"
        Me.btnModVar.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(26, 26)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(43, 13)
        Me.Label25.TabIndex = 124
        Me.Label25.Text = "Valoare"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(17, 4)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(52, 13)
        Me.Label26.TabIndex = 120
        Me.Label26.Text = "Denumire"
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle963.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle963.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle963.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle963.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle963.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle963.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle963.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle963
        Me.DataGridView2.ColumnHeadersHeight = 20
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.varid, Me.varval})
        DataGridViewCellStyle964.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle964.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle964.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle964.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle964.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle964.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle964.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle964
        Me.DataGridView2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView2.GridColor = System.Drawing.Color.White
        Me.DataGridView2.Location = New System.Drawing.Point(6, 6)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        DataGridViewCellStyle965.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle965.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle965.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle965.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle965.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle965.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle965.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle965
        Me.DataGridView2.RowHeadersVisible = False
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.ShowCellToolTips = False
        Me.DataGridView2.Size = New System.Drawing.Size(566, 314)
        Me.DataGridView2.TabIndex = 1
        Me.DataGridView2.TabStop = False
        '
        'varid
        '
        Me.varid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.varid.HeaderText = "Denumire"
        Me.varid.Name = "varid"
        Me.varid.ReadOnly = True
        Me.varid.Width = 150
        '
        'varval
        '
        Me.varval.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.varval.FillWeight = 68.0!
        Me.varval.HeaderText = "Valoare"
        Me.varval.Name = "varval"
        Me.varval.ReadOnly = True
        '
        'btnAddVar
        '
        Me.btnAddVar.Image = My.Resources.Resources.asterisk
        Me.btnAddVar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddVar.Location = New System.Drawing.Point(5, 326)
        Me.btnAddVar.Name = "btnAddVar"
        Me.btnAddVar.Size = New System.Drawing.Size(114, 24)
        Me.btnAddVar.TabIndex = 2
        Me.btnAddVar.Text = "     Adaugă variabilă"
        Me.btnAddVar.UseVisualStyleBackColor = True
        '
        'TabFisiere
        '
        Me.TabFisiere.BackColor = System.Drawing.Color.White
        Me.TabFisiere.Controls.Add(Me.Panel3)
        Me.TabFisiere.Controls.Add(Me.btnfsall)
        Me.TabFisiere.Controls.Add(Me.headcbp)
        Me.TabFisiere.Controls.Add(Me.headcbe)
        Me.TabFisiere.Controls.Add(Me.DataGridView3)
        Me.TabFisiere.Location = New System.Drawing.Point(80, 0)
        Me.TabFisiere.Name = "TabFisiere"
        Me.TabFisiere.Padding = New System.Windows.Forms.Padding(3)
        Me.TabFisiere.Size = New System.Drawing.Size(584, 406)
        Me.TabFisiere.TabIndex = 3
        Me.TabFisiere.Text = "Fișiere"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.fesel)
        Me.Panel3.Controls.Add(Me.Label49)
        Me.Panel3.Controls.Add(Me.fpsel)
        Me.Panel3.Controls.Add(Me.vfemailfi)
        Me.Panel3.Controls.Add(Me.femailfi)
        Me.Panel3.Controls.Add(Me.btnFiCancel)
        Me.Panel3.Controls.Add(Me.btnFiSave)
        Me.Panel3.Controls.Add(Me.Label54)
        Me.Panel3.Location = New System.Drawing.Point(4, 326)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(568, 77)
        Me.Panel3.TabIndex = 2
        Me.Panel3.Visible = False
        '
        'fesel
        '
        Me.fesel.AutoSize = True
        Me.fesel.Location = New System.Drawing.Point(154, 3)
        Me.fesel.Name = "fesel"
        Me.fesel.Size = New System.Drawing.Size(84, 17)
        Me.fesel.TabIndex = 2
        Me.fesel.Text = "Trimite email"
        Me.fesel.UseVisualStyleBackColor = True
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(7, 4)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(40, 13)
        Me.Label49.TabIndex = 162
        Me.Label49.Text = "Opțiuni"
        '
        'fpsel
        '
        Me.fpsel.AutoSize = True
        Me.fpsel.Location = New System.Drawing.Point(80, 3)
        Me.fpsel.Name = "fpsel"
        Me.fpsel.Size = New System.Drawing.Size(70, 17)
        Me.fpsel.TabIndex = 1
        Me.fpsel.Text = "Tipărește"
        Me.fpsel.UseVisualStyleBackColor = True
        '
        'vfemailfi
        '
        Me.vfemailfi.Image = My.Resources.Resources.at
        Me.vfemailfi.Location = New System.Drawing.Point(284, 23)
        Me.vfemailfi.Name = "vfemailfi"
        Me.vfemailfi.Size = New System.Drawing.Size(16, 16)
        Me.vfemailfi.TabIndex = 160
        Me.vfemailfi.TabStop = False
        Me.vfemailfi.Tag = "Minim 1 caracter A-Z"
        Me.vfemailfi.Visible = False
        '
        'femailfi
        '
        Me.femailfi.Location = New System.Drawing.Point(80, 20)
        Me.femailfi.Name = "femailfi"
        Me.femailfi.Size = New System.Drawing.Size(200, 20)
        Me.femailfi.TabIndex = 3
        '
        'btnFiCancel
        '
        Me.btnFiCancel.Location = New System.Drawing.Point(183, 40)
        Me.btnFiCancel.Name = "btnFiCancel"
        Me.btnFiCancel.Size = New System.Drawing.Size(97, 23)
        Me.btnFiCancel.TabIndex = 5
        Me.btnFiCancel.Text = "Renunță"
        Me.btnFiCancel.UseVisualStyleBackColor = True
        '
        'btnFiSave
        '
        Me.btnFiSave.Location = New System.Drawing.Point(78, 40)
        Me.btnFiSave.Name = "btnFiSave"
        Me.btnFiSave.Size = New System.Drawing.Size(97, 23)
        Me.btnFiSave.TabIndex = 4
        Me.btnFiSave.Text = "Modifică"
        Me.btnFiSave.UseVisualStyleBackColor = True
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(7, 23)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(74, 13)
        Me.Label54.TabIndex = 120
        Me.Label54.Text = "Email notificări"
        '
        'btnfsall
        '
        Me.btnfsall.Image = My.Resources.Resources.list
        Me.btnfsall.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnfsall.Location = New System.Drawing.Point(6, 376)
        Me.btnfsall.Name = "btnfsall"
        Me.btnfsall.Size = New System.Drawing.Size(135, 24)
        Me.btnfsall.TabIndex = 2
        Me.btnfsall.Text = "     Aplică la toate firmele"
        Me.btnfsall.UseVisualStyleBackColor = True
        '
        'headcbp
        '
        Me.headcbp.AutoCheck = False
        Me.headcbp.AutoSize = True
        Me.headcbp.Location = New System.Drawing.Point(402, 9)
        Me.headcbp.Name = "headcbp"
        Me.headcbp.Size = New System.Drawing.Size(15, 14)
        Me.headcbp.TabIndex = 149
        Me.headcbp.UseVisualStyleBackColor = True
        '
        'headcbe
        '
        Me.headcbe.AutoCheck = False
        Me.headcbe.AutoSize = True
        Me.headcbe.Location = New System.Drawing.Point(342, 9)
        Me.headcbe.Name = "headcbe"
        Me.headcbe.Size = New System.Drawing.Size(15, 14)
        Me.headcbe.TabIndex = 146
        Me.headcbe.UseVisualStyleBackColor = True
        '
        'DataGridView3
        '
        Me.DataGridView3.AllowUserToAddRows = False
        Me.DataGridView3.AllowUserToDeleteRows = False
        Me.DataGridView3.AllowUserToResizeColumns = False
        Me.DataGridView3.AllowUserToResizeRows = False
        Me.DataGridView3.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView3.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle966.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle966.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle966.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle966.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle966.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle966.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle966.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle966
        Me.DataGridView3.ColumnHeadersHeight = 20
        Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ptip, Me.psel, Me.esel, Me.cemailfi})
        DataGridViewCellStyle967.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle967.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle967.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle967.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle967.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle967.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle967.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView3.DefaultCellStyle = DataGridViewCellStyle967
        Me.DataGridView3.GridColor = System.Drawing.Color.White
        Me.DataGridView3.Location = New System.Drawing.Point(6, 6)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.ReadOnly = True
        DataGridViewCellStyle968.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle968.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle968.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle968.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle968.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle968.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle968.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.RowHeadersDefaultCellStyle = DataGridViewCellStyle968
        Me.DataGridView3.RowHeadersVisible = False
        DataGridViewCellStyle969.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView3.RowsDefaultCellStyle = DataGridViewCellStyle969
        Me.DataGridView3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView3.ShowCellToolTips = False
        Me.DataGridView3.Size = New System.Drawing.Size(572, 314)
        Me.DataGridView3.TabIndex = 1
        Me.DataGridView3.TabStop = False
        '
        'ptip
        '
        Me.ptip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ptip.FillWeight = 50.0!
        Me.ptip.HeaderText = "Tip document"
        Me.ptip.Name = "ptip"
        Me.ptip.ReadOnly = True
        Me.ptip.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ptip.Width = 290
        '
        'psel
        '
        Me.psel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.psel.HeaderText = "Tipărește"
        Me.psel.Name = "psel"
        Me.psel.ReadOnly = True
        Me.psel.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.psel.Width = 62
        '
        'esel
        '
        Me.esel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.esel.HeaderText = "Tr.Email"
        Me.esel.Name = "esel"
        Me.esel.ReadOnly = True
        Me.esel.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.esel.Width = 62
        '
        'cemailfi
        '
        Me.cemailfi.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cemailfi.HeaderText = "Email notificări"
        Me.cemailfi.Name = "cemailfi"
        Me.cemailfi.ReadOnly = True
        Me.cemailfi.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.cemailfi.Width = 136
        '
        'TabActivitati
        '
        Me.TabActivitati.BackColor = System.Drawing.Color.White
        Me.TabActivitati.Controls.Add(Me.btnAddAc)
        Me.TabActivitati.Controls.Add(Me.Panel5)
        Me.TabActivitati.Controls.Add(Me.DataGridView5)
        Me.TabActivitati.Controls.Add(Me.btnAddAb)
        Me.TabActivitati.Controls.Add(Me.Panel4)
        Me.TabActivitati.Controls.Add(Me.DataGridView4)
        Me.TabActivitati.Location = New System.Drawing.Point(80, 0)
        Me.TabActivitati.Name = "TabActivitati"
        Me.TabActivitati.Size = New System.Drawing.Size(584, 406)
        Me.TabActivitati.TabIndex = 4
        Me.TabActivitati.Text = "Activități"
        '
        'btnAddAc
        '
        Me.btnAddAc.Image = My.Resources.Resources.asterisk
        Me.btnAddAc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddAc.Location = New System.Drawing.Point(281, 200)
        Me.btnAddAc.Name = "btnAddAc"
        Me.btnAddAc.Size = New System.Drawing.Size(135, 24)
        Me.btnAddAc.TabIndex = 5
        Me.btnAddAc.Text = "     Adaugă activitate"
        Me.btnAddAc.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.cdata)
        Me.Panel5.Controls.Add(Me.vcnume)
        Me.Panel5.Controls.Add(Me.cnotif)
        Me.Panel5.Controls.Add(Me.curm)
        Me.Panel5.Controls.Add(Me.cnume)
        Me.Panel5.Controls.Add(Me.Label44)
        Me.Panel5.Controls.Add(Me.cult_luna)
        Me.Panel5.Controls.Add(Me.cper)
        Me.Panel5.Controls.Add(Me.cum)
        Me.Panel5.Controls.Add(Me.Label47)
        Me.Panel5.Controls.Add(Me.czi)
        Me.Panel5.Controls.Add(Me.Label48)
        Me.Panel5.Controls.Add(Me.Label50)
        Me.Panel5.Controls.Add(Me.Label51)
        Me.Panel5.Controls.Add(Me.cmon)
        Me.Panel5.Controls.Add(Me.Label52)
        Me.Panel5.Controls.Add(Me.cval)
        Me.Panel5.Controls.Add(Me.Label53)
        Me.Panel5.Controls.Add(Me.ccontract)
        Me.Panel5.Controls.Add(Me.btnRenuntaAc)
        Me.Panel5.Controls.Add(Me.btnSavAc)
        Me.Panel5.Controls.Add(Me.Label55)
        Me.Panel5.Controls.Add(Me.csarcl)
        Me.Panel5.Location = New System.Drawing.Point(280, 224)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(292, 176)
        Me.Panel5.TabIndex = 6
        Me.Panel5.Visible = False
        '
        'cdata
        '
        Me.cdata.CustomFormat = "dd.MM.yyyy"
        Me.cdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.cdata.Location = New System.Drawing.Point(141, 67)
        Me.cdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.cdata.MinDate = New Date(2022, 1, 1, 0, 0, 0, 0)
        Me.cdata.Name = "cdata"
        Me.cdata.Size = New System.Drawing.Size(100, 20)
        Me.cdata.TabIndex = 7
        Me.cdata.Value = New Date(2022, 1, 1, 0, 0, 0, 0)
        '
        'vcnume
        '
        Me.vcnume.Image = My.Resources.Resources.at
        Me.vcnume.Location = New System.Drawing.Point(271, 27)
        Me.vcnume.Name = "vcnume"
        Me.vcnume.Size = New System.Drawing.Size(16, 16)
        Me.vcnume.TabIndex = 163
        Me.vcnume.TabStop = False
        Me.vcnume.Tag = "Minim 3 caractere"
        Me.vcnume.Visible = False
        '
        'cnotif
        '
        Me.cnotif.AutoSize = True
        Me.cnotif.Location = New System.Drawing.Point(184, 112)
        Me.cnotif.Name = "cnotif"
        Me.cnotif.Size = New System.Drawing.Size(99, 17)
        Me.cnotif.TabIndex = 10
        Me.cnotif.Text = "Trimite notificări"
        Me.cnotif.UseVisualStyleBackColor = True
        '
        'curm
        '
        Me.curm.AutoSize = True
        Me.curm.Location = New System.Drawing.Point(148, 134)
        Me.curm.Name = "curm"
        Me.curm.Size = New System.Drawing.Size(119, 13)
        Me.curm.TabIndex = 150
        Me.curm.Text = "Urmează în 00.00.0000"
        '
        'cnume
        '
        Me.cnume.FormattingEnabled = True
        Me.cnume.Location = New System.Drawing.Point(68, 24)
        Me.cnume.Name = "cnume"
        Me.cnume.Size = New System.Drawing.Size(200, 21)
        Me.cnume.TabIndex = 149
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(9, 134)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(59, 13)
        Me.Label44.TabIndex = 148
        Me.Label44.Text = "Ultima lună"
        '
        'cult_luna
        '
        Me.cult_luna.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cult_luna.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cult_luna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cult_luna.FormattingEnabled = True
        Me.cult_luna.Location = New System.Drawing.Point(68, 130)
        Me.cult_luna.Name = "cult_luna"
        Me.cult_luna.Size = New System.Drawing.Size(75, 21)
        Me.cult_luna.TabIndex = 11
        '
        'cper
        '
        Me.cper.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cper.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cper.FormattingEnabled = True
        Me.cper.Items.AddRange(New Object() {"La cerere", "La data de", "Lunară", "Trimestrială", "Semestrială", "Anuală"})
        Me.cper.Location = New System.Drawing.Point(68, 67)
        Me.cper.Name = "cper"
        Me.cper.Size = New System.Drawing.Size(72, 20)
        Me.cper.TabIndex = 6
        '
        'cum
        '
        Me.cum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cum.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cum.FormattingEnabled = True
        Me.cum.Items.AddRange(New Object() {"buc", "oră"})
        Me.cum.Location = New System.Drawing.Point(208, 46)
        Me.cum.Name = "cum"
        Me.cum.Size = New System.Drawing.Size(60, 20)
        Me.cum.TabIndex = 5
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(198, 90)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(84, 13)
        Me.Label47.TabIndex = 136
        Me.Label47.Text = "a lunii următoare"
        '
        'czi
        '
        Me.czi.Location = New System.Drawing.Point(151, 88)
        Me.czi.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.czi.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.czi.Name = "czi"
        Me.czi.Size = New System.Drawing.Size(46, 20)
        Me.czi.TabIndex = 8
        Me.czi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.czi.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(48, 90)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(103, 13)
        Me.Label48.TabIndex = 134
        Me.Label48.Text = "Adăugare în ziua de"
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(19, 71)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(49, 13)
        Me.Label50.TabIndex = 131
        Me.Label50.Text = "Perioada"
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(197, 49)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(12, 13)
        Me.Label51.TabIndex = 130
        Me.Label51.Text = "/"
        '
        'cmon
        '
        Me.cmon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmon.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmon.FormattingEnabled = True
        Me.cmon.Items.AddRange(New Object() {"RON", "EUR"})
        Me.cmon.Location = New System.Drawing.Point(141, 46)
        Me.cmon.Name = "cmon"
        Me.cmon.Size = New System.Drawing.Size(56, 20)
        Me.cmon.TabIndex = 4
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(25, 49)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(43, 13)
        Me.Label52.TabIndex = 128
        Me.Label52.Text = "Valoare"
        '
        'cval
        '
        Me.cval.DecimalPlaces = 2
        Me.cval.Location = New System.Drawing.Point(68, 46)
        Me.cval.Maximum = New Decimal(New Integer() {9999999, 0, 0, 131072})
        Me.cval.Name = "cval"
        Me.cval.Size = New System.Drawing.Size(72, 20)
        Me.cval.TabIndex = 3
        Me.cval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.cval.ThousandsSeparator = True
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(16, 28)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(52, 13)
        Me.Label53.TabIndex = 126
        Me.Label53.Text = "Denumire"
        '
        'ccontract
        '
        Me.ccontract.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ccontract.FormattingEnabled = True
        Me.ccontract.Location = New System.Drawing.Point(68, 2)
        Me.ccontract.Name = "ccontract"
        Me.ccontract.Size = New System.Drawing.Size(200, 21)
        Me.ccontract.TabIndex = 1
        '
        'btnRenuntaAc
        '
        Me.btnRenuntaAc.Location = New System.Drawing.Point(172, 151)
        Me.btnRenuntaAc.Name = "btnRenuntaAc"
        Me.btnRenuntaAc.Size = New System.Drawing.Size(97, 23)
        Me.btnRenuntaAc.TabIndex = 13
        Me.btnRenuntaAc.Text = "Renunță"
        Me.btnRenuntaAc.UseVisualStyleBackColor = True
        '
        'btnSavAc
        '
        Me.btnSavAc.Location = New System.Drawing.Point(67, 151)
        Me.btnSavAc.Name = "btnSavAc"
        Me.btnSavAc.Size = New System.Drawing.Size(97, 23)
        Me.btnSavAc.TabIndex = 12
        Me.btnSavAc.Text = "Salvează"
        Me.btnSavAc.UseVisualStyleBackColor = True
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(21, 6)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(47, 13)
        Me.Label55.TabIndex = 120
        Me.Label55.Text = "Contract"
        '
        'csarcl
        '
        Me.csarcl.AutoSize = True
        Me.csarcl.Location = New System.Drawing.Point(68, 112)
        Me.csarcl.Name = "csarcl"
        Me.csarcl.Size = New System.Drawing.Size(116, 17)
        Me.csarcl.TabIndex = 9
        Me.csarcl.Text = "În sarcina clientului"
        Me.csarcl.UseVisualStyleBackColor = True
        '
        'DataGridView5
        '
        Me.DataGridView5.AllowUserToAddRows = False
        Me.DataGridView5.AllowUserToDeleteRows = False
        Me.DataGridView5.AllowUserToResizeRows = False
        Me.DataGridView5.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView5.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle970.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle970.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle970.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle970.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle970.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle970.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle970.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView5.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle970
        Me.DataGridView5.ColumnHeadersHeight = 20
        Me.DataGridView5.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView5.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.acid, Me.accontract, Me.acnume, Me.acper, Me.acval})
        DataGridViewCellStyle971.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle971.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle971.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle971.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle971.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle971.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle971.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView5.DefaultCellStyle = DataGridViewCellStyle971
        Me.DataGridView5.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView5.GridColor = System.Drawing.Color.White
        Me.DataGridView5.Location = New System.Drawing.Point(282, 6)
        Me.DataGridView5.Name = "DataGridView5"
        Me.DataGridView5.ReadOnly = True
        DataGridViewCellStyle972.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle972.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle972.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle972.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle972.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle972.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle972.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView5.RowHeadersDefaultCellStyle = DataGridViewCellStyle972
        Me.DataGridView5.RowHeadersVisible = False
        Me.DataGridView5.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView5.ShowCellToolTips = False
        Me.DataGridView5.Size = New System.Drawing.Size(290, 192)
        Me.DataGridView5.TabIndex = 4
        Me.DataGridView5.TabStop = False
        '
        'acid
        '
        Me.acid.HeaderText = "id"
        Me.acid.Name = "acid"
        Me.acid.ReadOnly = True
        Me.acid.Visible = False
        '
        'accontract
        '
        Me.accontract.HeaderText = "Contract"
        Me.accontract.Name = "accontract"
        Me.accontract.ReadOnly = True
        Me.accontract.Visible = False
        '
        'acnume
        '
        Me.acnume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.acnume.HeaderText = "Activitate"
        Me.acnume.Name = "acnume"
        Me.acnume.ReadOnly = True
        '
        'acper
        '
        Me.acper.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle973.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.acper.DefaultCellStyle = DataGridViewCellStyle973
        Me.acper.HeaderText = "Perioada"
        Me.acper.Name = "acper"
        Me.acper.ReadOnly = True
        Me.acper.Width = 45
        '
        'acval
        '
        Me.acval.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle974.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.acval.DefaultCellStyle = DataGridViewCellStyle974
        Me.acval.HeaderText = "Tarif"
        Me.acval.Name = "acval"
        Me.acval.ReadOnly = True
        Me.acval.Width = 60
        '
        'btnAddAb
        '
        Me.btnAddAb.Image = My.Resources.Resources.asterisk
        Me.btnAddAb.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddAb.Location = New System.Drawing.Point(5, 138)
        Me.btnAddAb.Name = "btnAddAb"
        Me.btnAddAb.Size = New System.Drawing.Size(135, 24)
        Me.btnAddAb.TabIndex = 2
        Me.btnAddAb.Text = "     Adaugă abonament"
        Me.btnAddAb.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.vbnume)
        Me.Panel4.Controls.Add(Me.vbcontract)
        Me.Panel4.Controls.Add(Me.vbfurnizor)
        Me.Panel4.Controls.Add(Me.bper)
        Me.Panel4.Controls.Add(Me.Label32)
        Me.Panel4.Controls.Add(Me.burm)
        Me.Panel4.Controls.Add(Me.bnume)
        Me.Panel4.Controls.Add(Me.bult_luna)
        Me.Panel4.Controls.Add(Me.bstop)
        Me.Panel4.Controls.Add(Me.bstart)
        Me.Panel4.Controls.Add(Me.Label38)
        Me.Panel4.Controls.Add(Me.Label39)
        Me.Panel4.Controls.Add(Me.Label36)
        Me.Panel4.Controls.Add(Me.bter)
        Me.Panel4.Controls.Add(Me.Label37)
        Me.Panel4.Controls.Add(Me.bavans)
        Me.Panel4.Controls.Add(Me.Label35)
        Me.Panel4.Controls.Add(Me.bzi)
        Me.Panel4.Controls.Add(Me.Label34)
        Me.Panel4.Controls.Add(Me.Label31)
        Me.Panel4.Controls.Add(Me.bmon)
        Me.Panel4.Controls.Add(Me.Label30)
        Me.Panel4.Controls.Add(Me.bval)
        Me.Panel4.Controls.Add(Me.Label29)
        Me.Panel4.Controls.Add(Me.bfurnizor)
        Me.Panel4.Controls.Add(Me.bcontract)
        Me.Panel4.Controls.Add(Me.btnRenuntaAb)
        Me.Panel4.Controls.Add(Me.btnSavAb)
        Me.Panel4.Controls.Add(Me.Label7)
        Me.Panel4.Controls.Add(Me.Label27)
        Me.Panel4.Controls.Add(Me.Label43)
        Me.Panel4.Location = New System.Drawing.Point(4, 162)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(272, 238)
        Me.Panel4.TabIndex = 3
        Me.Panel4.Visible = False
        '
        'vbnume
        '
        Me.vbnume.Image = My.Resources.Resources.at
        Me.vbnume.Location = New System.Drawing.Point(245, 48)
        Me.vbnume.Name = "vbnume"
        Me.vbnume.Size = New System.Drawing.Size(16, 16)
        Me.vbnume.TabIndex = 162
        Me.vbnume.TabStop = False
        Me.vbnume.Tag = "Minim 3 caractere"
        Me.vbnume.Visible = False
        '
        'vbcontract
        '
        Me.vbcontract.Image = My.Resources.Resources.at
        Me.vbcontract.Location = New System.Drawing.Point(245, 27)
        Me.vbcontract.Name = "vbcontract"
        Me.vbcontract.Size = New System.Drawing.Size(16, 16)
        Me.vbcontract.TabIndex = 161
        Me.vbcontract.TabStop = False
        Me.vbcontract.Tag = "Minim 1 caracter A-Z 0-9 -_/()."
        Me.vbcontract.Visible = False
        '
        'vbfurnizor
        '
        Me.vbfurnizor.Image = My.Resources.Resources.at
        Me.vbfurnizor.Location = New System.Drawing.Point(245, 6)
        Me.vbfurnizor.Name = "vbfurnizor"
        Me.vbfurnizor.Size = New System.Drawing.Size(16, 16)
        Me.vbfurnizor.TabIndex = 160
        Me.vbfurnizor.TabStop = False
        Me.vbfurnizor.Tag = "Trebuie selectat"
        Me.vbfurnizor.Visible = False
        '
        'bper
        '
        Me.bper.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bper.FormattingEnabled = True
        Me.bper.Items.AddRange(New Object() {"În fiecare lună", "La fiecare 2 luni", "La fiecare 3 luni", "La fiecare 4 luni", "La fiecare 6 luni", "La fiecare 12 luni"})
        Me.bper.Location = New System.Drawing.Point(62, 106)
        Me.bper.Name = "bper"
        Me.bper.Size = New System.Drawing.Size(129, 21)
        Me.bper.TabIndex = 148
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(13, 110)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(49, 13)
        Me.Label32.TabIndex = 149
        Me.Label32.Text = "Perioada"
        '
        'burm
        '
        Me.burm.AutoSize = True
        Me.burm.Location = New System.Drawing.Point(142, 174)
        Me.burm.Name = "burm"
        Me.burm.Size = New System.Drawing.Size(119, 13)
        Me.burm.TabIndex = 147
        Me.burm.Text = "Urmează în 00.00.0000"
        '
        'bnume
        '
        Me.bnume.FormattingEnabled = True
        Me.bnume.Location = New System.Drawing.Point(62, 45)
        Me.bnume.Name = "bnume"
        Me.bnume.Size = New System.Drawing.Size(180, 21)
        Me.bnume.TabIndex = 3
        '
        'bult_luna
        '
        Me.bult_luna.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.bult_luna.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.bult_luna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bult_luna.FormattingEnabled = True
        Me.bult_luna.Location = New System.Drawing.Point(62, 170)
        Me.bult_luna.Name = "bult_luna"
        Me.bult_luna.Size = New System.Drawing.Size(75, 21)
        Me.bult_luna.TabIndex = 10
        '
        'bstop
        '
        Me.bstop.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.bstop.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.bstop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bstop.FormattingEnabled = True
        Me.bstop.Location = New System.Drawing.Point(157, 192)
        Me.bstop.Name = "bstop"
        Me.bstop.Size = New System.Drawing.Size(85, 21)
        Me.bstop.TabIndex = 12
        '
        'bstart
        '
        Me.bstart.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.bstart.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.bstart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bstart.FormattingEnabled = True
        Me.bstart.Location = New System.Drawing.Point(62, 192)
        Me.bstart.Name = "bstart"
        Me.bstart.Size = New System.Drawing.Size(85, 21)
        Me.bstart.TabIndex = 11
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(147, 195)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(10, 13)
        Me.Label38.TabIndex = 144
        Me.Label38.Text = "-"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(4, 195)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(58, 13)
        Me.Label39.TabIndex = 143
        Me.Label39.Text = "Valabilitate"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(192, 151)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(22, 13)
        Me.Label36.TabIndex = 140
        Me.Label36.Text = "zile"
        '
        'bter
        '
        Me.bter.Location = New System.Drawing.Point(145, 149)
        Me.bter.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.bter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.bter.Name = "bter"
        Me.bter.Size = New System.Drawing.Size(46, 20)
        Me.bter.TabIndex = 9
        Me.bter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.bter.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(61, 151)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(84, 13)
        Me.Label37.TabIndex = 139
        Me.Label37.Text = "Termen de plată"
        '
        'bavans
        '
        Me.bavans.AutoSize = True
        Me.bavans.Location = New System.Drawing.Point(73, 89)
        Me.bavans.Name = "bavans"
        Me.bavans.Size = New System.Drawing.Size(116, 17)
        Me.bavans.TabIndex = 6
        Me.bavans.Text = "Facturare în avans"
        Me.bavans.UseVisualStyleBackColor = True
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(192, 130)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(34, 13)
        Me.Label35.TabIndex = 136
        Me.Label35.Text = "a lunii"
        '
        'bzi
        '
        Me.bzi.Location = New System.Drawing.Point(145, 128)
        Me.bzi.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.bzi.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.bzi.Name = "bzi"
        Me.bzi.Size = New System.Drawing.Size(46, 20)
        Me.bzi.TabIndex = 8
        Me.bzi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.bzi.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(43, 130)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(102, 13)
        Me.Label34.TabIndex = 134
        Me.Label34.Text = "Facturare în ziua de"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(192, 70)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(39, 13)
        Me.Label31.TabIndex = 130
        Me.Label31.Text = "/ Lună"
        '
        'bmon
        '
        Me.bmon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bmon.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bmon.FormattingEnabled = True
        Me.bmon.Items.AddRange(New Object() {"RON", "EUR"})
        Me.bmon.Location = New System.Drawing.Point(135, 67)
        Me.bmon.Name = "bmon"
        Me.bmon.Size = New System.Drawing.Size(56, 20)
        Me.bmon.TabIndex = 5
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(19, 70)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(43, 13)
        Me.Label30.TabIndex = 128
        Me.Label30.Text = "Valoare"
        '
        'bval
        '
        Me.bval.DecimalPlaces = 2
        Me.bval.Location = New System.Drawing.Point(62, 67)
        Me.bval.Maximum = New Decimal(New Integer() {9999999, 0, 0, 131072})
        Me.bval.Name = "bval"
        Me.bval.Size = New System.Drawing.Size(72, 20)
        Me.bval.TabIndex = 4
        Me.bval.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.bval.ThousandsSeparator = True
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(10, 48)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(52, 13)
        Me.Label29.TabIndex = 126
        Me.Label29.Text = "Denumire"
        '
        'bfurnizor
        '
        Me.bfurnizor.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.bfurnizor.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.bfurnizor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bfurnizor.FormattingEnabled = True
        Me.bfurnizor.Location = New System.Drawing.Point(62, 2)
        Me.bfurnizor.Name = "bfurnizor"
        Me.bfurnizor.Size = New System.Drawing.Size(180, 21)
        Me.bfurnizor.TabIndex = 1
        '
        'bcontract
        '
        Me.bcontract.Location = New System.Drawing.Point(62, 24)
        Me.bcontract.Name = "bcontract"
        Me.bcontract.Size = New System.Drawing.Size(180, 20)
        Me.bcontract.TabIndex = 2
        '
        'btnRenuntaAb
        '
        Me.btnRenuntaAb.Location = New System.Drawing.Point(156, 213)
        Me.btnRenuntaAb.Name = "btnRenuntaAb"
        Me.btnRenuntaAb.Size = New System.Drawing.Size(87, 23)
        Me.btnRenuntaAb.TabIndex = 14
        Me.btnRenuntaAb.Text = "Renunță"
        Me.btnRenuntaAb.UseVisualStyleBackColor = True
        '
        'btnSavAb
        '
        Me.btnSavAb.Location = New System.Drawing.Point(61, 213)
        Me.btnSavAb.Name = "btnSavAb"
        Me.btnSavAb.Size = New System.Drawing.Size(87, 23)
        Me.btnSavAb.TabIndex = 13
        Me.btnSavAb.Text = "Modifică"
        Me.btnSavAb.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 13)
        Me.Label7.TabIndex = 124
        Me.Label7.Text = "Contract"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(18, 6)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(44, 13)
        Me.Label27.TabIndex = 120
        Me.Label27.Text = "Furnizor"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(3, 174)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(59, 13)
        Me.Label43.TabIndex = 146
        Me.Label43.Text = "Ultima lună"
        '
        'DataGridView4
        '
        Me.DataGridView4.AllowUserToAddRows = False
        Me.DataGridView4.AllowUserToDeleteRows = False
        Me.DataGridView4.AllowUserToResizeRows = False
        Me.DataGridView4.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView4.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle975.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle975.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle975.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle975.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle975.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle975.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle975.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView4.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle975
        Me.DataGridView4.ColumnHeadersHeight = 20
        Me.DataGridView4.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView4.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.abcontract, Me.abluna_start, Me.abluna_stop, Me.abval})
        DataGridViewCellStyle976.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle976.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle976.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle976.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle976.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle976.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle976.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView4.DefaultCellStyle = DataGridViewCellStyle976
        Me.DataGridView4.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView4.GridColor = System.Drawing.Color.White
        Me.DataGridView4.Location = New System.Drawing.Point(6, 6)
        Me.DataGridView4.Name = "DataGridView4"
        Me.DataGridView4.ReadOnly = True
        DataGridViewCellStyle977.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle977.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle977.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle977.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle977.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle977.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle977.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView4.RowHeadersDefaultCellStyle = DataGridViewCellStyle977
        Me.DataGridView4.RowHeadersVisible = False
        Me.DataGridView4.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView4.ShowCellToolTips = False
        Me.DataGridView4.Size = New System.Drawing.Size(270, 130)
        Me.DataGridView4.TabIndex = 1
        Me.DataGridView4.TabStop = False
        '
        'abcontract
        '
        Me.abcontract.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.abcontract.HeaderText = "Contract"
        Me.abcontract.Name = "abcontract"
        Me.abcontract.ReadOnly = True
        '
        'abluna_start
        '
        Me.abluna_start.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.abluna_start.FillWeight = 50.0!
        Me.abluna_start.HeaderText = "Start"
        Me.abluna_start.Name = "abluna_start"
        Me.abluna_start.ReadOnly = True
        Me.abluna_start.Width = 50
        '
        'abluna_stop
        '
        Me.abluna_stop.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.abluna_stop.FillWeight = 50.0!
        Me.abluna_stop.HeaderText = "Stop"
        Me.abluna_stop.Name = "abluna_stop"
        Me.abluna_stop.ReadOnly = True
        Me.abluna_stop.Width = 50
        '
        'abval
        '
        Me.abval.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle978.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.abval.DefaultCellStyle = DataGridViewCellStyle978
        Me.abval.HeaderText = "Tarif"
        Me.abval.Name = "abval"
        Me.abval.ReadOnly = True
        Me.abval.Width = 60
        '
        'Dialog7
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(664, 406)
        Me.Controls.Add(Me.DotNetBarTabcontrol1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "Dialog7"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Modifică firma"
        Me.MenuVector.ResumeLayout(False)
        Me.MenuVars.ResumeLayout(False)
        Me.MenuAb.ResumeLayout(False)
        Me.MenuAc.ResumeLayout(False)
        Me.MenuFi.ResumeLayout(False)
        Me.DotNetBarTabcontrol1.ResumeLayout(False)
        Me.TabIdentificare.ResumeLayout(False)
        Me.TabIdentificare.PerformLayout()
        CType(Me.vfcert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfcp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfali, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfemaildecl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fnropfv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfcaen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfiban, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfres, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfrepfun, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfrep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vftel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfemail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfregcom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfadresa, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfcui, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fadresaspan.ResumeLayout(False)
        Me.TabVector.ResumeLayout(False)
        Me.TabVector.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.vvstart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vvobe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabVariabile.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.vvaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabFisiere.ResumeLayout(False)
        Me.TabFisiere.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.vfemailfi, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabActivitati.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        CType(Me.vcnume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.czi, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.vbnume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vbcontract, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vbfurnizor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bzi, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
