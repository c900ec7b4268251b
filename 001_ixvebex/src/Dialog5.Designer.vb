Partial Class Dialog5
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog5))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.loading = New System.Windows.Forms.PictureBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.MenuUser = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UserModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.UserSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAcs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnmodacc = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcsSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuHtm = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.HtmModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.HtmCopiaza = New System.Windows.Forms.ToolStripMenuItem()
        Me.HtmSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.tuser = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DotNetBarTabcontrol1 = New ixvebex.DotNetBarTabcontrol()
        Me.TabPage0 = New System.Windows.Forms.TabPage()
        Me.GroupSec = New System.Windows.Forms.GroupBox()
        Me.retres = New System.Windows.Forms.CheckBox()
        Me.pasvcui = New System.Windows.Forms.CheckBox()
        Me.connsec = New System.Windows.Forms.PictureBox()
        Me.Linkms = New System.Windows.Forms.LinkLabel()
        Me.connet = New System.Windows.Forms.TextBox()
        Me.GroupDB = New System.Windows.Forms.GroupBox()
        Me.btncleanup = New System.Windows.Forms.Button()
        Me.resetlastdump = New System.Windows.Forms.PictureBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.lastdump = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.perddump = New System.Windows.Forms.ComboBox()
        Me.btndbrestaurare = New System.Windows.Forms.Button()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.daysdump = New System.Windows.Forms.ComboBox()
        Me.btndbbackup = New System.Windows.Forms.Button()
        Me.folddump = New System.Windows.Forms.TextBox()
        Me.freesp = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.conncopy = New System.Windows.Forms.PictureBox()
        Me.conndefault = New System.Windows.Forms.PictureBox()
        Me.ierez = New System.Windows.Forms.Label()
        Me.btnconnverify = New System.Windows.Forms.Button()
        Me.connrez = New System.Windows.Forms.Label()
        Me.connstring = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnlog = New System.Windows.Forms.Button()
        Me.GroupManualEx = New System.Windows.Forms.GroupBox()
        Me.vtip = New System.Windows.Forms.ComboBox()
        Me.vvcifs = New System.Windows.Forms.PictureBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.vdtch = New System.Windows.Forms.CheckBox()
        Me.vdata = New System.Windows.Forms.DateTimePicker()
        Me.btnimportPDF = New System.Windows.Forms.Button()
        Me.vcifs = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.vstop = New System.Windows.Forms.ComboBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.vstart = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnexportPDF = New System.Windows.Forms.Button()
        Me.GroupImport = New System.Windows.Forms.GroupBox()
        Me.btnsfolder = New System.Windows.Forms.Button()
        Me.vsfolder = New System.Windows.Forms.PictureBox()
        Me.sfolderreset = New System.Windows.Forms.PictureBox()
        Me.sfolder = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.firez = New System.Windows.Forms.Label()
        Me.GroupPDF = New System.Windows.Forms.GroupBox()
        Me.btntfolder = New System.Windows.Forms.Button()
        Me.vtfolder = New System.Windows.Forms.PictureBox()
        Me.formattrdefault = New System.Windows.Forms.PictureBox()
        Me.fpantr = New System.Windows.Forms.Panel()
        Me.formtr = New System.Windows.Forms.RichTextBox()
        Me.tfolderreset = New System.Windows.Forms.PictureBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.formatfadefault = New System.Windows.Forms.PictureBox()
        Me.tfolder = New System.Windows.Forms.TextBox()
        Me.fpanfa = New System.Windows.Forms.Panel()
        Me.formfa = New System.Windows.Forms.RichTextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.formatrecpdefault = New System.Windows.Forms.PictureBox()
        Me.fpanrecp = New System.Windows.Forms.Panel()
        Me.formrecp = New System.Windows.Forms.RichTextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.formdshelp = New System.Windows.Forms.PictureBox()
        Me.formatspvfdefault = New System.Windows.Forms.PictureBox()
        Me.formatdecldefault = New System.Windows.Forms.PictureBox()
        Me.fpanspv = New System.Windows.Forms.Panel()
        Me.formspvf = New System.Windows.Forms.RichTextBox()
        Me.fpandecl = New System.Windows.Forms.Panel()
        Me.formdecl = New System.Windows.Forms.RichTextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.extpdfs = New System.Windows.Forms.CheckBox()
        Me.autoexpf = New System.Windows.Forms.CheckBox()
        Me.extxmls = New System.Windows.Forms.CheckBox()
        Me.extzips = New System.Windows.Forms.CheckBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.verif394 = New System.Windows.Forms.CheckBox()
        Me.etcumul = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.noeaprob = New System.Windows.Forms.CheckBox()
        Me.anyeamef = New System.Windows.Forms.CheckBox()
        Me.replamef = New System.Windows.Forms.CheckBox()
        Me.plnozero = New System.Windows.Forms.CheckBox()
        Me.fsrvprint = New System.Windows.Forms.CheckBox()
        Me.trexart = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.iofoldererr = New System.Windows.Forms.PictureBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.iofolder = New System.Windows.Forms.TextBox()
        Me.iofolderreset = New System.Windows.Forms.PictureBox()
        Me.efatest = New System.Windows.Forms.CheckBox()
        Me.fistrict = New System.Windows.Forms.CheckBox()
        Me.savedit = New System.Windows.Forms.CheckBox()
        Me.elimit = New System.Windows.Forms.NumericUpDown()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.plluna = New System.Windows.Forms.CheckBox()
        Me.fprinter = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.verifde = New System.Windows.Forms.CheckBox()
        Me.firecip = New System.Windows.Forms.CheckBox()
        Me.theprmm = New System.Windows.Forms.NumericUpDown()
        Me.delderr = New System.Windows.Forms.CheckBox()
        Me.lsngtva = New System.Windows.Forms.CheckBox()
        Me.vtvaeml = New System.Windows.Forms.CheckBox()
        Me.delayuz = New System.Windows.Forms.CheckBox()
        Me.thepr = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.htmnume = New System.Windows.Forms.ComboBox()
        Me.htmsubject = New System.Windows.Forms.TextBox()
        Me.htmmessage = New System.Windows.Forms.WebBrowser()
        Me.htmimp = New System.Windows.Forms.CheckBox()
        Me.btnhtmrevocare = New System.Windows.Forms.Button()
        Me.btnhtmsave = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.htmcat = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btnhtmadd = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ht_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.htnume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.htcat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupONRC = New System.Windows.Forms.GroupBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.fonrcuser = New System.Windows.Forms.TextBox()
        Me.fonrcpass = New System.Windows.Forms.TextBox()
        Me.onrcpweye = New System.Windows.Forms.Label()
        Me.btnadduser = New System.Windows.Forms.Button()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.usid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.usnume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TabUser = New System.Windows.Forms.TabControl()
        Me.TabUserGeneral = New System.Windows.Forms.TabPage()
        Me.vfemailnume = New System.Windows.Forms.PictureBox()
        Me.vfuserid = New System.Windows.Forms.PictureBox()
        Me.fuserid = New System.Windows.Forms.TextBox()
        Me.fimp = New System.Windows.Forms.CheckBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.femailnume = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TabUserEmail = New System.Windows.Forms.TabPage()
        Me.fauth = New System.Windows.Forms.CheckBox()
        Me.vfemailpass = New System.Windows.Forms.PictureBox()
        Me.vfimapport = New System.Windows.Forms.PictureBox()
        Me.vfsmtpport = New System.Windows.Forms.PictureBox()
        Me.vfimap = New System.Windows.Forms.PictureBox()
        Me.vfsmtp = New System.Windows.Forms.PictureBox()
        Me.vfadrsbcc = New System.Windows.Forms.PictureBox()
        Me.vfreplyto = New System.Windows.Forms.PictureBox()
        Me.vfemail = New System.Windows.Forms.PictureBox()
        Me.fetlimz = New System.Windows.Forms.NumericUpDown()
        Me.fetlimm = New System.Windows.Forms.NumericUpDown()
        Me.fetlimh = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.fsmtpport = New System.Windows.Forms.ComboBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.fsmtp = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.femailpass = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.fimap = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LinkDetalii = New System.Windows.Forms.LinkLabel()
        Me.fimapport = New System.Windows.Forms.ComboBox()
        Me.pweye = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.mailconn = New System.Windows.Forms.Label()
        Me.femail = New System.Windows.Forms.TextBox()
        Me.freplyto = New System.Windows.Forms.TextBox()
        Me.fadrsbcc = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.femailuser = New System.Windows.Forms.TextBox()
        Me.Linkppa = New System.Windows.Forms.LinkLabel()
        Me.TabUserSMS = New System.Windows.Forms.TabPage()
        Me.vfsmssender = New System.Windows.Forms.PictureBox()
        Me.fsmspass = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.fsmsgw = New System.Windows.Forms.ComboBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.fsmssender = New System.Windows.Forms.TextBox()
        Me.smspweye = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.fsmsuser = New System.Windows.Forms.TextBox()
        Me.TabAcces = New System.Windows.Forms.TabPage()
        Me.fvre = New System.Windows.Forms.CheckBox()
        Me.fvmf = New System.Windows.Forms.CheckBox()
        Me.sskey = New System.Windows.Forms.PictureBox()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.DataGridView3 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.nume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cif = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fvdh = New System.Windows.Forms.CheckBox()
        Me.fvde = New System.Windows.Forms.CheckBox()
        Me.fvfa = New System.Windows.Forms.CheckBox()
        Me.fvup = New System.Windows.Forms.CheckBox()
        Me.fvtr = New System.Windows.Forms.CheckBox()
        Me.fvcf = New System.Windows.Forms.CheckBox()
        Me.fvsp = New System.Windows.Forms.CheckBox()
        Me.fvet = New System.Windows.Forms.CheckBox()
        Me.fvac = New System.Windows.Forms.CheckBox()
        Me.fvem = New System.Windows.Forms.CheckBox()
        Me.btnrevocareuser = New System.Windows.Forms.Button()
        Me.btnsaveuser = New System.Windows.Forms.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btndefacc = New System.Windows.Forms.Button()
        Me.extcopy = New System.Windows.Forms.PictureBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.accemodel = New System.Windows.Forms.ComboBox()
        Me.btnmodopen = New System.Windows.Forms.PictureBox()
        Me.accnume = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.accsignkey = New System.Windows.Forms.ComboBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.accsumcrt = New System.Windows.Forms.ComboBox()
        Me.acctip = New System.Windows.Forms.ComboBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.acccifcrt = New System.Windows.Forms.ComboBox()
        Me.btnrevocareacc = New System.Windows.Forms.Button()
        Me.btnsaveacc = New System.Windows.Forms.Button()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.accsigpz = New System.Windows.Forms.Label()
        Me.accanvas = New System.Windows.Forms.Label()
        Me.btnaddacc = New System.Windows.Forms.Button()
        Me.DataGridView4 = New System.Windows.Forms.DataGridView()
        Me.ackey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acnume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acsign = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acemail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuUser.SuspendLayout()
        Me.MenuAcs.SuspendLayout()
        Me.MenuHtm.SuspendLayout()
        Me.DotNetBarTabcontrol1.SuspendLayout()
        Me.TabPage0.SuspendLayout()
        Me.GroupSec.SuspendLayout()
        CType(Me.connsec, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupDB.SuspendLayout()
        CType(Me.resetlastdump, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.conncopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.conndefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.GroupManualEx.SuspendLayout()
        CType(Me.vvcifs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupImport.SuspendLayout()
        CType(Me.vsfolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sfolderreset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupPDF.SuspendLayout()
        CType(Me.vtfolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.formattrdefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fpantr.SuspendLayout()
        CType(Me.tfolderreset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.formatfadefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fpanfa.SuspendLayout()
        CType(Me.formatrecpdefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fpanrecp.SuspendLayout()
        CType(Me.formdshelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.formatspvfdefault, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.formatdecldefault, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fpanspv.SuspendLayout()
        Me.fpandecl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.iofoldererr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iofolderreset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.elimit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.theprmm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.GroupONRC.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabUser.SuspendLayout()
        Me.TabUserGeneral.SuspendLayout()
        CType(Me.vfemailnume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfuserid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabUserEmail.SuspendLayout()
        CType(Me.vfemailpass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfimapport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfsmtpport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfimap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfsmtp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfadrsbcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfreplyto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfemail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fetlimz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fetlimm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fetlimh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabUserSMS.SuspendLayout()
        CType(Me.vfsmssender, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabAcces.SuspendLayout()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.extcopy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        CType(Me.btnmodopen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'loading
        '
        Me.loading.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.loading.Image = CType(resources.GetObject("loading.Image"), System.Drawing.Image)
        Me.loading.Location = New System.Drawing.Point(679, 340)
        Me.loading.Name = "loading"
        Me.loading.Size = New System.Drawing.Size(16, 16)
        Me.loading.TabIndex = 70
        Me.loading.TabStop = False
        Me.loading.Visible = False
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.SystemColors.Control
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label16.Location = New System.Drawing.Point(0, 335)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(704, 26)
        Me.Label16.TabIndex = 73
        '
        'MenuUser
        '
        Me.MenuUser.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UserModifica, Me.UserSterge})
        Me.MenuUser.Name = "MenuFirma"
        Me.MenuUser.Size = New System.Drawing.Size(122, 48)
        '
        'UserModifica
        '
        Me.UserModifica.Image = My.Resources.Resources.wrench
        Me.UserModifica.Name = "UserModifica"
        Me.UserModifica.Size = New System.Drawing.Size(121, 22)
        Me.UserModifica.Text = "Modifică"
        '
        'UserSterge
        '
        Me.UserSterge.Image = My.Resources.Resources.cross
        Me.UserSterge.Name = "UserSterge"
        Me.UserSterge.Size = New System.Drawing.Size(121, 22)
        Me.UserSterge.Text = "Șterge"
        '
        'MenuAcs
        '
        Me.MenuAcs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnmodacc, Me.AcsSterge})
        Me.MenuAcs.Name = "MenuFirma"
        Me.MenuAcs.Size = New System.Drawing.Size(122, 48)
        '
        'btnmodacc
        '
        Me.btnmodacc.Image = My.Resources.Resources.wrench
        Me.btnmodacc.Name = "btnmodacc"
        Me.btnmodacc.Size = New System.Drawing.Size(121, 22)
        Me.btnmodacc.Text = "Modifică"
        '
        'AcsSterge
        '
        Me.AcsSterge.Image = My.Resources.Resources.cross
        Me.AcsSterge.Name = "AcsSterge"
        Me.AcsSterge.Size = New System.Drawing.Size(121, 22)
        Me.AcsSterge.Text = "Șterge"
        '
        'MenuHtm
        '
        Me.MenuHtm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HtmModifica, Me.HtmCopiaza, Me.HtmSterge})
        Me.MenuHtm.Name = "MenuFirma"
        Me.MenuHtm.Size = New System.Drawing.Size(122, 70)
        '
        'HtmModifica
        '
        Me.HtmModifica.Image = My.Resources.Resources.wrench
        Me.HtmModifica.Name = "HtmModifica"
        Me.HtmModifica.Size = New System.Drawing.Size(121, 22)
        Me.HtmModifica.Text = "Modifică"
        '
        'HtmCopiaza
        '
        Me.HtmCopiaza.Image = My.Resources.Resources.copy
        Me.HtmCopiaza.Name = "HtmCopiaza"
        Me.HtmCopiaza.Size = New System.Drawing.Size(121, 22)
        Me.HtmCopiaza.Text = "Copiază"
        '
        'HtmSterge
        '
        Me.HtmSterge.Image = My.Resources.Resources.cross
        Me.HtmSterge.Name = "HtmSterge"
        Me.HtmSterge.Size = New System.Drawing.Size(121, 22)
        Me.HtmSterge.Text = "Șterge"
        '
        'tuser
        '
        Me.tuser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tuser.Location = New System.Drawing.Point(6, 339)
        Me.tuser.Name = "tuser"
        Me.tuser.Size = New System.Drawing.Size(225, 19)
        Me.tuser.TabIndex = 74
        Me.tuser.Text = "."
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'DotNetBarTabcontrol1
        '
        Me.DotNetBarTabcontrol1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage0)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage5)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage1)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage2)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage3)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage4)
        Me.DotNetBarTabcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DotNetBarTabcontrol1.ItemSize = New System.Drawing.Size(44, 76)
        Me.DotNetBarTabcontrol1.Location = New System.Drawing.Point(0, 0)
        Me.DotNetBarTabcontrol1.Multiline = True
        Me.DotNetBarTabcontrol1.Name = "DotNetBarTabcontrol1"
        Me.DotNetBarTabcontrol1.SelectedIndex = 0
        Me.DotNetBarTabcontrol1.Size = New System.Drawing.Size(704, 335)
        Me.DotNetBarTabcontrol1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.DotNetBarTabcontrol1.TabIndex = 72
        '
        'TabPage0
        '
        Me.TabPage0.BackColor = System.Drawing.Color.White
        Me.TabPage0.Controls.Add(Me.GroupSec)
        Me.TabPage0.Controls.Add(Me.connsec)
        Me.TabPage0.Controls.Add(Me.Linkms)
        Me.TabPage0.Controls.Add(Me.connet)
        Me.TabPage0.Controls.Add(Me.GroupDB)
        Me.TabPage0.Controls.Add(Me.Label2)
        Me.TabPage0.Controls.Add(Me.conncopy)
        Me.TabPage0.Controls.Add(Me.conndefault)
        Me.TabPage0.Controls.Add(Me.ierez)
        Me.TabPage0.Controls.Add(Me.btnconnverify)
        Me.TabPage0.Controls.Add(Me.connrez)
        Me.TabPage0.Controls.Add(Me.connstring)
        Me.TabPage0.Controls.Add(Me.Label1)
        Me.TabPage0.Location = New System.Drawing.Point(80, 0)
        Me.TabPage0.Name = "TabPage0"
        Me.TabPage0.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage0.Size = New System.Drawing.Size(624, 335)
        Me.TabPage0.TabIndex = 3
        Me.TabPage0.Text = "Bază date"
        '
        'GroupSec
        '
        Me.GroupSec.Controls.Add(Me.retres)
        Me.GroupSec.Controls.Add(Me.pasvcui)
        Me.GroupSec.Location = New System.Drawing.Point(6, 78)
        Me.GroupSec.Name = "GroupSec"
        Me.GroupSec.Size = New System.Drawing.Size(425, 52)
        Me.GroupSec.TabIndex = 137
        Me.GroupSec.TabStop = False
        Me.GroupSec.Text = "Control"
        '
        'retres
        '
        Me.retres.AutoSize = True
        Me.retres.Location = New System.Drawing.Point(7, 22)
        Me.retres.Name = "retres"
        Me.retres.Size = New System.Drawing.Size(125, 17)
        Me.retres.TabIndex = 7
        Me.retres.Text = "Acces limitat în rețea"
        Me.retres.UseVisualStyleBackColor = True
        '
        'pasvcui
        '
        Me.pasvcui.AutoSize = True
        Me.pasvcui.Location = New System.Drawing.Point(138, 22)
        Me.pasvcui.Name = "pasvcui"
        Me.pasvcui.Size = New System.Drawing.Size(151, 17)
        Me.pasvcui.TabIndex = 6
        Me.pasvcui.Text = "Acces limitat în Mod Pasiv"
        Me.pasvcui.UseVisualStyleBackColor = True
        '
        'connsec
        '
        Me.connsec.Location = New System.Drawing.Point(129, 11)
        Me.connsec.Name = "connsec"
        Me.connsec.Size = New System.Drawing.Size(16, 16)
        Me.connsec.TabIndex = 136
        Me.connsec.TabStop = False
        '
        'Linkms
        '
        Me.Linkms.AutoSize = True
        Me.Linkms.Location = New System.Drawing.Point(329, 32)
        Me.Linkms.Name = "Linkms"
        Me.Linkms.Size = New System.Drawing.Size(91, 13)
        Me.Linkms.TabIndex = 3
        Me.Linkms.TabStop = True
        Me.Linkms.Text = "Procedură pornire"
        Me.Linkms.Visible = False
        '
        'connet
        '
        Me.connet.Location = New System.Drawing.Point(162, 52)
        Me.connet.Name = "connet"
        Me.connet.ReadOnly = True
        Me.connet.Size = New System.Drawing.Size(320, 20)
        Me.connet.TabIndex = 4
        Me.connet.WordWrap = False
        '
        'GroupDB
        '
        Me.GroupDB.Controls.Add(Me.btncleanup)
        Me.GroupDB.Controls.Add(Me.resetlastdump)
        Me.GroupDB.Controls.Add(Me.Label51)
        Me.GroupDB.Controls.Add(Me.Label47)
        Me.GroupDB.Controls.Add(Me.lastdump)
        Me.GroupDB.Controls.Add(Me.Label28)
        Me.GroupDB.Controls.Add(Me.perddump)
        Me.GroupDB.Controls.Add(Me.btndbrestaurare)
        Me.GroupDB.Controls.Add(Me.Label49)
        Me.GroupDB.Controls.Add(Me.daysdump)
        Me.GroupDB.Controls.Add(Me.btndbbackup)
        Me.GroupDB.Controls.Add(Me.folddump)
        Me.GroupDB.Controls.Add(Me.freesp)
        Me.GroupDB.Location = New System.Drawing.Point(6, 136)
        Me.GroupDB.Name = "GroupDB"
        Me.GroupDB.Size = New System.Drawing.Size(425, 193)
        Me.GroupDB.TabIndex = 7
        Me.GroupDB.TabStop = False
        Me.GroupDB.Text = "Backup"
        '
        'btncleanup
        '
        Me.btncleanup.Location = New System.Drawing.Point(69, 156)
        Me.btncleanup.Name = "btncleanup"
        Me.btncleanup.Size = New System.Drawing.Size(119, 23)
        Me.btncleanup.TabIndex = 11
        Me.btncleanup.Text = "Cleanup"
        Me.btncleanup.UseVisualStyleBackColor = True
        '
        'resetlastdump
        '
        Me.resetlastdump.Image = My.Resources.Resources.cross
        Me.resetlastdump.Location = New System.Drawing.Point(158, 87)
        Me.resetlastdump.Name = "resetlastdump"
        Me.resetlastdump.Size = New System.Drawing.Size(16, 16)
        Me.resetlastdump.TabIndex = 137
        Me.resetlastdump.TabStop = False
        Me.resetlastdump.Visible = False
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(6, 88)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(38, 13)
        Me.Label51.TabIndex = 171
        Me.Label51.Text = "Ultimul"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(6, 64)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(42, 13)
        Me.Label47.TabIndex = 170
        Me.Label47.Text = "Locație"
        '
        'lastdump
        '
        Me.lastdump.AutoSize = True
        Me.lastdump.Location = New System.Drawing.Point(66, 88)
        Me.lastdump.Name = "lastdump"
        Me.lastdump.Size = New System.Drawing.Size(91, 13)
        Me.lastdump.TabIndex = 8
        Me.lastdump.Text = "01.01.0001 00:00"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(6, 21)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(55, 13)
        Me.Label28.TabIndex = 169
        Me.Label28.Text = "Frecvență"
        '
        'perddump
        '
        Me.perddump.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.perddump.FormattingEnabled = True
        Me.perddump.Items.AddRange(New Object() {"Manual", "Luni", "Marți", "Miercuri", "Joi", "Vineri", "Sâmbătă", "Duminică", "Zilnic"})
        Me.perddump.Location = New System.Drawing.Point(69, 18)
        Me.perddump.Name = "perddump"
        Me.perddump.Size = New System.Drawing.Size(119, 21)
        Me.perddump.TabIndex = 6
        '
        'btndbrestaurare
        '
        Me.btndbrestaurare.Location = New System.Drawing.Point(69, 127)
        Me.btndbrestaurare.Name = "btndbrestaurare"
        Me.btndbrestaurare.Size = New System.Drawing.Size(119, 23)
        Me.btndbrestaurare.TabIndex = 10
        Me.btndbrestaurare.Text = "Restaurare"
        Me.btndbrestaurare.UseVisualStyleBackColor = True
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(6, 43)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(54, 13)
        Me.Label49.TabIndex = 13
        Me.Label49.Text = "Păstrează"
        '
        'daysdump
        '
        Me.daysdump.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.daysdump.FormattingEnabled = True
        Me.daysdump.Items.AddRange(New Object() {"toate backup-urile", "ultima zi", "ultimele 10 zile", "ultimele 30 zile", "ultimele 90 zile"})
        Me.daysdump.Location = New System.Drawing.Point(69, 40)
        Me.daysdump.Name = "daysdump"
        Me.daysdump.Size = New System.Drawing.Size(119, 21)
        Me.daysdump.TabIndex = 7
        '
        'btndbbackup
        '
        Me.btndbbackup.Location = New System.Drawing.Point(69, 105)
        Me.btndbbackup.Name = "btndbbackup"
        Me.btndbbackup.Size = New System.Drawing.Size(119, 23)
        Me.btndbbackup.TabIndex = 9
        Me.btndbbackup.Text = "Backup"
        Me.btndbbackup.UseVisualStyleBackColor = True
        '
        'folddump
        '
        Me.folddump.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.folddump.Location = New System.Drawing.Point(69, 62)
        Me.folddump.Name = "folddump"
        Me.folddump.ReadOnly = True
        Me.folddump.Size = New System.Drawing.Size(209, 18)
        Me.folddump.TabIndex = 8
        '
        'freesp
        '
        Me.freesp.Location = New System.Drawing.Point(284, 64)
        Me.freesp.Name = "freesp"
        Me.freesp.Size = New System.Drawing.Size(129, 13)
        Me.freesp.TabIndex = 10
        Me.freesp.Text = "-"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 12)
        Me.Label2.TabIndex = 134
        Me.Label2.Text = "Conectare prin rețea la acest PC:"
        Me.Label2.Visible = False
        '
        'conncopy
        '
        Me.conncopy.Image = My.Resources.Resources.copy
        Me.conncopy.Location = New System.Drawing.Point(483, 53)
        Me.conncopy.Name = "conncopy"
        Me.conncopy.Size = New System.Drawing.Size(16, 16)
        Me.conncopy.TabIndex = 133
        Me.conncopy.TabStop = False
        Me.conncopy.Visible = False
        '
        'conndefault
        '
        Me.conndefault.Image = My.Resources.Resources.refresh
        Me.conndefault.Location = New System.Drawing.Point(146, 11)
        Me.conndefault.Name = "conndefault"
        Me.conndefault.Size = New System.Drawing.Size(16, 16)
        Me.conndefault.TabIndex = 85
        Me.conndefault.TabStop = False
        '
        'ierez
        '
        Me.ierez.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ierez.Location = New System.Drawing.Point(440, 83)
        Me.ierez.Name = "ierez"
        Me.ierez.Size = New System.Drawing.Size(181, 246)
        Me.ierez.TabIndex = 29
        Me.ierez.Text = "..."
        '
        'btnconnverify
        '
        Me.btnconnverify.Image = My.Resources.Resources.tick
        Me.btnconnverify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnconnverify.Location = New System.Drawing.Point(487, 6)
        Me.btnconnverify.Name = "btnconnverify"
        Me.btnconnverify.Size = New System.Drawing.Size(80, 24)
        Me.btnconnverify.TabIndex = 2
        Me.btnconnverify.Text = "       Verifică"
        Me.btnconnverify.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnconnverify.UseVisualStyleBackColor = True
        '
        'connrez
        '
        Me.connrez.Location = New System.Drawing.Point(159, 32)
        Me.connrez.Name = "connrez"
        Me.connrez.Size = New System.Drawing.Size(460, 17)
        Me.connrez.TabIndex = 25
        Me.connrez.Text = "..."
        '
        'connstring
        '
        Me.connstring.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.connstring.Location = New System.Drawing.Point(162, 7)
        Me.connstring.Name = "connstring"
        Me.connstring.Size = New System.Drawing.Size(320, 22)
        Me.connstring.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(125, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Conexiune MongoDB"
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.White
        Me.TabPage5.Controls.Add(Me.btnlog)
        Me.TabPage5.Controls.Add(Me.GroupManualEx)
        Me.TabPage5.Controls.Add(Me.GroupImport)
        Me.TabPage5.Controls.Add(Me.firez)
        Me.TabPage5.Controls.Add(Me.GroupPDF)
        Me.TabPage5.Location = New System.Drawing.Point(80, 0)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(624, 335)
        Me.TabPage5.TabIndex = 6
        Me.TabPage5.Text = "Fișiere"
        '
        'btnlog
        '
        Me.btnlog.Location = New System.Drawing.Point(6, 306)
        Me.btnlog.Name = "btnlog"
        Me.btnlog.Size = New System.Drawing.Size(134, 23)
        Me.btnlog.TabIndex = 4
        Me.btnlog.Text = "Jurnal procesare fișiere"
        Me.btnlog.UseVisualStyleBackColor = True
        '
        'GroupManualEx
        '
        Me.GroupManualEx.Controls.Add(Me.vtip)
        Me.GroupManualEx.Controls.Add(Me.vvcifs)
        Me.GroupManualEx.Controls.Add(Me.Label35)
        Me.GroupManualEx.Controls.Add(Me.vdtch)
        Me.GroupManualEx.Controls.Add(Me.vdata)
        Me.GroupManualEx.Controls.Add(Me.btnimportPDF)
        Me.GroupManualEx.Controls.Add(Me.vcifs)
        Me.GroupManualEx.Controls.Add(Me.Label4)
        Me.GroupManualEx.Controls.Add(Me.vstop)
        Me.GroupManualEx.Controls.Add(Me.Label36)
        Me.GroupManualEx.Controls.Add(Me.vstart)
        Me.GroupManualEx.Controls.Add(Me.Label15)
        Me.GroupManualEx.Controls.Add(Me.Label5)
        Me.GroupManualEx.Controls.Add(Me.btnexportPDF)
        Me.GroupManualEx.Location = New System.Drawing.Point(6, 202)
        Me.GroupManualEx.Name = "GroupManualEx"
        Me.GroupManualEx.Size = New System.Drawing.Size(425, 101)
        Me.GroupManualEx.TabIndex = 3
        Me.GroupManualEx.TabStop = False
        Me.GroupManualEx.Text = "Import / Export manual"
        '
        'vtip
        '
        Me.vtip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vtip.FormattingEnabled = True
        Me.vtip.Items.AddRange(New Object() {"Toate", "Numai declarații", "Numai SPV", "Numai facturi", "Numai transporturi"})
        Me.vtip.Location = New System.Drawing.Point(38, 30)
        Me.vtip.Name = "vtip"
        Me.vtip.Size = New System.Drawing.Size(114, 21)
        Me.vtip.TabIndex = 1
        '
        'vvcifs
        '
        Me.vvcifs.Image = My.Resources.Resources.at
        Me.vvcifs.Location = New System.Drawing.Point(404, 54)
        Me.vvcifs.Name = "vvcifs"
        Me.vvcifs.Size = New System.Drawing.Size(16, 16)
        Me.vvcifs.TabIndex = 176
        Me.vvcifs.TabStop = False
        Me.vvcifs.Tag = "Coduri fiscale separate prin virgulă"
        Me.vvcifs.Visible = False
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(158, 16)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(109, 13)
        Me.Label35.TabIndex = 144
        Me.Label35.Text = "Perioadă de raportare"
        '
        'vdtch
        '
        Me.vdtch.AutoSize = True
        Me.vdtch.Location = New System.Drawing.Point(314, 34)
        Me.vdtch.Name = "vdtch"
        Me.vdtch.Size = New System.Drawing.Size(15, 14)
        Me.vdtch.TabIndex = 4
        Me.vdtch.UseVisualStyleBackColor = True
        '
        'vdata
        '
        Me.vdata.CustomFormat = "dd.MM.yyyy"
        Me.vdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.vdata.Location = New System.Drawing.Point(329, 31)
        Me.vdata.MinDate = New Date(2011, 1, 1, 0, 0, 0, 0)
        Me.vdata.Name = "vdata"
        Me.vdata.Size = New System.Drawing.Size(91, 20)
        Me.vdata.TabIndex = 5
        Me.vdata.Value = New Date(2020, 1, 1, 0, 0, 0, 0)
        Me.vdata.Visible = False
        '
        'btnimportPDF
        '
        Me.btnimportPDF.Location = New System.Drawing.Point(68, 72)
        Me.btnimportPDF.Name = "btnimportPDF"
        Me.btnimportPDF.Size = New System.Drawing.Size(134, 23)
        Me.btnimportPDF.TabIndex = 7
        Me.btnimportPDF.Text = "Import manual fișiere"
        Me.btnimportPDF.UseVisualStyleBackColor = True
        '
        'vcifs
        '
        Me.vcifs.Font = New System.Drawing.Font("Consolas", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.vcifs.Location = New System.Drawing.Point(67, 52)
        Me.vcifs.Name = "vcifs"
        Me.vcifs.Size = New System.Drawing.Size(336, 18)
        Me.vcifs.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(39, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 143
        Me.Label4.Text = "Categorie documente"
        '
        'vstop
        '
        Me.vstop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vstop.FormattingEnabled = True
        Me.vstop.Location = New System.Drawing.Point(237, 30)
        Me.vstop.Name = "vstop"
        Me.vstop.Size = New System.Drawing.Size(70, 21)
        Me.vstop.TabIndex = 3
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(302, 16)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(122, 13)
        Me.Label36.TabIndex = 141
        Me.Label36.Text = "Data recipisă / doc.SPV"
        '
        'vstart
        '
        Me.vstart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.vstart.FormattingEnabled = True
        Me.vstart.Location = New System.Drawing.Point(159, 30)
        Me.vstart.Name = "vstart"
        Me.vstart.Size = New System.Drawing.Size(70, 21)
        Me.vstart.TabIndex = 2
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(23, 55)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(43, 13)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = "CIF(-uri)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(229, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(10, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "-"
        '
        'btnexportPDF
        '
        Me.btnexportPDF.Location = New System.Drawing.Point(201, 72)
        Me.btnexportPDF.Name = "btnexportPDF"
        Me.btnexportPDF.Size = New System.Drawing.Size(134, 23)
        Me.btnexportPDF.TabIndex = 8
        Me.btnexportPDF.Text = "Export manual fișiere"
        Me.btnexportPDF.UseVisualStyleBackColor = True
        '
        'GroupImport
        '
        Me.GroupImport.Controls.Add(Me.btnsfolder)
        Me.GroupImport.Controls.Add(Me.vsfolder)
        Me.GroupImport.Controls.Add(Me.sfolderreset)
        Me.GroupImport.Controls.Add(Me.sfolder)
        Me.GroupImport.Controls.Add(Me.Label23)
        Me.GroupImport.Location = New System.Drawing.Point(6, 6)
        Me.GroupImport.Name = "GroupImport"
        Me.GroupImport.Size = New System.Drawing.Size(425, 46)
        Me.GroupImport.TabIndex = 1
        Me.GroupImport.TabStop = False
        Me.GroupImport.Text = "Import"
        '
        'btnsfolder
        '
        Me.btnsfolder.Location = New System.Drawing.Point(376, 18)
        Me.btnsfolder.Name = "btnsfolder"
        Me.btnsfolder.Size = New System.Drawing.Size(44, 20)
        Me.btnsfolder.TabIndex = 2
        Me.btnsfolder.Text = "Folder"
        Me.btnsfolder.UseVisualStyleBackColor = True
        '
        'vsfolder
        '
        Me.vsfolder.Image = My.Resources.Resources.at
        Me.vsfolder.Location = New System.Drawing.Point(359, 20)
        Me.vsfolder.Name = "vsfolder"
        Me.vsfolder.Size = New System.Drawing.Size(16, 16)
        Me.vsfolder.TabIndex = 169
        Me.vsfolder.TabStop = False
        Me.vsfolder.Visible = False
        '
        'sfolderreset
        '
        Me.sfolderreset.Image = My.Resources.Resources.refresh
        Me.sfolderreset.Location = New System.Drawing.Point(51, 20)
        Me.sfolderreset.Name = "sfolderreset"
        Me.sfolderreset.Size = New System.Drawing.Size(16, 16)
        Me.sfolderreset.TabIndex = 166
        Me.sfolderreset.TabStop = False
        '
        'sfolder
        '
        Me.sfolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.sfolder.Location = New System.Drawing.Point(67, 19)
        Me.sfolder.Name = "sfolder"
        Me.sfolder.Size = New System.Drawing.Size(291, 18)
        Me.sfolder.TabIndex = 1
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(5, 20)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(48, 13)
        Me.Label23.TabIndex = 165
        Me.Label23.Text = "Preia din"
        '
        'firez
        '
        Me.firez.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.firez.Location = New System.Drawing.Point(440, 12)
        Me.firez.Name = "firez"
        Me.firez.Size = New System.Drawing.Size(181, 317)
        Me.firez.TabIndex = 30
        Me.firez.Text = "..."
        '
        'GroupPDF
        '
        Me.GroupPDF.Controls.Add(Me.btntfolder)
        Me.GroupPDF.Controls.Add(Me.vtfolder)
        Me.GroupPDF.Controls.Add(Me.formattrdefault)
        Me.GroupPDF.Controls.Add(Me.fpantr)
        Me.GroupPDF.Controls.Add(Me.tfolderreset)
        Me.GroupPDF.Controls.Add(Me.Label13)
        Me.GroupPDF.Controls.Add(Me.formatfadefault)
        Me.GroupPDF.Controls.Add(Me.tfolder)
        Me.GroupPDF.Controls.Add(Me.fpanfa)
        Me.GroupPDF.Controls.Add(Me.Label38)
        Me.GroupPDF.Controls.Add(Me.Label48)
        Me.GroupPDF.Controls.Add(Me.formatrecpdefault)
        Me.GroupPDF.Controls.Add(Me.fpanrecp)
        Me.GroupPDF.Controls.Add(Me.Label37)
        Me.GroupPDF.Controls.Add(Me.formdshelp)
        Me.GroupPDF.Controls.Add(Me.formatspvfdefault)
        Me.GroupPDF.Controls.Add(Me.formatdecldefault)
        Me.GroupPDF.Controls.Add(Me.fpanspv)
        Me.GroupPDF.Controls.Add(Me.fpandecl)
        Me.GroupPDF.Controls.Add(Me.Label34)
        Me.GroupPDF.Controls.Add(Me.Label33)
        Me.GroupPDF.Controls.Add(Me.extpdfs)
        Me.GroupPDF.Controls.Add(Me.autoexpf)
        Me.GroupPDF.Controls.Add(Me.extxmls)
        Me.GroupPDF.Controls.Add(Me.extzips)
        Me.GroupPDF.Location = New System.Drawing.Point(6, 58)
        Me.GroupPDF.Name = "GroupPDF"
        Me.GroupPDF.Size = New System.Drawing.Size(425, 138)
        Me.GroupPDF.TabIndex = 2
        Me.GroupPDF.TabStop = False
        Me.GroupPDF.Text = "Export"
        '
        'btntfolder
        '
        Me.btntfolder.Location = New System.Drawing.Point(376, 110)
        Me.btntfolder.Name = "btntfolder"
        Me.btntfolder.Size = New System.Drawing.Size(44, 20)
        Me.btntfolder.TabIndex = 171
        Me.btntfolder.Text = "Folder"
        Me.btntfolder.UseVisualStyleBackColor = True
        '
        'vtfolder
        '
        Me.vtfolder.Image = My.Resources.Resources.at
        Me.vtfolder.Location = New System.Drawing.Point(359, 112)
        Me.vtfolder.Name = "vtfolder"
        Me.vtfolder.Size = New System.Drawing.Size(16, 16)
        Me.vtfolder.TabIndex = 170
        Me.vtfolder.TabStop = False
        Me.vtfolder.Tag = "Folder inexistent / fără permisiuni de scriere"
        Me.vtfolder.Visible = False
        '
        'formattrdefault
        '
        Me.formattrdefault.Image = My.Resources.Resources.refresh
        Me.formattrdefault.Location = New System.Drawing.Point(51, 93)
        Me.formattrdefault.Name = "formattrdefault"
        Me.formattrdefault.Size = New System.Drawing.Size(16, 16)
        Me.formattrdefault.TabIndex = 154
        Me.formattrdefault.TabStop = False
        '
        'fpantr
        '
        Me.fpantr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fpantr.Controls.Add(Me.formtr)
        Me.fpantr.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fpantr.Location = New System.Drawing.Point(67, 93)
        Me.fpantr.Name = "fpantr"
        Me.fpantr.Size = New System.Drawing.Size(353, 16)
        Me.fpantr.TabIndex = 9
        '
        'formtr
        '
        Me.formtr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.formtr.DetectUrls = False
        Me.formtr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.formtr.Location = New System.Drawing.Point(0, 0)
        Me.formtr.Multiline = False
        Me.formtr.Name = "formtr"
        Me.formtr.Size = New System.Drawing.Size(351, 14)
        Me.formtr.TabIndex = 19
        Me.formtr.Text = ""
        '
        'tfolderreset
        '
        Me.tfolderreset.Image = My.Resources.Resources.refresh
        Me.tfolderreset.Location = New System.Drawing.Point(51, 112)
        Me.tfolderreset.Name = "tfolderreset"
        Me.tfolderreset.Size = New System.Drawing.Size(16, 16)
        Me.tfolderreset.TabIndex = 168
        Me.tfolderreset.TabStop = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(3, 94)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(52, 13)
        Me.Label13.TabIndex = 153
        Me.Label13.Text = "Transport"
        '
        'formatfadefault
        '
        Me.formatfadefault.Image = My.Resources.Resources.refresh
        Me.formatfadefault.Location = New System.Drawing.Point(51, 76)
        Me.formatfadefault.Name = "formatfadefault"
        Me.formatfadefault.Size = New System.Drawing.Size(16, 16)
        Me.formatfadefault.TabIndex = 151
        Me.formatfadefault.TabStop = False
        '
        'tfolder
        '
        Me.tfolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tfolder.Location = New System.Drawing.Point(67, 111)
        Me.tfolder.Name = "tfolder"
        Me.tfolder.ReadOnly = True
        Me.tfolder.Size = New System.Drawing.Size(291, 18)
        Me.tfolder.TabIndex = 10
        '
        'fpanfa
        '
        Me.fpanfa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fpanfa.Controls.Add(Me.formfa)
        Me.fpanfa.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fpanfa.Location = New System.Drawing.Point(67, 76)
        Me.fpanfa.Name = "fpanfa"
        Me.fpanfa.Size = New System.Drawing.Size(353, 16)
        Me.fpanfa.TabIndex = 8
        '
        'formfa
        '
        Me.formfa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.formfa.DetectUrls = False
        Me.formfa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.formfa.Location = New System.Drawing.Point(0, 0)
        Me.formfa.Multiline = False
        Me.formfa.Name = "formfa"
        Me.formfa.Size = New System.Drawing.Size(351, 14)
        Me.formfa.TabIndex = 18
        Me.formfa.Text = ""
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(3, 112)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(51, 13)
        Me.Label38.TabIndex = 167
        Me.Label38.Text = "Rapoarte"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(15, 77)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(39, 13)
        Me.Label48.TabIndex = 150
        Me.Label48.Text = "Facturi"
        '
        'formatrecpdefault
        '
        Me.formatrecpdefault.Image = My.Resources.Resources.refresh
        Me.formatrecpdefault.Location = New System.Drawing.Point(51, 42)
        Me.formatrecpdefault.Name = "formatrecpdefault"
        Me.formatrecpdefault.Size = New System.Drawing.Size(16, 16)
        Me.formatrecpdefault.TabIndex = 147
        Me.formatrecpdefault.TabStop = False
        '
        'fpanrecp
        '
        Me.fpanrecp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fpanrecp.Controls.Add(Me.formrecp)
        Me.fpanrecp.Location = New System.Drawing.Point(67, 42)
        Me.fpanrecp.Name = "fpanrecp"
        Me.fpanrecp.Size = New System.Drawing.Size(353, 16)
        Me.fpanrecp.TabIndex = 6
        '
        'formrecp
        '
        Me.formrecp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.formrecp.DetectUrls = False
        Me.formrecp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.formrecp.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.formrecp.Location = New System.Drawing.Point(0, 0)
        Me.formrecp.Multiline = False
        Me.formrecp.Name = "formrecp"
        Me.formrecp.Size = New System.Drawing.Size(351, 14)
        Me.formrecp.TabIndex = 16
        Me.formrecp.Text = ""
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(4, 44)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(48, 13)
        Me.Label37.TabIndex = 146
        Me.Label37.Text = "Recipise"
        '
        'formdshelp
        '
        Me.formdshelp.Image = My.Resources.Resources.help
        Me.formdshelp.Location = New System.Drawing.Point(6, 58)
        Me.formdshelp.Name = "formdshelp"
        Me.formdshelp.Size = New System.Drawing.Size(16, 16)
        Me.formdshelp.TabIndex = 137
        Me.formdshelp.TabStop = False
        '
        'formatspvfdefault
        '
        Me.formatspvfdefault.Image = My.Resources.Resources.refresh
        Me.formatspvfdefault.Location = New System.Drawing.Point(51, 59)
        Me.formatspvfdefault.Name = "formatspvfdefault"
        Me.formatspvfdefault.Size = New System.Drawing.Size(16, 16)
        Me.formatspvfdefault.TabIndex = 136
        Me.formatspvfdefault.TabStop = False
        '
        'formatdecldefault
        '
        Me.formatdecldefault.Image = My.Resources.Resources.refresh
        Me.formatdecldefault.Location = New System.Drawing.Point(51, 25)
        Me.formatdecldefault.Name = "formatdecldefault"
        Me.formatdecldefault.Size = New System.Drawing.Size(16, 16)
        Me.formatdecldefault.TabIndex = 135
        Me.formatdecldefault.TabStop = False
        '
        'fpanspv
        '
        Me.fpanspv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fpanspv.Controls.Add(Me.formspvf)
        Me.fpanspv.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fpanspv.Location = New System.Drawing.Point(67, 59)
        Me.fpanspv.Name = "fpanspv"
        Me.fpanspv.Size = New System.Drawing.Size(353, 16)
        Me.fpanspv.TabIndex = 7
        '
        'formspvf
        '
        Me.formspvf.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.formspvf.DetectUrls = False
        Me.formspvf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.formspvf.Location = New System.Drawing.Point(0, 0)
        Me.formspvf.Multiline = False
        Me.formspvf.Name = "formspvf"
        Me.formspvf.Size = New System.Drawing.Size(351, 14)
        Me.formspvf.TabIndex = 17
        Me.formspvf.Text = ""
        '
        'fpandecl
        '
        Me.fpandecl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fpandecl.Controls.Add(Me.formdecl)
        Me.fpandecl.Location = New System.Drawing.Point(67, 25)
        Me.fpandecl.Name = "fpandecl"
        Me.fpandecl.Size = New System.Drawing.Size(353, 16)
        Me.fpandecl.TabIndex = 5
        '
        'formdecl
        '
        Me.formdecl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.formdecl.DetectUrls = False
        Me.formdecl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.formdecl.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.formdecl.Location = New System.Drawing.Point(0, 0)
        Me.formdecl.Multiline = False
        Me.formdecl.Name = "formdecl"
        Me.formdecl.Size = New System.Drawing.Size(351, 14)
        Me.formdecl.TabIndex = 15
        Me.formdecl.Text = ""
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(25, 60)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(28, 13)
        Me.Label34.TabIndex = 81
        Me.Label34.Text = "SPV"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(4, 27)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(51, 13)
        Me.Label33.TabIndex = 80
        Me.Label33.Text = "Declarații"
        '
        'extpdfs
        '
        Me.extpdfs.AutoSize = True
        Me.extpdfs.Location = New System.Drawing.Point(253, 9)
        Me.extpdfs.Name = "extpdfs"
        Me.extpdfs.Size = New System.Drawing.Size(47, 17)
        Me.extpdfs.TabIndex = 2
        Me.extpdfs.Text = "PDF"
        Me.extpdfs.UseVisualStyleBackColor = True
        '
        'autoexpf
        '
        Me.autoexpf.AutoSize = True
        Me.autoexpf.Location = New System.Drawing.Point(68, 9)
        Me.autoexpf.Name = "autoexpf"
        Me.autoexpf.Size = New System.Drawing.Size(185, 17)
        Me.autoexpf.TabIndex = 1
        Me.autoexpf.Text = "Exportă automat toate fișierele noi"
        Me.autoexpf.UseVisualStyleBackColor = True
        '
        'extxmls
        '
        Me.extxmls.AutoSize = True
        Me.extxmls.Location = New System.Drawing.Point(300, 9)
        Me.extxmls.Name = "extxmls"
        Me.extxmls.Size = New System.Drawing.Size(48, 17)
        Me.extxmls.TabIndex = 3
        Me.extxmls.Text = "XML"
        Me.extxmls.UseVisualStyleBackColor = True
        '
        'extzips
        '
        Me.extzips.AutoSize = True
        Me.extzips.Location = New System.Drawing.Point(348, 9)
        Me.extzips.Name = "extzips"
        Me.extzips.Size = New System.Drawing.Size(69, 17)
        Me.extzips.TabIndex = 4
        Me.extzips.Text = "ZIP+XFA"
        Me.extzips.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.White
        Me.TabPage1.Controls.Add(Me.verif394)
        Me.TabPage1.Controls.Add(Me.etcumul)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.plnozero)
        Me.TabPage1.Controls.Add(Me.fsrvprint)
        Me.TabPage1.Controls.Add(Me.trexart)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.fistrict)
        Me.TabPage1.Controls.Add(Me.savedit)
        Me.TabPage1.Controls.Add(Me.elimit)
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.plluna)
        Me.TabPage1.Controls.Add(Me.fprinter)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.verifde)
        Me.TabPage1.Controls.Add(Me.firecip)
        Me.TabPage1.Controls.Add(Me.theprmm)
        Me.TabPage1.Controls.Add(Me.delderr)
        Me.TabPage1.Controls.Add(Me.lsngtva)
        Me.TabPage1.Controls.Add(Me.vtvaeml)
        Me.TabPage1.Controls.Add(Me.delayuz)
        Me.TabPage1.Controls.Add(Me.thepr)
        Me.TabPage1.Location = New System.Drawing.Point(80, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(624, 335)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Opțiuni"
        '
        'verif394
        '
        Me.verif394.AutoSize = True
        Me.verif394.Location = New System.Drawing.Point(6, 25)
        Me.verif394.Name = "verif394"
        Me.verif394.Size = New System.Drawing.Size(192, 17)
        Me.verif394.TabIndex = 151
        Me.verif394.Text = "Verifică partenerii din D394 și D390"
        Me.verif394.UseVisualStyleBackColor = True
        '
        'etcumul
        '
        Me.etcumul.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.etcumul.FormattingEnabled = True
        Me.etcumul.Items.AddRange(New Object() {"cumulate, la obținere", "câte unul, la obținere", "cumulate, o dată pe zi"})
        Me.etcumul.Location = New System.Drawing.Point(407, 106)
        Me.etcumul.Name = "etcumul"
        Me.etcumul.Size = New System.Drawing.Size(200, 21)
        Me.etcumul.TabIndex = 21
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(312, 110)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(95, 13)
        Me.Label21.TabIndex = 150
        Me.Label21.Text = "Trimite fișiere email"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.noeaprob)
        Me.GroupBox1.Controls.Add(Me.anyeamef)
        Me.GroupBox1.Controls.Add(Me.replamef)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 215)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(299, 54)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Preluare AMEF / facturi / transporturi din email"
        '
        'noeaprob
        '
        Me.noeaprob.AutoSize = True
        Me.noeaprob.Location = New System.Drawing.Point(160, 15)
        Me.noeaprob.Name = "noeaprob"
        Me.noeaprob.Size = New System.Drawing.Size(138, 17)
        Me.noeaprob.TabIndex = 2
        Me.noeaprob.Text = "Transmite fără aprobare"
        Me.noeaprob.UseVisualStyleBackColor = True
        '
        'anyeamef
        '
        Me.anyeamef.AutoSize = True
        Me.anyeamef.Location = New System.Drawing.Point(7, 15)
        Me.anyeamef.Name = "anyeamef"
        Me.anyeamef.Size = New System.Drawing.Size(148, 17)
        Me.anyeamef.TabIndex = 1
        Me.anyeamef.Text = "Preia de la orice expeditor"
        Me.anyeamef.UseVisualStyleBackColor = True
        '
        'replamef
        '
        Me.replamef.AutoSize = True
        Me.replamef.Location = New System.Drawing.Point(7, 34)
        Me.replamef.Name = "replamef"
        Me.replamef.Size = New System.Drawing.Size(109, 17)
        Me.replamef.TabIndex = 3
        Me.replamef.Text = "Răspuns automat"
        Me.replamef.UseVisualStyleBackColor = True
        '
        'plnozero
        '
        Me.plnozero.AutoSize = True
        Me.plnozero.Location = New System.Drawing.Point(6, 120)
        Me.plnozero.Name = "plnozero"
        Me.plnozero.Size = New System.Drawing.Size(254, 17)
        Me.plnozero.TabIndex = 8
        Me.plnozero.Text = "Trimite EPL / STP doar dacă valoarea totală ≠ 0"
        Me.plnozero.UseVisualStyleBackColor = True
        '
        'fsrvprint
        '
        Me.fsrvprint.AutoSize = True
        Me.fsrvprint.Location = New System.Drawing.Point(315, 6)
        Me.fsrvprint.Name = "fsrvprint"
        Me.fsrvprint.Size = New System.Drawing.Size(254, 17)
        Me.fsrvprint.TabIndex = 15
        Me.fsrvprint.Text = "Tipărește pe stația unde este mod Activ / OAuth"
        Me.fsrvprint.UseVisualStyleBackColor = True
        '
        'trexart
        '
        Me.trexart.AutoSize = True
        Me.trexart.Location = New System.Drawing.Point(6, 196)
        Me.trexart.Name = "trexart"
        Me.trexart.Size = New System.Drawing.Size(266, 17)
        Me.trexart.TabIndex = 12
        Me.trexart.Text = "Fără detalii articole în documentul PDF e-Transport"
        Me.trexart.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.iofoldererr)
        Me.GroupBox4.Controls.Add(Me.Label50)
        Me.GroupBox4.Controls.Add(Me.iofolder)
        Me.GroupBox4.Controls.Add(Me.iofolderreset)
        Me.GroupBox4.Controls.Add(Me.efatest)
        Me.GroupBox4.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GroupBox4.Location = New System.Drawing.Point(308, 266)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(313, 62)
        Me.GroupBox4.TabIndex = 23
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Programatori"
        '
        'iofoldererr
        '
        Me.iofoldererr.Image = My.Resources.Resources.at
        Me.iofoldererr.Location = New System.Drawing.Point(287, 18)
        Me.iofoldererr.Name = "iofoldererr"
        Me.iofoldererr.Size = New System.Drawing.Size(16, 16)
        Me.iofoldererr.TabIndex = 161
        Me.iofoldererr.TabStop = False
        Me.iofoldererr.Visible = False
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(5, 18)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(55, 13)
        Me.Label50.TabIndex = 157
        Me.Label50.Text = "Folder I/O"
        '
        'iofolder
        '
        Me.iofolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.iofolder.Location = New System.Drawing.Point(83, 17)
        Me.iofolder.Name = "iofolder"
        Me.iofolder.ReadOnly = True
        Me.iofolder.Size = New System.Drawing.Size(202, 18)
        Me.iofolder.TabIndex = 1
        '
        'iofolderreset
        '
        Me.iofolderreset.Image = My.Resources.Resources.refresh
        Me.iofolderreset.Location = New System.Drawing.Point(67, 18)
        Me.iofolderreset.Name = "iofolderreset"
        Me.iofolderreset.Size = New System.Drawing.Size(16, 16)
        Me.iofolderreset.TabIndex = 158
        Me.iofolderreset.TabStop = False
        '
        'efatest
        '
        Me.efatest.AutoSize = True
        Me.efatest.ForeColor = System.Drawing.SystemColors.Highlight
        Me.efatest.Location = New System.Drawing.Point(9, 40)
        Me.efatest.Name = "efatest"
        Me.efatest.Size = New System.Drawing.Size(300, 17)
        Me.efatest.TabIndex = 2
        Me.efatest.Text = "Utilizează serverul "" test "" RO e-Factura și RO e-Transport"
        Me.efatest.UseVisualStyleBackColor = True
        '
        'fistrict
        '
        Me.fistrict.AutoSize = True
        Me.fistrict.Location = New System.Drawing.Point(6, 158)
        Me.fistrict.Name = "fistrict"
        Me.fistrict.Size = New System.Drawing.Size(261, 17)
        Me.fistrict.TabIndex = 10
        Me.fistrict.Text = "Descarcă mesaje SPV numai pentru firmele active"
        Me.fistrict.UseVisualStyleBackColor = True
        '
        'savedit
        '
        Me.savedit.AutoSize = True
        Me.savedit.Location = New System.Drawing.Point(6, 63)
        Me.savedit.Name = "savedit"
        Me.savedit.Size = New System.Drawing.Size(285, 17)
        Me.savedit.TabIndex = 5
        Me.savedit.Text = "Salvează declarația în format original editabil nesemnat"
        Me.savedit.UseVisualStyleBackColor = True
        '
        'elimit
        '
        Me.elimit.Location = New System.Drawing.Point(390, 85)
        Me.elimit.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.elimit.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.elimit.Name = "elimit"
        Me.elimit.Size = New System.Drawing.Size(52, 20)
        Me.elimit.TabIndex = 20
        Me.elimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.elimit.Value = New Decimal(New Integer() {300, 0, 0, 0})
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(312, 87)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(216, 13)
        Me.Label26.TabIndex = 149
        Me.Label26.Text = "Afișează maxim                    elemente în liste"
        '
        'plluna
        '
        Me.plluna.AutoSize = True
        Me.plluna.Location = New System.Drawing.Point(6, 101)
        Me.plluna.Name = "plluna"
        Me.plluna.Size = New System.Drawing.Size(201, 17)
        Me.plluna.TabIndex = 7
        Me.plluna.Text = "Include anul și luna în detaliile plăților"
        Me.plluna.UseVisualStyleBackColor = True
        '
        'fprinter
        '
        Me.fprinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fprinter.DropDownWidth = 400
        Me.fprinter.FormattingEnabled = True
        Me.fprinter.Location = New System.Drawing.Point(407, 25)
        Me.fprinter.Name = "fprinter"
        Me.fprinter.Size = New System.Drawing.Size(200, 21)
        Me.fprinter.TabIndex = 16
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(312, 28)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Imprimantă locală"
        '
        'verifde
        '
        Me.verifde.AutoSize = True
        Me.verifde.Location = New System.Drawing.Point(6, 6)
        Me.verifde.Name = "verifde"
        Me.verifde.Size = New System.Drawing.Size(303, 17)
        Me.verifde.TabIndex = 1
        Me.verifde.Text = "Verifică dacă există Atenționări+Erori înainte de transmitere"
        Me.verifde.UseVisualStyleBackColor = True
        '
        'firecip
        '
        Me.firecip.AutoSize = True
        Me.firecip.Location = New System.Drawing.Point(315, 68)
        Me.firecip.Name = "firecip"
        Me.firecip.Size = New System.Drawing.Size(305, 17)
        Me.firecip.TabIndex = 19
        Me.firecip.Text = "Tipărește denumirea firmelor pe recipise și declarația A4200"
        Me.firecip.UseVisualStyleBackColor = True
        '
        'theprmm
        '
        Me.theprmm.Location = New System.Drawing.Point(530, 47)
        Me.theprmm.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.theprmm.Minimum = New Decimal(New Integer() {35, 0, 0, 0})
        Me.theprmm.Name = "theprmm"
        Me.theprmm.Size = New System.Drawing.Size(41, 20)
        Me.theprmm.TabIndex = 18
        Me.theprmm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.theprmm.Value = New Decimal(New Integer() {48, 0, 0, 0})
        '
        'delderr
        '
        Me.delderr.AutoSize = True
        Me.delderr.Location = New System.Drawing.Point(6, 44)
        Me.delderr.Name = "delderr"
        Me.delderr.Size = New System.Drawing.Size(228, 17)
        Me.delderr.TabIndex = 4
        Me.delderr.Text = "Șterge automat declarații / recipise cu erori"
        Me.delderr.UseVisualStyleBackColor = True
        '
        'lsngtva
        '
        Me.lsngtva.AutoSize = True
        Me.lsngtva.Location = New System.Drawing.Point(6, 82)
        Me.lsngtva.Name = "lsngtva"
        Me.lsngtva.Size = New System.Drawing.Size(259, 17)
        Me.lsngtva.TabIndex = 6
        Me.lsngtva.Text = "Include sumele negative de TVA în listele de plăți"
        Me.lsngtva.UseVisualStyleBackColor = True
        '
        'vtvaeml
        '
        Me.vtvaeml.AutoSize = True
        Me.vtvaeml.Location = New System.Drawing.Point(6, 139)
        Me.vtvaeml.Name = "vtvaeml"
        Me.vtvaeml.Size = New System.Drawing.Size(295, 17)
        Me.vtvaeml.TabIndex = 9
        Me.vtvaeml.Text = "Trimite automat email cu raport verificare la D390 și D394"
        Me.vtvaeml.UseVisualStyleBackColor = True
        '
        'delayuz
        '
        Me.delayuz.AutoSize = True
        Me.delayuz.Location = New System.Drawing.Point(6, 177)
        Me.delayuz.Name = "delayuz"
        Me.delayuz.Size = New System.Drawing.Size(266, 17)
        Me.delayuz.TabIndex = 11
        Me.delayuz.Text = "Transmite toate declarațiile în data de 20/25 a lunii"
        Me.delayuz.UseVisualStyleBackColor = True
        '
        'thepr
        '
        Me.thepr.AutoSize = True
        Me.thepr.Location = New System.Drawing.Point(315, 49)
        Me.thepr.Name = "thepr"
        Me.thepr.Size = New System.Drawing.Size(283, 17)
        Me.thepr.TabIndex = 17
        Me.thepr.Text = "Imprimantă termică cu lățimea imprimabilă                mm"
        Me.thepr.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.White
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Controls.Add(Me.btnhtmadd)
        Me.TabPage2.Controls.Add(Me.DataGridView1)
        Me.TabPage2.Location = New System.Drawing.Point(80, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(624, 335)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Mesaje"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.htmnume)
        Me.Panel1.Controls.Add(Me.htmsubject)
        Me.Panel1.Controls.Add(Me.htmmessage)
        Me.Panel1.Controls.Add(Me.htmimp)
        Me.Panel1.Controls.Add(Me.btnhtmrevocare)
        Me.Panel1.Controls.Add(Me.btnhtmsave)
        Me.Panel1.Controls.Add(Me.Label18)
        Me.Panel1.Controls.Add(Me.htmcat)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Location = New System.Drawing.Point(289, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(335, 335)
        Me.Panel1.TabIndex = 6
        Me.Panel1.Visible = False
        '
        'htmnume
        '
        Me.htmnume.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.htmnume.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.htmnume.FormattingEnabled = True
        Me.htmnume.Location = New System.Drawing.Point(98, 5)
        Me.htmnume.Name = "htmnume"
        Me.htmnume.Size = New System.Drawing.Size(200, 21)
        Me.htmnume.TabIndex = 2
        '
        'htmsubject
        '
        Me.htmsubject.Location = New System.Drawing.Point(98, 73)
        Me.htmsubject.Name = "htmsubject"
        Me.htmsubject.ReadOnly = True
        Me.htmsubject.Size = New System.Drawing.Size(225, 20)
        Me.htmsubject.TabIndex = 176
        '
        'htmmessage
        '
        Me.htmmessage.AllowNavigation = False
        Me.htmmessage.AllowWebBrowserDrop = False
        Me.htmmessage.Location = New System.Drawing.Point(8, 95)
        Me.htmmessage.MinimumSize = New System.Drawing.Size(20, 20)
        Me.htmmessage.Name = "htmmessage"
        Me.htmmessage.Size = New System.Drawing.Size(315, 203)
        Me.htmmessage.TabIndex = 175
        Me.htmmessage.WebBrowserShortcutsEnabled = False
        '
        'htmimp
        '
        Me.htmimp.AutoSize = True
        Me.htmimp.Location = New System.Drawing.Point(99, 51)
        Me.htmimp.Name = "htmimp"
        Me.htmimp.Size = New System.Drawing.Size(191, 17)
        Me.htmimp.TabIndex = 174
        Me.htmimp.Text = "Implicit pentru a trimite email / SMS"
        Me.htmimp.UseVisualStyleBackColor = True
        '
        'btnhtmrevocare
        '
        Me.btnhtmrevocare.Location = New System.Drawing.Point(188, 304)
        Me.btnhtmrevocare.Name = "btnhtmrevocare"
        Me.btnhtmrevocare.Size = New System.Drawing.Size(90, 22)
        Me.btnhtmrevocare.TabIndex = 173
        Me.btnhtmrevocare.Text = "Revocare"
        Me.btnhtmrevocare.UseVisualStyleBackColor = True
        '
        'btnhtmsave
        '
        Me.btnhtmsave.Location = New System.Drawing.Point(99, 304)
        Me.btnhtmsave.Name = "btnhtmsave"
        Me.btnhtmsave.Size = New System.Drawing.Size(90, 22)
        Me.btnhtmsave.TabIndex = 172
        Me.btnhtmsave.Text = "Salvează model"
        Me.btnhtmsave.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(5, 9)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(83, 13)
        Me.Label18.TabIndex = 171
        Me.Label18.Text = "Denumire model"
        '
        'htmcat
        '
        Me.htmcat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.htmcat.FormattingEnabled = True
        Me.htmcat.Items.AddRange(New Object() {"Email declarații", "Email plăți", "Email facturi", "Email facturi sumar", "Email facturi erori", "Email transporturi", "Email spv", "Email somații", "Email decizii accesorii", "Email rapoarte", "Email notificări", "Email solicitări", "Email reamintiri", "SMS plăți", "SMS notificări"})
        Me.htmcat.Location = New System.Drawing.Point(98, 27)
        Me.htmcat.Name = "htmcat"
        Me.htmcat.Size = New System.Drawing.Size(200, 21)
        Me.htmcat.TabIndex = 3
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(5, 30)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(52, 13)
        Me.Label19.TabIndex = 170
        Me.Label19.Text = "Categorie"
        '
        'btnhtmadd
        '
        Me.btnhtmadd.Image = My.Resources.Resources.asterisk
        Me.btnhtmadd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnhtmadd.Location = New System.Drawing.Point(95, 302)
        Me.btnhtmadd.Name = "btnhtmadd"
        Me.btnhtmadd.Size = New System.Drawing.Size(100, 24)
        Me.btnhtmadd.TabIndex = 1
        Me.btnhtmadd.Text = "     Adaugă model"
        Me.btnhtmadd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnhtmadd.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ht_id, Me.htnume, Me.htcat})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.RowHeadersVisible = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(285, 293)
        Me.DataGridView1.TabIndex = 2
        Me.DataGridView1.TabStop = False
        '
        'ht_id
        '
        Me.ht_id.HeaderText = "id"
        Me.ht_id.Name = "ht_id"
        Me.ht_id.ReadOnly = True
        Me.ht_id.Visible = False
        '
        'htnume
        '
        Me.htnume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.htnume.FillWeight = 70.0!
        Me.htnume.HeaderText = "Denumire model"
        Me.htnume.Name = "htnume"
        Me.htnume.ReadOnly = True
        '
        'htcat
        '
        Me.htcat.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.htcat.FillWeight = 120.0!
        Me.htcat.HeaderText = "Categorie"
        Me.htcat.Name = "htcat"
        Me.htcat.ReadOnly = True
        Me.htcat.Width = 120
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.White
        Me.TabPage3.Controls.Add(Me.GroupONRC)
        Me.TabPage3.Controls.Add(Me.btnadduser)
        Me.TabPage3.Controls.Add(Me.DataGridView2)
        Me.TabPage3.Controls.Add(Me.Panel2)
        Me.TabPage3.Location = New System.Drawing.Point(80, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(624, 335)
        Me.TabPage3.TabIndex = 4
        Me.TabPage3.Text = "Utilizatori"
        '
        'GroupONRC
        '
        Me.GroupONRC.Controls.Add(Me.Label29)
        Me.GroupONRC.Controls.Add(Me.Label30)
        Me.GroupONRC.Controls.Add(Me.fonrcuser)
        Me.GroupONRC.Controls.Add(Me.fonrcpass)
        Me.GroupONRC.Controls.Add(Me.onrcpweye)
        Me.GroupONRC.Location = New System.Drawing.Point(6, 266)
        Me.GroupONRC.Name = "GroupONRC"
        Me.GroupONRC.Size = New System.Drawing.Size(277, 60)
        Me.GroupONRC.TabIndex = 3
        Me.GroupONRC.TabStop = False
        Me.GroupONRC.Text = "ONRC Online"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(6, 16)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(29, 13)
        Me.Label29.TabIndex = 150
        Me.Label29.Text = "User"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(6, 37)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(37, 13)
        Me.Label30.TabIndex = 149
        Me.Label30.Text = "Parolă"
        '
        'fonrcuser
        '
        Me.fonrcuser.Location = New System.Drawing.Point(58, 13)
        Me.fonrcuser.Name = "fonrcuser"
        Me.fonrcuser.Size = New System.Drawing.Size(149, 20)
        Me.fonrcuser.TabIndex = 3
        '
        'fonrcpass
        '
        Me.fonrcpass.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fonrcpass.Location = New System.Drawing.Point(58, 34)
        Me.fonrcpass.Name = "fonrcpass"
        Me.fonrcpass.Size = New System.Drawing.Size(149, 20)
        Me.fonrcpass.TabIndex = 4
        Me.fonrcpass.UseSystemPasswordChar = True
        '
        'onrcpweye
        '
        Me.onrcpweye.AutoSize = True
        Me.onrcpweye.Font = New System.Drawing.Font("Webdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.onrcpweye.ForeColor = System.Drawing.Color.DarkGray
        Me.onrcpweye.Location = New System.Drawing.Point(206, 33)
        Me.onrcpweye.Name = "onrcpweye"
        Me.onrcpweye.Size = New System.Drawing.Size(31, 24)
        Me.onrcpweye.TabIndex = 156
        Me.onrcpweye.Text = "N"
        '
        'btnadduser
        '
        Me.btnadduser.Image = My.Resources.Resources.asterisk
        Me.btnadduser.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnadduser.Location = New System.Drawing.Point(95, 243)
        Me.btnadduser.Name = "btnadduser"
        Me.btnadduser.Size = New System.Drawing.Size(100, 24)
        Me.btnadduser.TabIndex = 2
        Me.btnadduser.Text = "     Adaugă user"
        Me.btnadduser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnadduser.UseVisualStyleBackColor = True
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.usid, Me.usnume})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridView2.GridColor = System.Drawing.Color.White
        Me.DataGridView2.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView2.RowHeadersVisible = False
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView2.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.ShowCellToolTips = False
        Me.DataGridView2.Size = New System.Drawing.Size(285, 235)
        Me.DataGridView2.TabIndex = 1
        Me.DataGridView2.TabStop = False
        '
        'usid
        '
        Me.usid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.usid.FillWeight = 90.0!
        Me.usid.HeaderText = "User"
        Me.usid.Name = "usid"
        Me.usid.ReadOnly = True
        Me.usid.Width = 90
        '
        'usnume
        '
        Me.usnume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.usnume.FillWeight = 75.0!
        Me.usnume.HeaderText = "Nume"
        Me.usnume.Name = "usnume"
        Me.usnume.ReadOnly = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TabUser)
        Me.Panel2.Controls.Add(Me.btnrevocareuser)
        Me.Panel2.Controls.Add(Me.btnsaveuser)
        Me.Panel2.Location = New System.Drawing.Point(289, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(335, 335)
        Me.Panel2.TabIndex = 23
        Me.Panel2.Visible = False
        '
        'TabUser
        '
        Me.TabUser.Controls.Add(Me.TabUserGeneral)
        Me.TabUser.Controls.Add(Me.TabUserEmail)
        Me.TabUser.Controls.Add(Me.TabUserSMS)
        Me.TabUser.Controls.Add(Me.TabAcces)
        Me.TabUser.Location = New System.Drawing.Point(3, 3)
        Me.TabUser.Name = "TabUser"
        Me.TabUser.SelectedIndex = 0
        Me.TabUser.Size = New System.Drawing.Size(330, 300)
        Me.TabUser.TabIndex = 1
        '
        'TabUserGeneral
        '
        Me.TabUserGeneral.Controls.Add(Me.vfemailnume)
        Me.TabUserGeneral.Controls.Add(Me.vfuserid)
        Me.TabUserGeneral.Controls.Add(Me.fuserid)
        Me.TabUserGeneral.Controls.Add(Me.fimp)
        Me.TabUserGeneral.Controls.Add(Me.Label27)
        Me.TabUserGeneral.Controls.Add(Me.femailnume)
        Me.TabUserGeneral.Controls.Add(Me.Label11)
        Me.TabUserGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabUserGeneral.Name = "TabUserGeneral"
        Me.TabUserGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.TabUserGeneral.Size = New System.Drawing.Size(322, 274)
        Me.TabUserGeneral.TabIndex = 0
        Me.TabUserGeneral.Text = "Identificare"
        Me.TabUserGeneral.UseVisualStyleBackColor = True
        '
        'vfemailnume
        '
        Me.vfemailnume.Image = My.Resources.Resources.at
        Me.vfemailnume.Location = New System.Drawing.Point(297, 31)
        Me.vfemailnume.Name = "vfemailnume"
        Me.vfemailnume.Size = New System.Drawing.Size(16, 16)
        Me.vfemailnume.TabIndex = 178
        Me.vfemailnume.TabStop = False
        Me.vfemailnume.Tag = "1-255 caractere"
        Me.vfemailnume.Visible = False
        '
        'vfuserid
        '
        Me.vfuserid.Image = My.Resources.Resources.at
        Me.vfuserid.Location = New System.Drawing.Point(297, 10)
        Me.vfuserid.Name = "vfuserid"
        Me.vfuserid.Size = New System.Drawing.Size(16, 16)
        Me.vfuserid.TabIndex = 177
        Me.vfuserid.TabStop = False
        Me.vfuserid.Tag = "1-128 litere, cifre -_\ "
        Me.vfuserid.Visible = False
        '
        'fuserid
        '
        Me.fuserid.Location = New System.Drawing.Point(94, 7)
        Me.fuserid.Name = "fuserid"
        Me.fuserid.Size = New System.Drawing.Size(200, 20)
        Me.fuserid.TabIndex = 1
        '
        'fimp
        '
        Me.fimp.AutoSize = True
        Me.fimp.Location = New System.Drawing.Point(94, 54)
        Me.fimp.Name = "fimp"
        Me.fimp.Size = New System.Drawing.Size(191, 17)
        Me.fimp.TabIndex = 3
        Me.fimp.Text = "Implicit pentru a trimite email / SMS"
        Me.fimp.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(10, 10)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(29, 13)
        Me.Label27.TabIndex = 150
        Me.Label27.Text = "User"
        '
        'femailnume
        '
        Me.femailnume.Location = New System.Drawing.Point(94, 28)
        Me.femailnume.Name = "femailnume"
        Me.femailnume.Size = New System.Drawing.Size(200, 20)
        Me.femailnume.TabIndex = 2
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 31)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(75, 13)
        Me.Label11.TabIndex = 143
        Me.Label11.Text = "Nume complet"
        '
        'TabUserEmail
        '
        Me.TabUserEmail.Controls.Add(Me.fauth)
        Me.TabUserEmail.Controls.Add(Me.vfemailpass)
        Me.TabUserEmail.Controls.Add(Me.vfimapport)
        Me.TabUserEmail.Controls.Add(Me.vfsmtpport)
        Me.TabUserEmail.Controls.Add(Me.vfimap)
        Me.TabUserEmail.Controls.Add(Me.vfsmtp)
        Me.TabUserEmail.Controls.Add(Me.vfadrsbcc)
        Me.TabUserEmail.Controls.Add(Me.vfreplyto)
        Me.TabUserEmail.Controls.Add(Me.vfemail)
        Me.TabUserEmail.Controls.Add(Me.fetlimz)
        Me.TabUserEmail.Controls.Add(Me.fetlimm)
        Me.TabUserEmail.Controls.Add(Me.fetlimh)
        Me.TabUserEmail.Controls.Add(Me.Label7)
        Me.TabUserEmail.Controls.Add(Me.fsmtpport)
        Me.TabUserEmail.Controls.Add(Me.Label31)
        Me.TabUserEmail.Controls.Add(Me.fsmtp)
        Me.TabUserEmail.Controls.Add(Me.Label25)
        Me.TabUserEmail.Controls.Add(Me.femailpass)
        Me.TabUserEmail.Controls.Add(Me.Label46)
        Me.TabUserEmail.Controls.Add(Me.Label8)
        Me.TabUserEmail.Controls.Add(Me.fimap)
        Me.TabUserEmail.Controls.Add(Me.Label17)
        Me.TabUserEmail.Controls.Add(Me.Label14)
        Me.TabUserEmail.Controls.Add(Me.LinkDetalii)
        Me.TabUserEmail.Controls.Add(Me.fimapport)
        Me.TabUserEmail.Controls.Add(Me.pweye)
        Me.TabUserEmail.Controls.Add(Me.Label9)
        Me.TabUserEmail.Controls.Add(Me.mailconn)
        Me.TabUserEmail.Controls.Add(Me.femail)
        Me.TabUserEmail.Controls.Add(Me.freplyto)
        Me.TabUserEmail.Controls.Add(Me.fadrsbcc)
        Me.TabUserEmail.Controls.Add(Me.Label24)
        Me.TabUserEmail.Controls.Add(Me.Label22)
        Me.TabUserEmail.Controls.Add(Me.Label10)
        Me.TabUserEmail.Controls.Add(Me.femailuser)
        Me.TabUserEmail.Controls.Add(Me.Linkppa)
        Me.TabUserEmail.Location = New System.Drawing.Point(4, 22)
        Me.TabUserEmail.Name = "TabUserEmail"
        Me.TabUserEmail.Padding = New System.Windows.Forms.Padding(3)
        Me.TabUserEmail.Size = New System.Drawing.Size(322, 274)
        Me.TabUserEmail.TabIndex = 1
        Me.TabUserEmail.Text = "Email"
        Me.TabUserEmail.UseVisualStyleBackColor = True
        '
        'fauth
        '
        Me.fauth.AutoSize = True
        Me.fauth.Location = New System.Drawing.Point(95, 30)
        Me.fauth.Name = "fauth"
        Me.fauth.Size = New System.Drawing.Size(202, 17)
        Me.fauth.TabIndex = 2
        Me.fauth.Text = "Serverul SMTP necesită autentificare"
        Me.fauth.UseVisualStyleBackColor = True
        '
        'vfemailpass
        '
        Me.vfemailpass.Image = My.Resources.Resources.at
        Me.vfemailpass.Location = New System.Drawing.Point(297, 73)
        Me.vfemailpass.Name = "vfemailpass"
        Me.vfemailpass.Size = New System.Drawing.Size(16, 16)
        Me.vfemailpass.TabIndex = 185
        Me.vfemailpass.TabStop = False
        Me.vfemailpass.Tag = "Trebuie să existe. Gmail/Yahoo: exact 16 caractere fără spații"
        Me.vfemailpass.Visible = False
        '
        'vfimapport
        '
        Me.vfimapport.Image = My.Resources.Resources.at
        Me.vfimapport.Location = New System.Drawing.Point(297, 115)
        Me.vfimapport.Name = "vfimapport"
        Me.vfimapport.Size = New System.Drawing.Size(16, 16)
        Me.vfimapport.TabIndex = 184
        Me.vfimapport.TabStop = False
        Me.vfimapport.Tag = "1-5 cifre"
        Me.vfimapport.Visible = False
        '
        'vfsmtpport
        '
        Me.vfsmtpport.Image = My.Resources.Resources.at
        Me.vfsmtpport.Location = New System.Drawing.Point(297, 94)
        Me.vfsmtpport.Name = "vfsmtpport"
        Me.vfsmtpport.Size = New System.Drawing.Size(16, 16)
        Me.vfsmtpport.TabIndex = 183
        Me.vfsmtpport.TabStop = False
        Me.vfsmtpport.Tag = "1-5 cifre"
        Me.vfsmtpport.Visible = False
        '
        'vfimap
        '
        Me.vfimap.Image = My.Resources.Resources.at
        Me.vfimap.Location = New System.Drawing.Point(227, 115)
        Me.vfimap.Name = "vfimap"
        Me.vfimap.Size = New System.Drawing.Size(16, 16)
        Me.vfimap.TabIndex = 182
        Me.vfimap.TabStop = False
        Me.vfimap.Tag = "Adresă de server"
        Me.vfimap.Visible = False
        '
        'vfsmtp
        '
        Me.vfsmtp.Image = My.Resources.Resources.at
        Me.vfsmtp.Location = New System.Drawing.Point(227, 94)
        Me.vfsmtp.Name = "vfsmtp"
        Me.vfsmtp.Size = New System.Drawing.Size(16, 16)
        Me.vfsmtp.TabIndex = 181
        Me.vfsmtp.TabStop = False
        Me.vfsmtp.Tag = "Adresă de server"
        Me.vfsmtp.Visible = False
        '
        'vfadrsbcc
        '
        Me.vfadrsbcc.Image = My.Resources.Resources.at
        Me.vfadrsbcc.Location = New System.Drawing.Point(297, 157)
        Me.vfadrsbcc.Name = "vfadrsbcc"
        Me.vfadrsbcc.Size = New System.Drawing.Size(16, 16)
        Me.vfadrsbcc.TabIndex = 180
        Me.vfadrsbcc.TabStop = False
        Me.vfadrsbcc.Tag = "Adresă de email"
        Me.vfadrsbcc.Visible = False
        '
        'vfreplyto
        '
        Me.vfreplyto.Image = My.Resources.Resources.at
        Me.vfreplyto.Location = New System.Drawing.Point(297, 136)
        Me.vfreplyto.Name = "vfreplyto"
        Me.vfreplyto.Size = New System.Drawing.Size(16, 16)
        Me.vfreplyto.TabIndex = 179
        Me.vfreplyto.TabStop = False
        Me.vfreplyto.Tag = "Adresă de email"
        Me.vfreplyto.Visible = False
        '
        'vfemail
        '
        Me.vfemail.Image = My.Resources.Resources.at
        Me.vfemail.Location = New System.Drawing.Point(297, 10)
        Me.vfemail.Name = "vfemail"
        Me.vfemail.Size = New System.Drawing.Size(16, 16)
        Me.vfemail.TabIndex = 178
        Me.vfemail.TabStop = False
        Me.vfemail.Tag = "Adresă de email"
        Me.vfemail.Visible = False
        '
        'fetlimz
        '
        Me.fetlimz.Location = New System.Drawing.Point(95, 175)
        Me.fetlimz.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.fetlimz.Name = "fetlimz"
        Me.fetlimz.Size = New System.Drawing.Size(45, 20)
        Me.fetlimz.TabIndex = 11
        Me.fetlimz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'fetlimm
        '
        Me.fetlimm.Location = New System.Drawing.Point(236, 175)
        Me.fetlimm.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.fetlimm.Name = "fetlimm"
        Me.fetlimm.Size = New System.Drawing.Size(34, 20)
        Me.fetlimm.TabIndex = 13
        Me.fetlimm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'fetlimh
        '
        Me.fetlimh.Location = New System.Drawing.Point(164, 175)
        Me.fetlimh.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.fetlimh.Name = "fetlimh"
        Me.fetlimh.Size = New System.Drawing.Size(41, 20)
        Me.fetlimh.TabIndex = 12
        Me.fetlimh.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 10)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 13)
        Me.Label7.TabIndex = 131
        Me.Label7.Text = "Adresă email"
        '
        'fsmtpport
        '
        Me.fsmtpport.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fsmtpport.FormattingEnabled = True
        Me.fsmtpport.Items.AddRange(New Object() {"25", "465", "587"})
        Me.fsmtpport.Location = New System.Drawing.Point(244, 91)
        Me.fsmtpport.Name = "fsmtpport"
        Me.fsmtpport.Size = New System.Drawing.Size(50, 20)
        Me.fsmtpport.TabIndex = 6
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(269, 178)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(31, 13)
        Me.Label31.TabIndex = 172
        Me.Label31.Text = "/ min"
        '
        'fsmtp
        '
        Me.fsmtp.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.fsmtp.Location = New System.Drawing.Point(94, 91)
        Me.fsmtp.Name = "fsmtp"
        Me.fsmtp.Size = New System.Drawing.Size(149, 20)
        Me.fsmtp.TabIndex = 5
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(204, 178)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(30, 13)
        Me.Label25.TabIndex = 170
        Me.Label25.Text = "/ oră"
        '
        'femailpass
        '
        Me.femailpass.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.femailpass.Location = New System.Drawing.Point(94, 70)
        Me.femailpass.Name = "femailpass"
        Me.femailpass.Size = New System.Drawing.Size(149, 20)
        Me.femailpass.TabIndex = 4
        Me.femailpass.UseSystemPasswordChar = True
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(139, 178)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(22, 13)
        Me.Label46.TabIndex = 174
        Me.Label46.Text = "/ zi"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 73)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 133
        Me.Label8.Text = "Parolă"
        '
        'fimap
        '
        Me.fimap.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.fimap.Location = New System.Drawing.Point(94, 112)
        Me.fimap.Name = "fimap"
        Me.fimap.Size = New System.Drawing.Size(149, 20)
        Me.fimap.TabIndex = 7
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 178)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(66, 13)
        Me.Label17.TabIndex = 168
        Me.Label17.Text = "Limită trimise"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(10, 115)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(67, 13)
        Me.Label14.TabIndex = 144
        Me.Label14.Text = "Server IMAP"
        '
        'LinkDetalii
        '
        Me.LinkDetalii.AutoSize = True
        Me.LinkDetalii.Location = New System.Drawing.Point(208, 199)
        Me.LinkDetalii.Name = "LinkDetalii"
        Me.LinkDetalii.Size = New System.Drawing.Size(36, 13)
        Me.LinkDetalii.TabIndex = 14
        Me.LinkDetalii.TabStop = True
        Me.LinkDetalii.Text = "Detalii"
        Me.LinkDetalii.Visible = False
        '
        'fimapport
        '
        Me.fimapport.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fimapport.FormattingEnabled = True
        Me.fimapport.Items.AddRange(New Object() {"143", "993"})
        Me.fimapport.Location = New System.Drawing.Point(244, 112)
        Me.fimapport.Name = "fimapport"
        Me.fimapport.Size = New System.Drawing.Size(50, 20)
        Me.fimapport.TabIndex = 8
        '
        'pweye
        '
        Me.pweye.AutoSize = True
        Me.pweye.Font = New System.Drawing.Font("Webdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.pweye.ForeColor = System.Drawing.Color.DarkGray
        Me.pweye.Location = New System.Drawing.Point(242, 69)
        Me.pweye.Name = "pweye"
        Me.pweye.Size = New System.Drawing.Size(31, 24)
        Me.pweye.TabIndex = 155
        Me.pweye.Text = "N"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 94)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(71, 13)
        Me.Label9.TabIndex = 136
        Me.Label9.Text = "Server SMTP"
        '
        'mailconn
        '
        Me.mailconn.Location = New System.Drawing.Point(94, 199)
        Me.mailconn.Name = "mailconn"
        Me.mailconn.Size = New System.Drawing.Size(200, 19)
        Me.mailconn.TabIndex = 163
        Me.mailconn.Text = "..."
        '
        'femail
        '
        Me.femail.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.femail.Location = New System.Drawing.Point(94, 7)
        Me.femail.Name = "femail"
        Me.femail.Size = New System.Drawing.Size(200, 20)
        Me.femail.TabIndex = 1
        '
        'freplyto
        '
        Me.freplyto.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.freplyto.Location = New System.Drawing.Point(94, 133)
        Me.freplyto.Name = "freplyto"
        Me.freplyto.Size = New System.Drawing.Size(200, 20)
        Me.freplyto.TabIndex = 9
        '
        'fadrsbcc
        '
        Me.fadrsbcc.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.fadrsbcc.Location = New System.Drawing.Point(94, 154)
        Me.fadrsbcc.Name = "fadrsbcc"
        Me.fadrsbcc.Size = New System.Drawing.Size(200, 20)
        Me.fadrsbcc.TabIndex = 10
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(11, 52)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(29, 13)
        Me.Label24.TabIndex = 148
        Me.Label24.Text = "User"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(10, 157)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(64, 13)
        Me.Label22.TabIndex = 147
        Me.Label22.Text = "Adresă BCC"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 136)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(60, 13)
        Me.Label10.TabIndex = 142
        Me.Label10.Text = "Răspuns la"
        '
        'femailuser
        '
        Me.femailuser.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.femailuser.Location = New System.Drawing.Point(94, 49)
        Me.femailuser.Name = "femailuser"
        Me.femailuser.Size = New System.Drawing.Size(149, 20)
        Me.femailuser.TabIndex = 3
        '
        'Linkppa
        '
        Me.Linkppa.AutoSize = True
        Me.Linkppa.Location = New System.Drawing.Point(53, 72)
        Me.Linkppa.Name = "Linkppa"
        Me.Linkppa.Size = New System.Drawing.Size(38, 13)
        Me.Linkppa.TabIndex = 186
        Me.Linkppa.TabStop = True
        Me.Linkppa.Text = "Obține"
        Me.Linkppa.Visible = False
        '
        'TabUserSMS
        '
        Me.TabUserSMS.Controls.Add(Me.vfsmssender)
        Me.TabUserSMS.Controls.Add(Me.fsmspass)
        Me.TabUserSMS.Controls.Add(Me.Label12)
        Me.TabUserSMS.Controls.Add(Me.fsmsgw)
        Me.TabUserSMS.Controls.Add(Me.Label39)
        Me.TabUserSMS.Controls.Add(Me.Label40)
        Me.TabUserSMS.Controls.Add(Me.fsmssender)
        Me.TabUserSMS.Controls.Add(Me.smspweye)
        Me.TabUserSMS.Controls.Add(Me.Label41)
        Me.TabUserSMS.Controls.Add(Me.fsmsuser)
        Me.TabUserSMS.Location = New System.Drawing.Point(4, 22)
        Me.TabUserSMS.Name = "TabUserSMS"
        Me.TabUserSMS.Padding = New System.Windows.Forms.Padding(3)
        Me.TabUserSMS.Size = New System.Drawing.Size(322, 274)
        Me.TabUserSMS.TabIndex = 2
        Me.TabUserSMS.Text = "SMS"
        Me.TabUserSMS.UseVisualStyleBackColor = True
        '
        'vfsmssender
        '
        Me.vfsmssender.Image = My.Resources.Resources.at
        Me.vfsmssender.Location = New System.Drawing.Point(246, 74)
        Me.vfsmssender.Name = "vfsmssender"
        Me.vfsmssender.Size = New System.Drawing.Size(16, 16)
        Me.vfsmssender.TabIndex = 179
        Me.vfsmssender.TabStop = False
        Me.vfsmssender.Tag = "3-11 caractere a-z, 0-9"
        Me.vfsmssender.Visible = False
        '
        'fsmspass
        '
        Me.fsmspass.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fsmspass.Location = New System.Drawing.Point(94, 50)
        Me.fsmspass.Name = "fsmspass"
        Me.fsmspass.Size = New System.Drawing.Size(149, 20)
        Me.fsmspass.TabIndex = 3
        Me.fsmspass.UseSystemPasswordChar = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(10, 10)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(49, 13)
        Me.Label12.TabIndex = 152
        Me.Label12.Text = "Gateway"
        '
        'fsmsgw
        '
        Me.fsmsgw.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fsmsgw.FormattingEnabled = True
        Me.fsmsgw.Items.AddRange(New Object() {"", "bulkgate.com", "calisero.ro", "seeme.ro", "sendsms.ro", "sendsmsgate.com", "smslink.ro", "smso.ro", "whosms.ro"})
        Me.fsmsgw.Location = New System.Drawing.Point(94, 7)
        Me.fsmsgw.Name = "fsmsgw"
        Me.fsmsgw.Size = New System.Drawing.Size(200, 21)
        Me.fsmsgw.TabIndex = 1
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(10, 29)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(74, 13)
        Me.Label39.TabIndex = 160
        Me.Label39.Text = "User Gateway"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(10, 50)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(82, 13)
        Me.Label40.TabIndex = 159
        Me.Label40.Text = "Parolă Gateway"
        '
        'fsmssender
        '
        Me.fsmssender.Location = New System.Drawing.Point(94, 71)
        Me.fsmssender.Name = "fsmssender"
        Me.fsmssender.Size = New System.Drawing.Size(149, 20)
        Me.fsmssender.TabIndex = 4
        '
        'smspweye
        '
        Me.smspweye.AutoSize = True
        Me.smspweye.Font = New System.Drawing.Font("Webdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.smspweye.ForeColor = System.Drawing.Color.DarkGray
        Me.smspweye.Location = New System.Drawing.Point(242, 49)
        Me.smspweye.Name = "smspweye"
        Me.smspweye.Size = New System.Drawing.Size(31, 24)
        Me.smspweye.TabIndex = 158
        Me.smspweye.Text = "N"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(10, 71)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(55, 13)
        Me.Label41.TabIndex = 162
        Me.Label41.Text = "Sender ID"
        '
        'fsmsuser
        '
        Me.fsmsuser.Location = New System.Drawing.Point(94, 29)
        Me.fsmsuser.Name = "fsmsuser"
        Me.fsmsuser.Size = New System.Drawing.Size(200, 20)
        Me.fsmsuser.TabIndex = 2
        '
        'TabAcces
        '
        Me.TabAcces.Controls.Add(Me.fvre)
        Me.TabAcces.Controls.Add(Me.fvmf)
        Me.TabAcces.Controls.Add(Me.sskey)
        Me.TabAcces.Controls.Add(Me.headcb)
        Me.TabAcces.Controls.Add(Me.DataGridView3)
        Me.TabAcces.Controls.Add(Me.fvdh)
        Me.TabAcces.Controls.Add(Me.fvde)
        Me.TabAcces.Controls.Add(Me.fvfa)
        Me.TabAcces.Controls.Add(Me.fvup)
        Me.TabAcces.Controls.Add(Me.fvtr)
        Me.TabAcces.Controls.Add(Me.fvcf)
        Me.TabAcces.Controls.Add(Me.fvsp)
        Me.TabAcces.Controls.Add(Me.fvet)
        Me.TabAcces.Controls.Add(Me.fvac)
        Me.TabAcces.Controls.Add(Me.fvem)
        Me.TabAcces.Location = New System.Drawing.Point(4, 22)
        Me.TabAcces.Name = "TabAcces"
        Me.TabAcces.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAcces.Size = New System.Drawing.Size(322, 274)
        Me.TabAcces.TabIndex = 3
        Me.TabAcces.Text = "Acces"
        Me.TabAcces.UseVisualStyleBackColor = True
        '
        'fvre
        '
        Me.fvre.AutoSize = True
        Me.fvre.Location = New System.Drawing.Point(132, 70)
        Me.fvre.Name = "fvre"
        Me.fvre.Size = New System.Drawing.Size(55, 17)
        Me.fvre.TabIndex = 12
        Me.fvre.Text = "Rețea"
        Me.fvre.UseVisualStyleBackColor = True
        '
        'fvmf
        '
        Me.fvmf.AutoSize = True
        Me.fvmf.Location = New System.Drawing.Point(179, 50)
        Me.fvmf.Name = "fvmf"
        Me.fvmf.Size = New System.Drawing.Size(66, 17)
        Me.fvmf.TabIndex = 9
        Me.fvmf.Text = "Modifică"
        Me.fvmf.UseVisualStyleBackColor = True
        '
        'sskey
        '
        Me.sskey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sskey.Image = My.Resources.Resources.magnifier
        Me.sskey.Location = New System.Drawing.Point(291, 253)
        Me.sskey.Name = "sskey"
        Me.sskey.Size = New System.Drawing.Size(16, 16)
        Me.sskey.TabIndex = 120
        Me.sskey.TabStop = False
        Me.sskey.Visible = False
        '
        'headcb
        '
        Me.headcb.AutoCheck = False
        Me.headcb.AutoSize = True
        Me.headcb.Location = New System.Drawing.Point(10, 94)
        Me.headcb.Name = "headcb"
        Me.headcb.Size = New System.Drawing.Size(15, 14)
        Me.headcb.TabIndex = 14
        Me.headcb.UseVisualStyleBackColor = True
        '
        'DataGridView3
        '
        Me.DataGridView3.AllowUserToAddRows = False
        Me.DataGridView3.AllowUserToDeleteRows = False
        Me.DataGridView3.AllowUserToResizeColumns = False
        Me.DataGridView3.AllowUserToResizeRows = False
        Me.DataGridView3.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView3.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.nume, Me.cif})
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView3.DefaultCellStyle = DataGridViewCellStyle10
        Me.DataGridView3.GridColor = System.Drawing.Color.White
        Me.DataGridView3.Location = New System.Drawing.Point(7, 89)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.ReadOnly = True
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.RowHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridView3.RowHeadersVisible = False
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.LightGray
        Me.DataGridView3.RowsDefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridView3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView3.ShowCellToolTips = False
        Me.DataGridView3.Size = New System.Drawing.Size(298, 178)
        Me.DataGridView3.TabIndex = 13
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
        'nume
        '
        Me.nume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.nume.FillWeight = 50.0!
        Me.nume.HeaderText = "Nume"
        Me.nume.Name = "nume"
        Me.nume.ReadOnly = True
        '
        'cif
        '
        Me.cif.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cif.FillWeight = 56.0!
        Me.cif.HeaderText = "CIF"
        Me.cif.Name = "cif"
        Me.cif.ReadOnly = True
        Me.cif.Width = 56
        '
        'fvdh
        '
        Me.fvdh.AutoSize = True
        Me.fvdh.Location = New System.Drawing.Point(76, 10)
        Me.fvdh.Name = "fvdh"
        Me.fvdh.Size = New System.Drawing.Size(52, 17)
        Me.fvdh.TabIndex = 2
        Me.fvdh.Text = "D112"
        Me.fvdh.UseVisualStyleBackColor = True
        '
        'fvde
        '
        Me.fvde.AutoSize = True
        Me.fvde.Location = New System.Drawing.Point(10, 10)
        Me.fvde.Name = "fvde"
        Me.fvde.Size = New System.Drawing.Size(70, 17)
        Me.fvde.TabIndex = 1
        Me.fvde.Text = "Declarații"
        Me.fvde.UseVisualStyleBackColor = True
        '
        'fvfa
        '
        Me.fvfa.AutoSize = True
        Me.fvfa.Location = New System.Drawing.Point(10, 30)
        Me.fvfa.Name = "fvfa"
        Me.fvfa.Size = New System.Drawing.Size(58, 17)
        Me.fvfa.TabIndex = 3
        Me.fvfa.Text = "Facturi"
        Me.fvfa.UseVisualStyleBackColor = True
        '
        'fvup
        '
        Me.fvup.AutoSize = True
        Me.fvup.Location = New System.Drawing.Point(10, 70)
        Me.fvup.Name = "fvup"
        Me.fvup.Size = New System.Drawing.Size(109, 17)
        Me.fvup.TabIndex = 5
        Me.fvup.Text = "Încarcă fișiere noi"
        Me.fvup.UseVisualStyleBackColor = True
        '
        'fvtr
        '
        Me.fvtr.AutoSize = True
        Me.fvtr.Location = New System.Drawing.Point(10, 50)
        Me.fvtr.Name = "fvtr"
        Me.fvtr.Size = New System.Drawing.Size(82, 17)
        Me.fvtr.TabIndex = 4
        Me.fvtr.Text = "Transporturi"
        Me.fvtr.UseVisualStyleBackColor = True
        '
        'fvcf
        '
        Me.fvcf.AutoSize = True
        Me.fvcf.Location = New System.Drawing.Point(132, 50)
        Me.fvcf.Name = "fvcf"
        Me.fvcf.Size = New System.Drawing.Size(51, 17)
        Me.fvcf.TabIndex = 8
        Me.fvcf.Text = "Firme"
        Me.fvcf.UseVisualStyleBackColor = True
        '
        'fvsp
        '
        Me.fvsp.AutoSize = True
        Me.fvsp.Location = New System.Drawing.Point(132, 10)
        Me.fvsp.Name = "fvsp"
        Me.fvsp.Size = New System.Drawing.Size(47, 17)
        Me.fvsp.TabIndex = 6
        Me.fvsp.Text = "SPV"
        Me.fvsp.UseVisualStyleBackColor = True
        '
        'fvet
        '
        Me.fvet.AutoSize = True
        Me.fvet.Location = New System.Drawing.Point(236, 29)
        Me.fvet.Name = "fvet"
        Me.fvet.Size = New System.Drawing.Size(60, 17)
        Me.fvet.TabIndex = 11
        Me.fvet.Text = "Outbox"
        Me.fvet.UseVisualStyleBackColor = True
        '
        'fvac
        '
        Me.fvac.AutoSize = True
        Me.fvac.Location = New System.Drawing.Point(132, 30)
        Me.fvac.Name = "fvac"
        Me.fvac.Size = New System.Drawing.Size(66, 17)
        Me.fvac.TabIndex = 7
        Me.fvac.Text = "Activități"
        Me.fvac.UseVisualStyleBackColor = True
        '
        'fvem
        '
        Me.fvem.AutoSize = True
        Me.fvem.Location = New System.Drawing.Point(236, 10)
        Me.fvem.Name = "fvem"
        Me.fvem.Size = New System.Drawing.Size(52, 17)
        Me.fvem.TabIndex = 10
        Me.fvem.Text = "Inbox"
        Me.fvem.UseVisualStyleBackColor = True
        '
        'btnrevocareuser
        '
        Me.btnrevocareuser.Location = New System.Drawing.Point(174, 307)
        Me.btnrevocareuser.Name = "btnrevocareuser"
        Me.btnrevocareuser.Size = New System.Drawing.Size(90, 22)
        Me.btnrevocareuser.TabIndex = 3
        Me.btnrevocareuser.Text = "Revocare"
        Me.btnrevocareuser.UseVisualStyleBackColor = True
        '
        'btnsaveuser
        '
        Me.btnsaveuser.Location = New System.Drawing.Point(85, 307)
        Me.btnsaveuser.Name = "btnsaveuser"
        Me.btnsaveuser.Size = New System.Drawing.Size(90, 22)
        Me.btnsaveuser.TabIndex = 2
        Me.btnsaveuser.Text = "Salvează user"
        Me.btnsaveuser.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.White
        Me.TabPage4.Controls.Add(Me.btndefacc)
        Me.TabPage4.Controls.Add(Me.extcopy)
        Me.TabPage4.Controls.Add(Me.Panel4)
        Me.TabPage4.Controls.Add(Me.btnaddacc)
        Me.TabPage4.Controls.Add(Me.DataGridView4)
        Me.TabPage4.Location = New System.Drawing.Point(80, 0)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(624, 335)
        Me.TabPage4.TabIndex = 5
        Me.TabPage4.Text = "Signer"
        '
        'btndefacc
        '
        Me.btndefacc.Image = My.Resources.Resources.wrench
        Me.btndefacc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btndefacc.Location = New System.Drawing.Point(146, 302)
        Me.btndefacc.Name = "btndefacc"
        Me.btndefacc.Size = New System.Drawing.Size(105, 24)
        Me.btndefacc.TabIndex = 166
        Me.btndefacc.Text = "     Modifică implicit"
        Me.btndefacc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btndefacc.UseVisualStyleBackColor = True
        '
        'extcopy
        '
        Me.extcopy.Image = My.Resources.Resources.copy
        Me.extcopy.Location = New System.Drawing.Point(292, 305)
        Me.extcopy.Name = "extcopy"
        Me.extcopy.Size = New System.Drawing.Size(16, 16)
        Me.extcopy.TabIndex = 165
        Me.extcopy.TabStop = False
        Me.extcopy.Visible = False
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label20)
        Me.Panel4.Controls.Add(Me.accemodel)
        Me.Panel4.Controls.Add(Me.btnmodopen)
        Me.Panel4.Controls.Add(Me.accnume)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.accsignkey)
        Me.Panel4.Controls.Add(Me.Label45)
        Me.Panel4.Controls.Add(Me.Label43)
        Me.Panel4.Controls.Add(Me.accsumcrt)
        Me.Panel4.Controls.Add(Me.acctip)
        Me.Panel4.Controls.Add(Me.Label42)
        Me.Panel4.Controls.Add(Me.acccifcrt)
        Me.Panel4.Controls.Add(Me.btnrevocareacc)
        Me.Panel4.Controls.Add(Me.btnsaveacc)
        Me.Panel4.Controls.Add(Me.Label44)
        Me.Panel4.Controls.Add(Me.accsigpz)
        Me.Panel4.Controls.Add(Me.accanvas)
        Me.Panel4.Location = New System.Drawing.Point(314, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(308, 332)
        Me.Panel4.TabIndex = 6
        Me.Panel4.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 187)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(74, 13)
        Me.Label20.TabIndex = 169
        Me.Label20.Text = "Email notificări"
        '
        'accemodel
        '
        Me.accemodel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.accemodel.FormattingEnabled = True
        Me.accemodel.Items.AddRange(New Object() {"Email declarații", "Email plăți", "Email facturi", "Email transporturi", "Email spv", "Email rapoarte", "Email notificări", "SMS plăți", "SMS notificări"})
        Me.accemodel.Location = New System.Drawing.Point(99, 184)
        Me.accemodel.Name = "accemodel"
        Me.accemodel.Size = New System.Drawing.Size(200, 21)
        Me.accemodel.TabIndex = 168
        '
        'btnmodopen
        '
        Me.btnmodopen.Image = My.Resources.Resources.pdf
        Me.btnmodopen.Location = New System.Drawing.Point(8, 302)
        Me.btnmodopen.Name = "btnmodopen"
        Me.btnmodopen.Size = New System.Drawing.Size(16, 16)
        Me.btnmodopen.TabIndex = 166
        Me.btnmodopen.TabStop = False
        Me.btnmodopen.Visible = False
        '
        'accnume
        '
        Me.accnume.Location = New System.Drawing.Point(99, 8)
        Me.accnume.Name = "accnume"
        Me.accnume.Size = New System.Drawing.Size(200, 20)
        Me.accnume.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 13)
        Me.Label3.TabIndex = 167
        Me.Label3.Text = "Denumire model"
        '
        'accsignkey
        '
        Me.accsignkey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.accsignkey.FormattingEnabled = True
        Me.accsignkey.Items.AddRange(New Object() {"", "bulkgate.com", "calisero.ro", "seeme.ro", "sendsms.ro", "sendsmsgate.com", "smslink.ro", "smso.ro", "whosms.ro"})
        Me.accsignkey.Location = New System.Drawing.Point(99, 95)
        Me.accsignkey.Name = "accsignkey"
        Me.accsignkey.Size = New System.Drawing.Size(200, 21)
        Me.accsignkey.TabIndex = 5
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(6, 98)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(90, 13)
        Me.Label45.TabIndex = 158
        Me.Label45.Text = "Poziție semnătură"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(6, 76)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(70, 13)
        Me.Label43.TabIndex = 157
        Me.Label43.Text = "Sumă factură"
        '
        'accsumcrt
        '
        Me.accsumcrt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.accsumcrt.FormattingEnabled = True
        Me.accsumcrt.Items.AddRange(New Object() {"", "bulkgate.com", "calisero.ro", "seeme.ro", "sendsms.ro", "sendsmsgate.com", "smslink.ro", "smso.ro", "whosms.ro"})
        Me.accsumcrt.Location = New System.Drawing.Point(99, 73)
        Me.accsumcrt.Name = "accsumcrt"
        Me.accsumcrt.Size = New System.Drawing.Size(200, 21)
        Me.accsumcrt.TabIndex = 4
        '
        'acctip
        '
        Me.acctip.DropDownWidth = 350
        Me.acctip.FormattingEnabled = True
        Me.acctip.Location = New System.Drawing.Point(99, 29)
        Me.acctip.Name = "acctip"
        Me.acctip.Size = New System.Drawing.Size(200, 21)
        Me.acctip.TabIndex = 2
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(6, 32)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(88, 13)
        Me.Label42.TabIndex = 154
        Me.Label42.Text = "Expresie comună"
        '
        'acccifcrt
        '
        Me.acccifcrt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.acccifcrt.FormattingEnabled = True
        Me.acccifcrt.Items.AddRange(New Object() {"", "bulkgate.com", "calisero.ro", "seeme.ro", "sendsms.ro", "sendsmsgate.com", "smslink.ro", "smso.ro", "whosms.ro"})
        Me.acccifcrt.Location = New System.Drawing.Point(99, 51)
        Me.acccifcrt.Name = "acccifcrt"
        Me.acccifcrt.Size = New System.Drawing.Size(200, 21)
        Me.acccifcrt.TabIndex = 3
        '
        'btnrevocareacc
        '
        Me.btnrevocareacc.Location = New System.Drawing.Point(163, 301)
        Me.btnrevocareacc.Name = "btnrevocareacc"
        Me.btnrevocareacc.Size = New System.Drawing.Size(90, 22)
        Me.btnrevocareacc.TabIndex = 11
        Me.btnrevocareacc.Text = "Revocare"
        Me.btnrevocareacc.UseVisualStyleBackColor = True
        '
        'btnsaveacc
        '
        Me.btnsaveacc.Location = New System.Drawing.Point(74, 301)
        Me.btnsaveacc.Name = "btnsaveacc"
        Me.btnsaveacc.Size = New System.Drawing.Size(90, 22)
        Me.btnsaveacc.TabIndex = 10
        Me.btnsaveacc.Text = "Salvează model"
        Me.btnsaveacc.UseVisualStyleBackColor = True
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(6, 54)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(72, 13)
        Me.Label44.TabIndex = 152
        Me.Label44.Text = "CIF destinatar"
        '
        'accsigpz
        '
        Me.accsigpz.BackColor = System.Drawing.Color.Red
        Me.accsigpz.Location = New System.Drawing.Point(143, 121)
        Me.accsigpz.Name = "accsigpz"
        Me.accsigpz.Size = New System.Drawing.Size(11, 3)
        Me.accsigpz.TabIndex = 166
        '
        'accanvas
        '
        Me.accanvas.BackColor = System.Drawing.Color.White
        Me.accanvas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.accanvas.Location = New System.Drawing.Point(160, 120)
        Me.accanvas.Name = "accanvas"
        Me.accanvas.Size = New System.Drawing.Size(40, 60)
        Me.accanvas.TabIndex = 6
        '
        'btnaddacc
        '
        Me.btnaddacc.Image = My.Resources.Resources.asterisk
        Me.btnaddacc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnaddacc.Location = New System.Drawing.Point(47, 302)
        Me.btnaddacc.Name = "btnaddacc"
        Me.btnaddacc.Size = New System.Drawing.Size(100, 24)
        Me.btnaddacc.TabIndex = 4
        Me.btnaddacc.Text = "     Adaugă model"
        Me.btnaddacc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnaddacc.UseVisualStyleBackColor = True
        '
        'DataGridView4
        '
        Me.DataGridView4.AllowUserToAddRows = False
        Me.DataGridView4.AllowUserToDeleteRows = False
        Me.DataGridView4.AllowUserToResizeRows = False
        Me.DataGridView4.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView4.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView4.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView4.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView4.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ackey, Me.acnume, Me.acsign, Me.acemail})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView4.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView4.GridColor = System.Drawing.Color.White
        Me.DataGridView4.Location = New System.Drawing.Point(3, 3)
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
        DataGridViewCellStyle16.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView4.RowsDefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridView4.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView4.ShowCellToolTips = False
        Me.DataGridView4.Size = New System.Drawing.Size(305, 293)
        Me.DataGridView4.TabIndex = 3
        Me.DataGridView4.TabStop = False
        '
        'ackey
        '
        Me.ackey.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ackey.HeaderText = "key"
        Me.ackey.Name = "ackey"
        Me.ackey.ReadOnly = True
        Me.ackey.Visible = False
        '
        'acnume
        '
        Me.acnume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.acnume.HeaderText = "Denumire model"
        Me.acnume.Name = "acnume"
        Me.acnume.ReadOnly = True
        '
        'acsign
        '
        Me.acsign.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acsign.FillWeight = 90.0!
        Me.acsign.HeaderText = "Semnare"
        Me.acsign.Name = "acsign"
        Me.acsign.ReadOnly = True
        Me.acsign.Width = 90
        '
        'acemail
        '
        Me.acemail.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.acemail.FillWeight = 90.0!
        Me.acemail.HeaderText = "Email notificări"
        Me.acemail.Name = "acemail"
        Me.acemail.ReadOnly = True
        Me.acemail.Width = 90
        '
        'Dialog5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 361)
        Me.Controls.Add(Me.tuser)
        Me.Controls.Add(Me.DotNetBarTabcontrol1)
        Me.Controls.Add(Me.loading)
        Me.Controls.Add(Me.Label16)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog5"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxveBex - Setări aplicație"
        CType(Me.loading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuUser.ResumeLayout(False)
        Me.MenuAcs.ResumeLayout(False)
        Me.MenuHtm.ResumeLayout(False)
        Me.DotNetBarTabcontrol1.ResumeLayout(False)
        Me.TabPage0.ResumeLayout(False)
        Me.TabPage0.PerformLayout()
        Me.GroupSec.ResumeLayout(False)
        Me.GroupSec.PerformLayout()
        CType(Me.connsec, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDB.ResumeLayout(False)
        Me.GroupDB.PerformLayout()
        CType(Me.resetlastdump, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.conncopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.conndefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupManualEx.ResumeLayout(False)
        Me.GroupManualEx.PerformLayout()
        CType(Me.vvcifs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupImport.ResumeLayout(False)
        Me.GroupImport.PerformLayout()
        CType(Me.vsfolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sfolderreset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupPDF.ResumeLayout(False)
        Me.GroupPDF.PerformLayout()
        CType(Me.vtfolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.formattrdefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fpantr.ResumeLayout(False)
        CType(Me.tfolderreset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.formatfadefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fpanfa.ResumeLayout(False)
        CType(Me.formatrecpdefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fpanrecp.ResumeLayout(False)
        CType(Me.formdshelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.formatspvfdefault, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.formatdecldefault, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fpanspv.ResumeLayout(False)
        Me.fpandecl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.iofoldererr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iofolderreset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.elimit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.theprmm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupONRC.ResumeLayout(False)
        Me.GroupONRC.PerformLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.TabUser.ResumeLayout(False)
        Me.TabUserGeneral.ResumeLayout(False)
        Me.TabUserGeneral.PerformLayout()
        CType(Me.vfemailnume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfuserid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabUserEmail.ResumeLayout(False)
        Me.TabUserEmail.PerformLayout()
        CType(Me.vfemailpass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfimapport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfsmtpport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfimap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfsmtp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfadrsbcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfreplyto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfemail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fetlimz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fetlimm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fetlimh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabUserSMS.ResumeLayout(False)
        Me.TabUserSMS.PerformLayout()
        CType(Me.vfsmssender, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAcces.ResumeLayout(False)
        Me.TabAcces.PerformLayout()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        CType(Me.extcopy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.btnmodopen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
