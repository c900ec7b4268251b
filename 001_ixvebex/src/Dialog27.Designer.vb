Partial Class Dialog27
    Inherits System.Windows.Forms.Form

    'NOTA: Urmatoarea procedura este ceruta de Windows Form Designer
    'Poate fi modificata folosind Windows Form Designer.  
    'Nu o modificati folosind editorul de cod.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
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
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenunotificariAnterioare = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ModificanotificareAnterioara = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergenotificareAnterioara = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenudocumenteTransport = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ModificadocumentTransport = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergedocumentTransport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenubunuriTransportate = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ModificabunTransportat = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergebunTransportat = New System.Windows.Forms.ToolStripMenuItem()
        Me.DotNetBarTabcontrol1 = New ixvebex.DotNetBarTabcontrol()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.PaneldocumenteTransport = New System.Windows.Forms.Panel()
        Me.vobservatiiDocument = New System.Windows.Forms.PictureBox()
        Me.dataDocument = New System.Windows.Forms.DateTimePicker()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.tipDocument = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.numarDocument = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.observatiiDocument = New System.Windows.Forms.TextBox()
        Me.btnCanceldocumentTransport = New System.Windows.Forms.Button()
        Me.btnSavedocumentTransport = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.vDataGridView2 = New System.Windows.Forms.PictureBox()
        Me.btnAdddocumentTransport = New System.Windows.Forms.Button()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.col_tipDocument = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_tipDocumentText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_numarDocument = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_dataDocument = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_observatii = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.vdataTransport = New System.Windows.Forms.PictureBox()
        Me.vcodTaraOrgTransport = New System.Windows.Forms.PictureBox()
        Me.dataTransport = New System.Windows.Forms.DateTimePicker()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.vnrRemorca2 = New System.Windows.Forms.PictureBox()
        Me.nrRemorca2 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.vnrRemorca1 = New System.Windows.Forms.PictureBox()
        Me.nrRemorca1 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.vnrVehicul = New System.Windows.Forms.PictureBox()
        Me.nrVehicul = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.vdenumireOrgTransport = New System.Windows.Forms.PictureBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.denumireOrgTransport = New System.Windows.Forms.TextBox()
        Me.vcodOrgTransport = New System.Windows.Forms.PictureBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.codOrgTransport = New System.Windows.Forms.TextBox()
        Me.codTaraOrgTransport = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.vpartenerComercialcodTara = New System.Windows.Forms.PictureBox()
        Me.vpartenerComercialdenumire = New System.Windows.Forms.PictureBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.partenerComercialdenumire = New System.Windows.Forms.TextBox()
        Me.vpartenerComercialcod = New System.Windows.Forms.PictureBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.partenerComercialcod = New System.Windows.Forms.TextBox()
        Me.partenerComercialcodTara = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PanelnotificariAnterioare = New System.Windows.Forms.Panel()
        Me.notificareAnterioaraobservatii = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.notificareAnterioararefDeclarant = New System.Windows.Forms.TextBox()
        Me.vnotificareAnterioaraUIT = New System.Windows.Forms.PictureBox()
        Me.btnCancelnotificareAnterioara = New System.Windows.Forms.Button()
        Me.btnSavenotificareAnterioara = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.notificareAnterioaraUIT = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.col_notificareAnterioaraUIT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_notificareAnterioararefDeclarant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_notificareAnterioaraobservatii = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnAddnotificareAnterioara = New System.Windows.Forms.Button()
        Me.vcorectieUIT = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.corectieUIT = New System.Windows.Forms.TextBox()
        Me.declPostAvarie = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.refDeclarant = New System.Windows.Forms.TextBox()
        Me.vcodDeclarant = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.codDeclarant = New System.Windows.Forms.TextBox()
        Me.codTipOperatiune = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.FinalTraseu = New System.Windows.Forms.GroupBox()
        Me.vFinalcodPostal = New System.Windows.Forms.PictureBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.FinalalteInfo = New System.Windows.Forms.TextBox()
        Me.FinalcodPostal = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Finalapartament = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Finaletaj = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Finalscara = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Finalbloc = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Finalnumar = New System.Windows.Forms.TextBox()
        Me.vFinaldenumireStrada = New System.Windows.Forms.PictureBox()
        Me.vFinaldenumireLocalitate = New System.Windows.Forms.PictureBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.FinaldenumireStrada = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.FinaldenumireLocalitate = New System.Windows.Forms.TextBox()
        Me.FinalcodJudet = New System.Windows.Forms.ComboBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.vFinalTraseu = New System.Windows.Forms.PictureBox()
        Me.FinalcodBirouVamal = New System.Windows.Forms.ComboBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.FinalcodPtf = New System.Windows.Forms.ComboBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.StartTraseu = New System.Windows.Forms.GroupBox()
        Me.vStartcodPostal = New System.Windows.Forms.PictureBox()
        Me.vStartTraseu = New System.Windows.Forms.PictureBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.StartcodPostal = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.StartalteInfo = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Startapartament = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Startetaj = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Startscara = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Startbloc = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Startnumar = New System.Windows.Forms.TextBox()
        Me.vStartdenumireStrada = New System.Windows.Forms.PictureBox()
        Me.vStartdenumireLocalitate = New System.Windows.Forms.PictureBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.StartdenumireStrada = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.StartdenumireLocalitate = New System.Windows.Forms.TextBox()
        Me.StartcodJudet = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.StartcodBirouVamal = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.StartcodPtf = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.PanelbunuriTransportate = New System.Windows.Forms.Panel()
        Me.DataGridView10 = New System.Windows.Forms.DataGridView()
        Me.col_sgKey = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_sgName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_sgCodTarifar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vvaloareLeiFaraTva = New System.Windows.Forms.PictureBox()
        Me.vgreutateNeta = New System.Windows.Forms.PictureBox()
        Me.vgreutateBruta = New System.Windows.Forms.PictureBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.refDeclarantMarfa = New System.Windows.Forms.TextBox()
        Me.greutateNeta = New System.Windows.Forms.NumericUpDown()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.vcodTarifar = New System.Windows.Forms.PictureBox()
        Me.vcantitate = New System.Windows.Forms.PictureBox()
        Me.vdenumireMarfa = New System.Windows.Forms.PictureBox()
        Me.btnCancelbunTransportat = New System.Windows.Forms.Button()
        Me.btnSavebunTransportat = New System.Windows.Forms.Button()
        Me.codScopOperatiune = New System.Windows.Forms.ComboBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.valoareLeiFaraTva = New System.Windows.Forms.NumericUpDown()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.greutateBruta = New System.Windows.Forms.NumericUpDown()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.codUnitateMasura = New System.Windows.Forms.ComboBox()
        Me.cantitate = New System.Windows.Forms.NumericUpDown()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.codTarifar = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.denumireMarfa = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.btnAddbunTransportat = New System.Windows.Forms.Button()
        Me.DataGridView3 = New System.Windows.Forms.DataGridView()
        Me.col_denumireMarfa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_codScopOperatiune = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_cantitate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_codUnitateMasura = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_codUnitateMasuraText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_greutateNeta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_greutateBruta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_valoareLeiFaraTva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_codTarifar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.col_refDeclarant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vDataGridView3 = New System.Windows.Forms.PictureBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnExportXML = New System.Windows.Forms.Button()
        Me.btnImportXML = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.VerifyRez = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.GreutateBrutaTotala = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.ValoareLeiTotala = New System.Windows.Forms.Label()
        Me.MenunotificariAnterioare.SuspendLayout()
        Me.MenudocumenteTransport.SuspendLayout()
        Me.MenubunuriTransportate.SuspendLayout()
        Me.DotNetBarTabcontrol1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.PaneldocumenteTransport.SuspendLayout()
        CType(Me.vobservatiiDocument, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vDataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.vdataTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vcodTaraOrgTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vnrRemorca2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vnrRemorca1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vnrVehicul, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vdenumireOrgTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vcodOrgTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.vpartenerComercialcodTara, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vpartenerComercialdenumire, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vpartenerComercialcod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.PanelnotificariAnterioare.SuspendLayout()
        CType(Me.vnotificareAnterioaraUIT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vcorectieUIT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vcodDeclarant, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.FinalTraseu.SuspendLayout()
        CType(Me.vFinalcodPostal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vFinaldenumireStrada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vFinaldenumireLocalitate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vFinalTraseu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StartTraseu.SuspendLayout()
        CType(Me.vStartcodPostal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vStartTraseu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vStartdenumireStrada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vStartdenumireLocalitate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.PanelbunuriTransportate.SuspendLayout()
        CType(Me.DataGridView10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vvaloareLeiFaraTva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vgreutateNeta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vgreutateBruta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.greutateNeta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vcodTarifar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vcantitate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vdenumireMarfa, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.valoareLeiFaraTva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.greutateBruta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cantitate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vDataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenunotificariAnterioare
        '
        Me.MenunotificariAnterioare.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModificanotificareAnterioara, Me.StergenotificareAnterioara})
        Me.MenunotificariAnterioare.Name = "MenuFirma"
        Me.MenunotificariAnterioare.Size = New System.Drawing.Size(122, 48)
        '
        'ModificanotificareAnterioara
        '
        Me.ModificanotificareAnterioara.Image = Global.ixvebex.My.Resources.Resources.wrench
        Me.ModificanotificareAnterioara.Name = "ModificanotificareAnterioara"
        Me.ModificanotificareAnterioara.Size = New System.Drawing.Size(121, 22)
        Me.ModificanotificareAnterioara.Text = "Modifică"
        '
        'StergenotificareAnterioara
        '
        Me.StergenotificareAnterioara.Image = Global.ixvebex.My.Resources.Resources.cross
        Me.StergenotificareAnterioara.Name = "StergenotificareAnterioara"
        Me.StergenotificareAnterioara.Size = New System.Drawing.Size(121, 22)
        Me.StergenotificareAnterioara.Text = "Șterge"
        '
        'MenudocumenteTransport
        '
        Me.MenudocumenteTransport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModificadocumentTransport, Me.StergedocumentTransport})
        Me.MenudocumenteTransport.Name = "MenuFirma"
        Me.MenudocumenteTransport.Size = New System.Drawing.Size(122, 48)
        '
        'ModificadocumentTransport
        '
        Me.ModificadocumentTransport.Image = Global.ixvebex.My.Resources.Resources.wrench
        Me.ModificadocumentTransport.Name = "ModificadocumentTransport"
        Me.ModificadocumentTransport.Size = New System.Drawing.Size(121, 22)
        Me.ModificadocumentTransport.Text = "Modifică"
        '
        'StergedocumentTransport
        '
        Me.StergedocumentTransport.Image = Global.ixvebex.My.Resources.Resources.cross
        Me.StergedocumentTransport.Name = "StergedocumentTransport"
        Me.StergedocumentTransport.Size = New System.Drawing.Size(121, 22)
        Me.StergedocumentTransport.Text = "Șterge"
        '
        'MenubunuriTransportate
        '
        Me.MenubunuriTransportate.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModificabunTransportat, Me.StergebunTransportat})
        Me.MenubunuriTransportate.Name = "MenuFirma"
        Me.MenubunuriTransportate.Size = New System.Drawing.Size(122, 48)
        '
        'ModificabunTransportat
        '
        Me.ModificabunTransportat.Image = Global.ixvebex.My.Resources.Resources.wrench
        Me.ModificabunTransportat.Name = "ModificabunTransportat"
        Me.ModificabunTransportat.Size = New System.Drawing.Size(121, 22)
        Me.ModificabunTransportat.Text = "Modifică"
        '
        'StergebunTransportat
        '
        Me.StergebunTransportat.Image = Global.ixvebex.My.Resources.Resources.cross
        Me.StergebunTransportat.Name = "StergebunTransportat"
        Me.StergebunTransportat.Size = New System.Drawing.Size(121, 22)
        Me.StergebunTransportat.Text = "Șterge"
        '
        'DotNetBarTabcontrol1
        '
        Me.DotNetBarTabcontrol1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage1)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage2)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage3)
        Me.DotNetBarTabcontrol1.Controls.Add(Me.TabPage4)
        Me.DotNetBarTabcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DotNetBarTabcontrol1.ItemSize = New System.Drawing.Size(44, 120)
        Me.DotNetBarTabcontrol1.Location = New System.Drawing.Point(0, 0)
        Me.DotNetBarTabcontrol1.Multiline = True
        Me.DotNetBarTabcontrol1.Name = "DotNetBarTabcontrol1"
        Me.DotNetBarTabcontrol1.SelectedIndex = 0
        Me.DotNetBarTabcontrol1.Size = New System.Drawing.Size(849, 501)
        Me.DotNetBarTabcontrol1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.DotNetBarTabcontrol1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.White
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(124, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(725, 501)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Identificare"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.PaneldocumenteTransport)
        Me.GroupBox4.Controls.Add(Me.vDataGridView2)
        Me.GroupBox4.Controls.Add(Me.btnAdddocumentTransport)
        Me.GroupBox4.Controls.Add(Me.DataGridView2)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 281)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(707, 139)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Documente transport"
        '
        'PaneldocumenteTransport
        '
        Me.PaneldocumenteTransport.Controls.Add(Me.vobservatiiDocument)
        Me.PaneldocumenteTransport.Controls.Add(Me.dataDocument)
        Me.PaneldocumenteTransport.Controls.Add(Me.Label22)
        Me.PaneldocumenteTransport.Controls.Add(Me.tipDocument)
        Me.PaneldocumenteTransport.Controls.Add(Me.Label21)
        Me.PaneldocumenteTransport.Controls.Add(Me.numarDocument)
        Me.PaneldocumenteTransport.Controls.Add(Me.Label20)
        Me.PaneldocumenteTransport.Controls.Add(Me.observatiiDocument)
        Me.PaneldocumenteTransport.Controls.Add(Me.btnCanceldocumentTransport)
        Me.PaneldocumenteTransport.Controls.Add(Me.btnSavedocumentTransport)
        Me.PaneldocumenteTransport.Controls.Add(Me.Label19)
        Me.PaneldocumenteTransport.Location = New System.Drawing.Point(1, 39)
        Me.PaneldocumenteTransport.Name = "PaneldocumenteTransport"
        Me.PaneldocumenteTransport.Size = New System.Drawing.Size(705, 97)
        Me.PaneldocumenteTransport.TabIndex = 166
        Me.PaneldocumenteTransport.Visible = False
        '
        'vobservatiiDocument
        '
        Me.vobservatiiDocument.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vobservatiiDocument.Location = New System.Drawing.Point(327, 27)
        Me.vobservatiiDocument.Name = "vobservatiiDocument"
        Me.vobservatiiDocument.Size = New System.Drawing.Size(16, 16)
        Me.vobservatiiDocument.TabIndex = 189
        Me.vobservatiiDocument.TabStop = False
        Me.vobservatiiDocument.Visible = False
        '
        'dataDocument
        '
        Me.dataDocument.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dataDocument.Location = New System.Drawing.Point(480, 23)
        Me.dataDocument.MinDate = New Date(2022, 1, 1, 0, 0, 0, 0)
        Me.dataDocument.Name = "dataDocument"
        Me.dataDocument.Size = New System.Drawing.Size(200, 20)
        Me.dataDocument.TabIndex = 4
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(362, 26)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(34, 13)
        Me.Label22.TabIndex = 190
        Me.Label22.Text = "Data"
        '
        'tipDocument
        '
        Me.tipDocument.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tipDocument.FormattingEnabled = True
        Me.tipDocument.Location = New System.Drawing.Point(124, 2)
        Me.tipDocument.Name = "tipDocument"
        Me.tipDocument.Size = New System.Drawing.Size(200, 21)
        Me.tipDocument.TabIndex = 1
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(362, 5)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(38, 13)
        Me.Label21.TabIndex = 39
        Me.Label21.Text = "Număr"
        '
        'numarDocument
        '
        Me.numarDocument.Location = New System.Drawing.Point(480, 2)
        Me.numarDocument.Name = "numarDocument"
        Me.numarDocument.Size = New System.Drawing.Size(200, 20)
        Me.numarDocument.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 26)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(110, 13)
        Me.Label20.TabIndex = 37
        Me.Label20.Text = "Observații / Descriere"
        '
        'observatiiDocument
        '
        Me.observatiiDocument.Location = New System.Drawing.Point(124, 24)
        Me.observatiiDocument.Name = "observatiiDocument"
        Me.observatiiDocument.Size = New System.Drawing.Size(200, 20)
        Me.observatiiDocument.TabIndex = 2
        '
        'btnCanceldocumentTransport
        '
        Me.btnCanceldocumentTransport.Location = New System.Drawing.Point(352, 44)
        Me.btnCanceldocumentTransport.Name = "btnCanceldocumentTransport"
        Me.btnCanceldocumentTransport.Size = New System.Drawing.Size(68, 22)
        Me.btnCanceldocumentTransport.TabIndex = 6
        Me.btnCanceldocumentTransport.Text = "Renunță"
        Me.btnCanceldocumentTransport.UseVisualStyleBackColor = True
        '
        'btnSavedocumentTransport
        '
        Me.btnSavedocumentTransport.Location = New System.Drawing.Point(285, 44)
        Me.btnSavedocumentTransport.Name = "btnSavedocumentTransport"
        Me.btnSavedocumentTransport.Size = New System.Drawing.Size(68, 22)
        Me.btnSavedocumentTransport.TabIndex = 5
        Me.btnSavedocumentTransport.Text = "Salvează"
        Me.btnSavedocumentTransport.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(6, 5)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(84, 13)
        Me.Label19.TabIndex = 32
        Me.Label19.Text = "Tip document"
        '
        'vDataGridView2
        '
        Me.vDataGridView2.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vDataGridView2.Location = New System.Drawing.Point(685, 22)
        Me.vDataGridView2.Name = "vDataGridView2"
        Me.vDataGridView2.Size = New System.Drawing.Size(16, 16)
        Me.vDataGridView2.TabIndex = 167
        Me.vDataGridView2.TabStop = False
        Me.vDataGridView2.Visible = False
        '
        'btnAdddocumentTransport
        '
        Me.btnAdddocumentTransport.Location = New System.Drawing.Point(7, 113)
        Me.btnAdddocumentTransport.Name = "btnAdddocumentTransport"
        Me.btnAdddocumentTransport.Size = New System.Drawing.Size(68, 23)
        Me.btnAdddocumentTransport.TabIndex = 165
        Me.btnAdddocumentTransport.Text = "Adaugă"
        Me.btnAdddocumentTransport.UseVisualStyleBackColor = True
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView2.ColumnHeadersHeight = 20
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_tipDocument, Me.col_tipDocumentText, Me.col_numarDocument, Me.col_dataDocument, Me.col_observatii})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView2.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView2.GridColor = System.Drawing.Color.White
        Me.DataGridView2.Location = New System.Drawing.Point(7, 19)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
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
        Me.DataGridView2.Size = New System.Drawing.Size(675, 93)
        Me.DataGridView2.TabIndex = 164
        Me.DataGridView2.TabStop = False
        '
        'col_tipDocument
        '
        Me.col_tipDocument.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_tipDocument.HeaderText = "Tip Cod"
        Me.col_tipDocument.Name = "col_tipDocument"
        Me.col_tipDocument.ReadOnly = True
        Me.col_tipDocument.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_tipDocument.Visible = False
        Me.col_tipDocument.Width = 130
        '
        'col_tipDocumentText
        '
        Me.col_tipDocumentText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_tipDocumentText.HeaderText = "Tip document"
        Me.col_tipDocumentText.Name = "col_tipDocumentText"
        Me.col_tipDocumentText.ReadOnly = True
        Me.col_tipDocumentText.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.col_tipDocumentText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_tipDocumentText.Width = 60
        '
        'col_numarDocument
        '
        Me.col_numarDocument.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_numarDocument.HeaderText = "Număr"
        Me.col_numarDocument.Name = "col_numarDocument"
        Me.col_numarDocument.ReadOnly = True
        Me.col_numarDocument.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_numarDocument.Width = 120
        '
        'col_dataDocument
        '
        Me.col_dataDocument.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_dataDocument.HeaderText = "Data"
        Me.col_dataDocument.Name = "col_dataDocument"
        Me.col_dataDocument.ReadOnly = True
        Me.col_dataDocument.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_dataDocument.Width = 80
        '
        'col_observatii
        '
        Me.col_observatii.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.col_observatii.FillWeight = 27.02702!
        Me.col_observatii.HeaderText = "Observații"
        Me.col_observatii.Name = "col_observatii"
        Me.col_observatii.ReadOnly = True
        Me.col_observatii.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.vdataTransport)
        Me.GroupBox3.Controls.Add(Me.vcodTaraOrgTransport)
        Me.GroupBox3.Controls.Add(Me.dataTransport)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.vnrRemorca2)
        Me.GroupBox3.Controls.Add(Me.nrRemorca2)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.vnrRemorca1)
        Me.GroupBox3.Controls.Add(Me.nrRemorca1)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.vnrVehicul)
        Me.GroupBox3.Controls.Add(Me.nrVehicul)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.vdenumireOrgTransport)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.denumireOrgTransport)
        Me.GroupBox3.Controls.Add(Me.vcodOrgTransport)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.codOrgTransport)
        Me.GroupBox3.Controls.Add(Me.codTaraOrgTransport)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Location = New System.Drawing.Point(363, 103)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(350, 172)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Transportator"
        '
        'vdataTransport
        '
        Me.vdataTransport.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vdataTransport.Location = New System.Drawing.Point(327, 146)
        Me.vdataTransport.Name = "vdataTransport"
        Me.vdataTransport.Size = New System.Drawing.Size(16, 16)
        Me.vdataTransport.TabIndex = 190
        Me.vdataTransport.TabStop = False
        Me.vdataTransport.Tag = "2-20 caractere 0-9 A-Z"
        Me.vdataTransport.Visible = False
        '
        'vcodTaraOrgTransport
        '
        Me.vcodTaraOrgTransport.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vcodTaraOrgTransport.Location = New System.Drawing.Point(327, 19)
        Me.vcodTaraOrgTransport.Name = "vcodTaraOrgTransport"
        Me.vcodTaraOrgTransport.Size = New System.Drawing.Size(16, 16)
        Me.vcodTaraOrgTransport.TabIndex = 189
        Me.vcodTaraOrgTransport.TabStop = False
        Me.vcodTaraOrgTransport.Visible = False
        '
        'dataTransport
        '
        Me.dataTransport.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dataTransport.Location = New System.Drawing.Point(124, 143)
        Me.dataTransport.MinDate = New Date(2022, 1, 1, 0, 0, 0, 0)
        Me.dataTransport.Name = "dataTransport"
        Me.dataTransport.Size = New System.Drawing.Size(200, 20)
        Me.dataTransport.TabIndex = 187
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(6, 146)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(88, 13)
        Me.Label18.TabIndex = 188
        Me.Label18.Text = "Data începerii"
        '
        'vnrRemorca2
        '
        Me.vnrRemorca2.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vnrRemorca2.Location = New System.Drawing.Point(327, 125)
        Me.vnrRemorca2.Name = "vnrRemorca2"
        Me.vnrRemorca2.Size = New System.Drawing.Size(16, 16)
        Me.vnrRemorca2.TabIndex = 186
        Me.vnrRemorca2.TabStop = False
        Me.vnrRemorca2.Tag = "2-20 caractere 0-9 A-Z"
        Me.vnrRemorca2.Visible = False
        '
        'nrRemorca2
        '
        Me.nrRemorca2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.nrRemorca2.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nrRemorca2.Location = New System.Drawing.Point(124, 122)
        Me.nrRemorca2.Name = "nrRemorca2"
        Me.nrRemorca2.Size = New System.Drawing.Size(200, 20)
        Me.nrRemorca2.TabIndex = 6
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 124)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(71, 13)
        Me.Label15.TabIndex = 185
        Me.Label15.Text = "Nr. remorcă 2"
        '
        'vnrRemorca1
        '
        Me.vnrRemorca1.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vnrRemorca1.Location = New System.Drawing.Point(327, 104)
        Me.vnrRemorca1.Name = "vnrRemorca1"
        Me.vnrRemorca1.Size = New System.Drawing.Size(16, 16)
        Me.vnrRemorca1.TabIndex = 184
        Me.vnrRemorca1.TabStop = False
        Me.vnrRemorca1.Tag = "2-20 caractere 0-9 A-Z"
        Me.vnrRemorca1.Visible = False
        '
        'nrRemorca1
        '
        Me.nrRemorca1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.nrRemorca1.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nrRemorca1.Location = New System.Drawing.Point(124, 101)
        Me.nrRemorca1.Name = "nrRemorca1"
        Me.nrRemorca1.Size = New System.Drawing.Size(200, 20)
        Me.nrRemorca1.TabIndex = 5
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 103)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(71, 13)
        Me.Label16.TabIndex = 183
        Me.Label16.Text = "Nr. remorcă 1"
        '
        'vnrVehicul
        '
        Me.vnrVehicul.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vnrVehicul.Location = New System.Drawing.Point(327, 83)
        Me.vnrVehicul.Name = "vnrVehicul"
        Me.vnrVehicul.Size = New System.Drawing.Size(16, 16)
        Me.vnrVehicul.TabIndex = 182
        Me.vnrVehicul.TabStop = False
        Me.vnrVehicul.Tag = "2-20 caractere 0-9 A-Z"
        Me.vnrVehicul.Visible = False
        '
        'nrVehicul
        '
        Me.nrVehicul.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.nrVehicul.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nrVehicul.Location = New System.Drawing.Point(124, 80)
        Me.nrVehicul.Name = "nrVehicul"
        Me.nrVehicul.Size = New System.Drawing.Size(200, 20)
        Me.nrVehicul.TabIndex = 4
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(6, 82)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(69, 13)
        Me.Label17.TabIndex = 181
        Me.Label17.Text = "Nr. vehicul"
        '
        'vdenumireOrgTransport
        '
        Me.vdenumireOrgTransport.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vdenumireOrgTransport.Location = New System.Drawing.Point(327, 62)
        Me.vdenumireOrgTransport.Name = "vdenumireOrgTransport"
        Me.vdenumireOrgTransport.Size = New System.Drawing.Size(16, 16)
        Me.vdenumireOrgTransport.TabIndex = 172
        Me.vdenumireOrgTransport.TabStop = False
        Me.vdenumireOrgTransport.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 61)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 13)
        Me.Label12.TabIndex = 171
        Me.Label12.Text = "Denumire"
        '
        'denumireOrgTransport
        '
        Me.denumireOrgTransport.Location = New System.Drawing.Point(124, 59)
        Me.denumireOrgTransport.Name = "denumireOrgTransport"
        Me.denumireOrgTransport.Size = New System.Drawing.Size(200, 20)
        Me.denumireOrgTransport.TabIndex = 3
        '
        'vcodOrgTransport
        '
        Me.vcodOrgTransport.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vcodOrgTransport.Location = New System.Drawing.Point(327, 41)
        Me.vcodOrgTransport.Name = "vcodOrgTransport"
        Me.vcodOrgTransport.Size = New System.Drawing.Size(16, 16)
        Me.vcodOrgTransport.TabIndex = 170
        Me.vcodOrgTransport.TabStop = False
        Me.vcodOrgTransport.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 40)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(88, 13)
        Me.Label13.TabIndex = 169
        Me.Label13.Text = "Cod transportator"
        '
        'codOrgTransport
        '
        Me.codOrgTransport.Location = New System.Drawing.Point(124, 38)
        Me.codOrgTransport.Name = "codOrgTransport"
        Me.codOrgTransport.Size = New System.Drawing.Size(200, 20)
        Me.codOrgTransport.TabIndex = 2
        '
        'codTaraOrgTransport
        '
        Me.codTaraOrgTransport.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.codTaraOrgTransport.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.codTaraOrgTransport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.codTaraOrgTransport.FormattingEnabled = True
        Me.codTaraOrgTransport.Location = New System.Drawing.Point(124, 16)
        Me.codTaraOrgTransport.Name = "codTaraOrgTransport"
        Me.codTaraOrgTransport.Size = New System.Drawing.Size(200, 21)
        Me.codTaraOrgTransport.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(6, 20)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(33, 13)
        Me.Label14.TabIndex = 30
        Me.Label14.Text = "Țară"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.vpartenerComercialcodTara)
        Me.GroupBox2.Controls.Add(Me.vpartenerComercialdenumire)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.partenerComercialdenumire)
        Me.GroupBox2.Controls.Add(Me.vpartenerComercialcod)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.partenerComercialcod)
        Me.GroupBox2.Controls.Add(Me.partenerComercialcodTara)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Location = New System.Drawing.Point(363, 10)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(350, 87)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Partener comercial"
        '
        'vpartenerComercialcodTara
        '
        Me.vpartenerComercialcodTara.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vpartenerComercialcodTara.Location = New System.Drawing.Point(327, 19)
        Me.vpartenerComercialcodTara.Name = "vpartenerComercialcodTara"
        Me.vpartenerComercialcodTara.Size = New System.Drawing.Size(16, 16)
        Me.vpartenerComercialcodTara.TabIndex = 173
        Me.vpartenerComercialcodTara.TabStop = False
        Me.vpartenerComercialcodTara.Visible = False
        '
        'vpartenerComercialdenumire
        '
        Me.vpartenerComercialdenumire.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vpartenerComercialdenumire.Location = New System.Drawing.Point(327, 62)
        Me.vpartenerComercialdenumire.Name = "vpartenerComercialdenumire"
        Me.vpartenerComercialdenumire.Size = New System.Drawing.Size(16, 16)
        Me.vpartenerComercialdenumire.TabIndex = 172
        Me.vpartenerComercialdenumire.TabStop = False
        Me.vpartenerComercialdenumire.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(6, 61)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 13)
        Me.Label11.TabIndex = 171
        Me.Label11.Text = "Denumire"
        '
        'partenerComercialdenumire
        '
        Me.partenerComercialdenumire.Location = New System.Drawing.Point(124, 59)
        Me.partenerComercialdenumire.Name = "partenerComercialdenumire"
        Me.partenerComercialdenumire.Size = New System.Drawing.Size(200, 20)
        Me.partenerComercialdenumire.TabIndex = 3
        '
        'vpartenerComercialcod
        '
        Me.vpartenerComercialcod.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vpartenerComercialcod.Location = New System.Drawing.Point(327, 41)
        Me.vpartenerComercialcod.Name = "vpartenerComercialcod"
        Me.vpartenerComercialcod.Size = New System.Drawing.Size(16, 16)
        Me.vpartenerComercialcod.TabIndex = 170
        Me.vpartenerComercialcod.TabStop = False
        Me.vpartenerComercialcod.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 40)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(68, 13)
        Me.Label10.TabIndex = 169
        Me.Label10.Text = "Cod partener"
        '
        'partenerComercialcod
        '
        Me.partenerComercialcod.Location = New System.Drawing.Point(124, 38)
        Me.partenerComercialcod.Name = "partenerComercialcod"
        Me.partenerComercialcod.Size = New System.Drawing.Size(200, 20)
        Me.partenerComercialcod.TabIndex = 2
        '
        'partenerComercialcodTara
        '
        Me.partenerComercialcodTara.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.partenerComercialcodTara.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.partenerComercialcodTara.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.partenerComercialcodTara.FormattingEnabled = True
        Me.partenerComercialcodTara.Location = New System.Drawing.Point(124, 16)
        Me.partenerComercialcodTara.Name = "partenerComercialcodTara"
        Me.partenerComercialcodTara.Size = New System.Drawing.Size(200, 21)
        Me.partenerComercialcodTara.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(6, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(33, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Țară"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PanelnotificariAnterioare)
        Me.GroupBox1.Controls.Add(Me.DataGridView1)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.btnAddnotificareAnterioara)
        Me.GroupBox1.Controls.Add(Me.vcorectieUIT)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.corectieUIT)
        Me.GroupBox1.Controls.Add(Me.declPostAvarie)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.refDeclarant)
        Me.GroupBox1.Controls.Add(Me.vcodDeclarant)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.codDeclarant)
        Me.GroupBox1.Controls.Add(Me.codTipOperatiune)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(350, 265)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Document"
        '
        'PanelnotificariAnterioare
        '
        Me.PanelnotificariAnterioare.Controls.Add(Me.notificareAnterioaraobservatii)
        Me.PanelnotificariAnterioare.Controls.Add(Me.Label8)
        Me.PanelnotificariAnterioare.Controls.Add(Me.notificareAnterioararefDeclarant)
        Me.PanelnotificariAnterioare.Controls.Add(Me.vnotificareAnterioaraUIT)
        Me.PanelnotificariAnterioare.Controls.Add(Me.btnCancelnotificareAnterioara)
        Me.PanelnotificariAnterioare.Controls.Add(Me.btnSavenotificareAnterioara)
        Me.PanelnotificariAnterioare.Controls.Add(Me.Label6)
        Me.PanelnotificariAnterioare.Controls.Add(Me.notificareAnterioaraUIT)
        Me.PanelnotificariAnterioare.Controls.Add(Me.Label7)
        Me.PanelnotificariAnterioare.Location = New System.Drawing.Point(1, 163)
        Me.PanelnotificariAnterioare.Name = "PanelnotificariAnterioare"
        Me.PanelnotificariAnterioare.Size = New System.Drawing.Size(348, 90)
        Me.PanelnotificariAnterioare.TabIndex = 8
        Me.PanelnotificariAnterioare.Visible = False
        '
        'notificareAnterioaraobservatii
        '
        Me.notificareAnterioaraobservatii.Location = New System.Drawing.Point(124, 45)
        Me.notificareAnterioaraobservatii.Name = "notificareAnterioaraobservatii"
        Me.notificareAnterioaraobservatii.Size = New System.Drawing.Size(200, 20)
        Me.notificareAnterioaraobservatii.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(54, 13)
        Me.Label8.TabIndex = 188
        Me.Label8.Text = "Observații"
        '
        'notificareAnterioararefDeclarant
        '
        Me.notificareAnterioararefDeclarant.Location = New System.Drawing.Point(124, 24)
        Me.notificareAnterioararefDeclarant.Name = "notificareAnterioararefDeclarant"
        Me.notificareAnterioararefDeclarant.Size = New System.Drawing.Size(200, 20)
        Me.notificareAnterioararefDeclarant.TabIndex = 2
        '
        'vnotificareAnterioaraUIT
        '
        Me.vnotificareAnterioaraUIT.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vnotificareAnterioaraUIT.Location = New System.Drawing.Point(327, 6)
        Me.vnotificareAnterioaraUIT.Name = "vnotificareAnterioaraUIT"
        Me.vnotificareAnterioaraUIT.Size = New System.Drawing.Size(16, 16)
        Me.vnotificareAnterioaraUIT.TabIndex = 186
        Me.vnotificareAnterioaraUIT.TabStop = False
        Me.vnotificareAnterioaraUIT.Visible = False
        '
        'btnCancelnotificareAnterioara
        '
        Me.btnCancelnotificareAnterioara.Location = New System.Drawing.Point(221, 65)
        Me.btnCancelnotificareAnterioara.Name = "btnCancelnotificareAnterioara"
        Me.btnCancelnotificareAnterioara.Size = New System.Drawing.Size(68, 22)
        Me.btnCancelnotificareAnterioara.TabIndex = 5
        Me.btnCancelnotificareAnterioara.Text = "Renunță"
        Me.btnCancelnotificareAnterioara.UseVisualStyleBackColor = True
        '
        'btnSavenotificareAnterioara
        '
        Me.btnSavenotificareAnterioara.Location = New System.Drawing.Point(154, 65)
        Me.btnSavenotificareAnterioara.Name = "btnSavenotificareAnterioara"
        Me.btnSavenotificareAnterioara.Size = New System.Drawing.Size(68, 22)
        Me.btnSavenotificareAnterioara.TabIndex = 4
        Me.btnSavenotificareAnterioara.Text = "Salvează"
        Me.btnSavenotificareAnterioara.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(5, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(28, 13)
        Me.Label6.TabIndex = 32
        Me.Label6.Text = "UIT"
        '
        'notificareAnterioaraUIT
        '
        Me.notificareAnterioaraUIT.Location = New System.Drawing.Point(124, 3)
        Me.notificareAnterioaraUIT.Name = "notificareAnterioaraUIT"
        Me.notificareAnterioaraUIT.Size = New System.Drawing.Size(200, 20)
        Me.notificareAnterioaraUIT.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 27)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(97, 13)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Referință declarant"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.ColumnHeadersHeight = 20
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_notificareAnterioaraUIT, Me.col_notificareAnterioararefDeclarant, Me.col_notificareAnterioaraobservatii})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(7, 143)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(339, 82)
        Me.DataGridView1.TabIndex = 6
        Me.DataGridView1.TabStop = False
        '
        'col_notificareAnterioaraUIT
        '
        Me.col_notificareAnterioaraUIT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_notificareAnterioaraUIT.HeaderText = "UIT"
        Me.col_notificareAnterioaraUIT.Name = "col_notificareAnterioaraUIT"
        Me.col_notificareAnterioaraUIT.ReadOnly = True
        Me.col_notificareAnterioaraUIT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_notificareAnterioaraUIT.Width = 120
        '
        'col_notificareAnterioararefDeclarant
        '
        Me.col_notificareAnterioararefDeclarant.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_notificareAnterioararefDeclarant.DefaultCellStyle = DataGridViewCellStyle6
        Me.col_notificareAnterioararefDeclarant.HeaderText = "Referință declarant"
        Me.col_notificareAnterioararefDeclarant.Name = "col_notificareAnterioararefDeclarant"
        Me.col_notificareAnterioararefDeclarant.ReadOnly = True
        Me.col_notificareAnterioararefDeclarant.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'col_notificareAnterioaraobservatii
        '
        Me.col_notificareAnterioaraobservatii.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.col_notificareAnterioaraobservatii.FillWeight = 9.345795!
        Me.col_notificareAnterioaraobservatii.HeaderText = "Observații"
        Me.col_notificareAnterioaraobservatii.Name = "col_notificareAnterioaraobservatii"
        Me.col_notificareAnterioaraobservatii.ReadOnly = True
        Me.col_notificareAnterioaraobservatii.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 125)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(212, 13)
        Me.Label5.TabIndex = 183
        Me.Label5.Text = "Notificări ale operațiunilor inverse anterioare"
        '
        'btnAddnotificareAnterioara
        '
        Me.btnAddnotificareAnterioara.Location = New System.Drawing.Point(10, 226)
        Me.btnAddnotificareAnterioara.Name = "btnAddnotificareAnterioara"
        Me.btnAddnotificareAnterioara.Size = New System.Drawing.Size(68, 23)
        Me.btnAddnotificareAnterioara.TabIndex = 7
        Me.btnAddnotificareAnterioara.Text = "Adaugă"
        Me.btnAddnotificareAnterioara.UseVisualStyleBackColor = True
        '
        'vcorectieUIT
        '
        Me.vcorectieUIT.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vcorectieUIT.Location = New System.Drawing.Point(328, 105)
        Me.vcorectieUIT.Name = "vcorectieUIT"
        Me.vcorectieUIT.Size = New System.Drawing.Size(16, 16)
        Me.vcorectieUIT.TabIndex = 169
        Me.vcorectieUIT.TabStop = False
        Me.vcorectieUIT.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 168
        Me.Label4.Text = "Corecție pentru UIT"
        '
        'corectieUIT
        '
        Me.corectieUIT.Location = New System.Drawing.Point(125, 102)
        Me.corectieUIT.Name = "corectieUIT"
        Me.corectieUIT.Size = New System.Drawing.Size(200, 20)
        Me.corectieUIT.TabIndex = 5
        '
        'declPostAvarie
        '
        Me.declPostAvarie.AutoSize = True
        Me.declPostAvarie.Location = New System.Drawing.Point(125, 83)
        Me.declPostAvarie.Name = "declPostAvarie"
        Me.declPostAvarie.Size = New System.Drawing.Size(159, 17)
        Me.declPostAvarie.TabIndex = 4
        Me.declPostAvarie.Text = "Declarare post avarie sistem"
        Me.declPostAvarie.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 13)
        Me.Label3.TabIndex = 166
        Me.Label3.Text = "Referință declarant"
        '
        'refDeclarant
        '
        Me.refDeclarant.Location = New System.Drawing.Point(125, 60)
        Me.refDeclarant.Name = "refDeclarant"
        Me.refDeclarant.Size = New System.Drawing.Size(200, 20)
        Me.refDeclarant.TabIndex = 3
        '
        'vcodDeclarant
        '
        Me.vcodDeclarant.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vcodDeclarant.Location = New System.Drawing.Point(328, 42)
        Me.vcodDeclarant.Name = "vcodDeclarant"
        Me.vcodDeclarant.Size = New System.Drawing.Size(16, 16)
        Me.vcodDeclarant.TabIndex = 164
        Me.vcodDeclarant.TabStop = False
        Me.vcodDeclarant.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 13)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Cod declarant"
        '
        'codDeclarant
        '
        Me.codDeclarant.Location = New System.Drawing.Point(125, 39)
        Me.codDeclarant.Name = "codDeclarant"
        Me.codDeclarant.Size = New System.Drawing.Size(200, 20)
        Me.codDeclarant.TabIndex = 2
        '
        'codTipOperatiune
        '
        Me.codTipOperatiune.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.codTipOperatiune.DropDownWidth = 370
        Me.codTipOperatiune.FormattingEnabled = True
        Me.codTipOperatiune.Location = New System.Drawing.Point(125, 17)
        Me.codTipOperatiune.Name = "codTipOperatiune"
        Me.codTipOperatiune.Size = New System.Drawing.Size(200, 21)
        Me.codTipOperatiune.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Tip operațiune"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.White
        Me.TabPage2.Controls.Add(Me.FinalTraseu)
        Me.TabPage2.Controls.Add(Me.StartTraseu)
        Me.TabPage2.Location = New System.Drawing.Point(124, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(725, 501)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Traseu"
        '
        'FinalTraseu
        '
        Me.FinalTraseu.Controls.Add(Me.vFinalcodPostal)
        Me.FinalTraseu.Controls.Add(Me.Label35)
        Me.FinalTraseu.Controls.Add(Me.FinalalteInfo)
        Me.FinalTraseu.Controls.Add(Me.FinalcodPostal)
        Me.FinalTraseu.Controls.Add(Me.Label41)
        Me.FinalTraseu.Controls.Add(Me.Label36)
        Me.FinalTraseu.Controls.Add(Me.Finalapartament)
        Me.FinalTraseu.Controls.Add(Me.Label37)
        Me.FinalTraseu.Controls.Add(Me.Finaletaj)
        Me.FinalTraseu.Controls.Add(Me.Label38)
        Me.FinalTraseu.Controls.Add(Me.Finalscara)
        Me.FinalTraseu.Controls.Add(Me.Label39)
        Me.FinalTraseu.Controls.Add(Me.Finalbloc)
        Me.FinalTraseu.Controls.Add(Me.Label40)
        Me.FinalTraseu.Controls.Add(Me.Finalnumar)
        Me.FinalTraseu.Controls.Add(Me.vFinaldenumireStrada)
        Me.FinalTraseu.Controls.Add(Me.vFinaldenumireLocalitate)
        Me.FinalTraseu.Controls.Add(Me.Label42)
        Me.FinalTraseu.Controls.Add(Me.FinaldenumireStrada)
        Me.FinalTraseu.Controls.Add(Me.Label43)
        Me.FinalTraseu.Controls.Add(Me.FinaldenumireLocalitate)
        Me.FinalTraseu.Controls.Add(Me.FinalcodJudet)
        Me.FinalTraseu.Controls.Add(Me.Label44)
        Me.FinalTraseu.Controls.Add(Me.vFinalTraseu)
        Me.FinalTraseu.Controls.Add(Me.FinalcodBirouVamal)
        Me.FinalTraseu.Controls.Add(Me.Label45)
        Me.FinalTraseu.Controls.Add(Me.FinalcodPtf)
        Me.FinalTraseu.Controls.Add(Me.Label46)
        Me.FinalTraseu.Location = New System.Drawing.Point(363, 10)
        Me.FinalTraseu.Name = "FinalTraseu"
        Me.FinalTraseu.Size = New System.Drawing.Size(350, 280)
        Me.FinalTraseu.TabIndex = 2
        Me.FinalTraseu.TabStop = False
        Me.FinalTraseu.Text = "Loc de final traseu"
        '
        'vFinalcodPostal
        '
        Me.vFinalcodPostal.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vFinalcodPostal.Location = New System.Drawing.Point(328, 253)
        Me.vFinalcodPostal.Name = "vFinalcodPostal"
        Me.vFinalcodPostal.Size = New System.Drawing.Size(16, 16)
        Me.vFinalcodPostal.TabIndex = 191
        Me.vFinalcodPostal.TabStop = False
        Me.vFinalcodPostal.Visible = False
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(7, 232)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(69, 13)
        Me.Label35.TabIndex = 189
        Me.Label35.Text = "Alte informații"
        '
        'FinalalteInfo
        '
        Me.FinalalteInfo.Location = New System.Drawing.Point(125, 230)
        Me.FinalalteInfo.Name = "FinalalteInfo"
        Me.FinalalteInfo.Size = New System.Drawing.Size(200, 20)
        Me.FinalalteInfo.TabIndex = 11
        '
        'FinalcodPostal
        '
        Me.FinalcodPostal.Location = New System.Drawing.Point(125, 251)
        Me.FinalcodPostal.Name = "FinalcodPostal"
        Me.FinalcodPostal.Size = New System.Drawing.Size(200, 20)
        Me.FinalcodPostal.TabIndex = 12
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(7, 253)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(57, 13)
        Me.Label41.TabIndex = 177
        Me.Label41.Text = "Cod poștal"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(7, 211)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(61, 13)
        Me.Label36.TabIndex = 187
        Me.Label36.Text = "Apartament"
        '
        'Finalapartament
        '
        Me.Finalapartament.Location = New System.Drawing.Point(125, 209)
        Me.Finalapartament.Name = "Finalapartament"
        Me.Finalapartament.Size = New System.Drawing.Size(200, 20)
        Me.Finalapartament.TabIndex = 10
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(7, 190)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(25, 13)
        Me.Label37.TabIndex = 185
        Me.Label37.Text = "Etaj"
        '
        'Finaletaj
        '
        Me.Finaletaj.Location = New System.Drawing.Point(125, 188)
        Me.Finaletaj.Name = "Finaletaj"
        Me.Finaletaj.Size = New System.Drawing.Size(200, 20)
        Me.Finaletaj.TabIndex = 9
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(7, 169)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(35, 13)
        Me.Label38.TabIndex = 183
        Me.Label38.Text = "Scară"
        '
        'Finalscara
        '
        Me.Finalscara.Location = New System.Drawing.Point(125, 167)
        Me.Finalscara.Name = "Finalscara"
        Me.Finalscara.Size = New System.Drawing.Size(200, 20)
        Me.Finalscara.TabIndex = 8
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(7, 148)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(28, 13)
        Me.Label39.TabIndex = 181
        Me.Label39.Text = "Bloc"
        '
        'Finalbloc
        '
        Me.Finalbloc.Location = New System.Drawing.Point(125, 146)
        Me.Finalbloc.Name = "Finalbloc"
        Me.Finalbloc.Size = New System.Drawing.Size(200, 20)
        Me.Finalbloc.TabIndex = 7
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(7, 127)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(38, 13)
        Me.Label40.TabIndex = 179
        Me.Label40.Text = "Număr"
        '
        'Finalnumar
        '
        Me.Finalnumar.Location = New System.Drawing.Point(125, 125)
        Me.Finalnumar.Name = "Finalnumar"
        Me.Finalnumar.Size = New System.Drawing.Size(200, 20)
        Me.Finalnumar.TabIndex = 6
        '
        'vFinaldenumireStrada
        '
        Me.vFinaldenumireStrada.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vFinaldenumireStrada.Location = New System.Drawing.Point(328, 107)
        Me.vFinaldenumireStrada.Name = "vFinaldenumireStrada"
        Me.vFinaldenumireStrada.Size = New System.Drawing.Size(16, 16)
        Me.vFinaldenumireStrada.TabIndex = 175
        Me.vFinaldenumireStrada.TabStop = False
        Me.vFinaldenumireStrada.Visible = False
        '
        'vFinaldenumireLocalitate
        '
        Me.vFinaldenumireLocalitate.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vFinaldenumireLocalitate.Location = New System.Drawing.Point(328, 86)
        Me.vFinaldenumireLocalitate.Name = "vFinaldenumireLocalitate"
        Me.vFinaldenumireLocalitate.Size = New System.Drawing.Size(16, 16)
        Me.vFinaldenumireLocalitate.TabIndex = 174
        Me.vFinaldenumireLocalitate.TabStop = False
        Me.vFinaldenumireLocalitate.Visible = False
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(7, 106)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(38, 13)
        Me.Label42.TabIndex = 173
        Me.Label42.Text = "Stradă"
        '
        'FinaldenumireStrada
        '
        Me.FinaldenumireStrada.Location = New System.Drawing.Point(125, 104)
        Me.FinaldenumireStrada.Name = "FinaldenumireStrada"
        Me.FinaldenumireStrada.Size = New System.Drawing.Size(200, 20)
        Me.FinaldenumireStrada.TabIndex = 5
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(7, 85)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(53, 13)
        Me.Label43.TabIndex = 171
        Me.Label43.Text = "Localitate"
        '
        'FinaldenumireLocalitate
        '
        Me.FinaldenumireLocalitate.Location = New System.Drawing.Point(125, 83)
        Me.FinaldenumireLocalitate.Name = "FinaldenumireLocalitate"
        Me.FinaldenumireLocalitate.Size = New System.Drawing.Size(200, 20)
        Me.FinaldenumireLocalitate.TabIndex = 4
        '
        'FinalcodJudet
        '
        Me.FinalcodJudet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FinalcodJudet.FormattingEnabled = True
        Me.FinalcodJudet.Location = New System.Drawing.Point(125, 61)
        Me.FinalcodJudet.Name = "FinalcodJudet"
        Me.FinalcodJudet.Size = New System.Drawing.Size(200, 21)
        Me.FinalcodJudet.TabIndex = 3
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(7, 64)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(33, 13)
        Me.Label44.TabIndex = 168
        Me.Label44.Text = "Județ"
        '
        'vFinalTraseu
        '
        Me.vFinalTraseu.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vFinalTraseu.Location = New System.Drawing.Point(98, 0)
        Me.vFinalTraseu.Name = "vFinalTraseu"
        Me.vFinalTraseu.Size = New System.Drawing.Size(16, 16)
        Me.vFinalTraseu.TabIndex = 165
        Me.vFinalTraseu.TabStop = False
        Me.vFinalTraseu.Visible = False
        '
        'FinalcodBirouVamal
        '
        Me.FinalcodBirouVamal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FinalcodBirouVamal.FormattingEnabled = True
        Me.FinalcodBirouVamal.Location = New System.Drawing.Point(125, 39)
        Me.FinalcodBirouVamal.Name = "FinalcodBirouVamal"
        Me.FinalcodBirouVamal.Size = New System.Drawing.Size(200, 21)
        Me.FinalcodBirouVamal.TabIndex = 2
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(7, 42)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(62, 13)
        Me.Label45.TabIndex = 34
        Me.Label45.Text = "Birou vamal"
        '
        'FinalcodPtf
        '
        Me.FinalcodPtf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FinalcodPtf.FormattingEnabled = True
        Me.FinalcodPtf.Location = New System.Drawing.Point(125, 17)
        Me.FinalcodPtf.Name = "FinalcodPtf"
        Me.FinalcodPtf.Size = New System.Drawing.Size(200, 21)
        Me.FinalcodPtf.TabIndex = 1
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(7, 20)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(27, 13)
        Me.Label46.TabIndex = 32
        Me.Label46.Text = "PTF"
        '
        'StartTraseu
        '
        Me.StartTraseu.Controls.Add(Me.vStartcodPostal)
        Me.StartTraseu.Controls.Add(Me.vStartTraseu)
        Me.StartTraseu.Controls.Add(Me.Label34)
        Me.StartTraseu.Controls.Add(Me.StartcodPostal)
        Me.StartTraseu.Controls.Add(Me.Label28)
        Me.StartTraseu.Controls.Add(Me.StartalteInfo)
        Me.StartTraseu.Controls.Add(Me.Label33)
        Me.StartTraseu.Controls.Add(Me.Startapartament)
        Me.StartTraseu.Controls.Add(Me.Label32)
        Me.StartTraseu.Controls.Add(Me.Startetaj)
        Me.StartTraseu.Controls.Add(Me.Label31)
        Me.StartTraseu.Controls.Add(Me.Startscara)
        Me.StartTraseu.Controls.Add(Me.Label30)
        Me.StartTraseu.Controls.Add(Me.Startbloc)
        Me.StartTraseu.Controls.Add(Me.Label29)
        Me.StartTraseu.Controls.Add(Me.Startnumar)
        Me.StartTraseu.Controls.Add(Me.vStartdenumireStrada)
        Me.StartTraseu.Controls.Add(Me.vStartdenumireLocalitate)
        Me.StartTraseu.Controls.Add(Me.Label27)
        Me.StartTraseu.Controls.Add(Me.StartdenumireStrada)
        Me.StartTraseu.Controls.Add(Me.Label26)
        Me.StartTraseu.Controls.Add(Me.StartdenumireLocalitate)
        Me.StartTraseu.Controls.Add(Me.StartcodJudet)
        Me.StartTraseu.Controls.Add(Me.Label25)
        Me.StartTraseu.Controls.Add(Me.StartcodBirouVamal)
        Me.StartTraseu.Controls.Add(Me.Label24)
        Me.StartTraseu.Controls.Add(Me.StartcodPtf)
        Me.StartTraseu.Controls.Add(Me.Label23)
        Me.StartTraseu.Location = New System.Drawing.Point(6, 10)
        Me.StartTraseu.Name = "StartTraseu"
        Me.StartTraseu.Size = New System.Drawing.Size(350, 280)
        Me.StartTraseu.TabIndex = 1
        Me.StartTraseu.TabStop = False
        Me.StartTraseu.Text = "Loc de start traseu"
        '
        'vStartcodPostal
        '
        Me.vStartcodPostal.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vStartcodPostal.Location = New System.Drawing.Point(328, 254)
        Me.vStartcodPostal.Name = "vStartcodPostal"
        Me.vStartcodPostal.Size = New System.Drawing.Size(16, 16)
        Me.vStartcodPostal.TabIndex = 190
        Me.vStartcodPostal.TabStop = False
        Me.vStartcodPostal.Visible = False
        '
        'vStartTraseu
        '
        Me.vStartTraseu.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vStartTraseu.Location = New System.Drawing.Point(99, 0)
        Me.vStartTraseu.Name = "vStartTraseu"
        Me.vStartTraseu.Size = New System.Drawing.Size(16, 16)
        Me.vStartTraseu.TabIndex = 165
        Me.vStartTraseu.TabStop = False
        Me.vStartTraseu.Visible = False
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(7, 232)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(69, 13)
        Me.Label34.TabIndex = 189
        Me.Label34.Text = "Alte informații"
        '
        'StartcodPostal
        '
        Me.StartcodPostal.Location = New System.Drawing.Point(125, 251)
        Me.StartcodPostal.Name = "StartcodPostal"
        Me.StartcodPostal.Size = New System.Drawing.Size(200, 20)
        Me.StartcodPostal.TabIndex = 12
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(7, 253)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(57, 13)
        Me.Label28.TabIndex = 177
        Me.Label28.Text = "Cod poștal"
        '
        'StartalteInfo
        '
        Me.StartalteInfo.Location = New System.Drawing.Point(125, 230)
        Me.StartalteInfo.Name = "StartalteInfo"
        Me.StartalteInfo.Size = New System.Drawing.Size(200, 20)
        Me.StartalteInfo.TabIndex = 11
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(7, 211)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(61, 13)
        Me.Label33.TabIndex = 187
        Me.Label33.Text = "Apartament"
        '
        'Startapartament
        '
        Me.Startapartament.Location = New System.Drawing.Point(125, 209)
        Me.Startapartament.Name = "Startapartament"
        Me.Startapartament.Size = New System.Drawing.Size(200, 20)
        Me.Startapartament.TabIndex = 10
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(7, 190)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(25, 13)
        Me.Label32.TabIndex = 185
        Me.Label32.Text = "Etaj"
        '
        'Startetaj
        '
        Me.Startetaj.Location = New System.Drawing.Point(125, 188)
        Me.Startetaj.Name = "Startetaj"
        Me.Startetaj.Size = New System.Drawing.Size(200, 20)
        Me.Startetaj.TabIndex = 9
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(7, 169)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(35, 13)
        Me.Label31.TabIndex = 183
        Me.Label31.Text = "Scară"
        '
        'Startscara
        '
        Me.Startscara.Location = New System.Drawing.Point(125, 167)
        Me.Startscara.Name = "Startscara"
        Me.Startscara.Size = New System.Drawing.Size(200, 20)
        Me.Startscara.TabIndex = 8
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(7, 148)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(28, 13)
        Me.Label30.TabIndex = 181
        Me.Label30.Text = "Bloc"
        '
        'Startbloc
        '
        Me.Startbloc.Location = New System.Drawing.Point(125, 146)
        Me.Startbloc.Name = "Startbloc"
        Me.Startbloc.Size = New System.Drawing.Size(200, 20)
        Me.Startbloc.TabIndex = 7
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(7, 127)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(38, 13)
        Me.Label29.TabIndex = 179
        Me.Label29.Text = "Număr"
        '
        'Startnumar
        '
        Me.Startnumar.Location = New System.Drawing.Point(125, 125)
        Me.Startnumar.Name = "Startnumar"
        Me.Startnumar.Size = New System.Drawing.Size(200, 20)
        Me.Startnumar.TabIndex = 6
        '
        'vStartdenumireStrada
        '
        Me.vStartdenumireStrada.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vStartdenumireStrada.Location = New System.Drawing.Point(328, 107)
        Me.vStartdenumireStrada.Name = "vStartdenumireStrada"
        Me.vStartdenumireStrada.Size = New System.Drawing.Size(16, 16)
        Me.vStartdenumireStrada.TabIndex = 175
        Me.vStartdenumireStrada.TabStop = False
        Me.vStartdenumireStrada.Visible = False
        '
        'vStartdenumireLocalitate
        '
        Me.vStartdenumireLocalitate.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vStartdenumireLocalitate.Location = New System.Drawing.Point(328, 86)
        Me.vStartdenumireLocalitate.Name = "vStartdenumireLocalitate"
        Me.vStartdenumireLocalitate.Size = New System.Drawing.Size(16, 16)
        Me.vStartdenumireLocalitate.TabIndex = 174
        Me.vStartdenumireLocalitate.TabStop = False
        Me.vStartdenumireLocalitate.Visible = False
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(7, 106)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(38, 13)
        Me.Label27.TabIndex = 173
        Me.Label27.Text = "Stradă"
        '
        'StartdenumireStrada
        '
        Me.StartdenumireStrada.Location = New System.Drawing.Point(125, 104)
        Me.StartdenumireStrada.Name = "StartdenumireStrada"
        Me.StartdenumireStrada.Size = New System.Drawing.Size(200, 20)
        Me.StartdenumireStrada.TabIndex = 5
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(7, 85)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(53, 13)
        Me.Label26.TabIndex = 171
        Me.Label26.Text = "Localitate"
        '
        'StartdenumireLocalitate
        '
        Me.StartdenumireLocalitate.Location = New System.Drawing.Point(125, 83)
        Me.StartdenumireLocalitate.Name = "StartdenumireLocalitate"
        Me.StartdenumireLocalitate.Size = New System.Drawing.Size(200, 20)
        Me.StartdenumireLocalitate.TabIndex = 4
        '
        'StartcodJudet
        '
        Me.StartcodJudet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartcodJudet.FormattingEnabled = True
        Me.StartcodJudet.Location = New System.Drawing.Point(125, 61)
        Me.StartcodJudet.Name = "StartcodJudet"
        Me.StartcodJudet.Size = New System.Drawing.Size(200, 21)
        Me.StartcodJudet.TabIndex = 3
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(7, 64)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(33, 13)
        Me.Label25.TabIndex = 168
        Me.Label25.Text = "Județ"
        '
        'StartcodBirouVamal
        '
        Me.StartcodBirouVamal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartcodBirouVamal.FormattingEnabled = True
        Me.StartcodBirouVamal.Location = New System.Drawing.Point(125, 39)
        Me.StartcodBirouVamal.Name = "StartcodBirouVamal"
        Me.StartcodBirouVamal.Size = New System.Drawing.Size(200, 21)
        Me.StartcodBirouVamal.TabIndex = 2
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(7, 42)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(62, 13)
        Me.Label24.TabIndex = 34
        Me.Label24.Text = "Birou vamal"
        '
        'StartcodPtf
        '
        Me.StartcodPtf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartcodPtf.FormattingEnabled = True
        Me.StartcodPtf.Location = New System.Drawing.Point(125, 17)
        Me.StartcodPtf.Name = "StartcodPtf"
        Me.StartcodPtf.Size = New System.Drawing.Size(200, 21)
        Me.StartcodPtf.TabIndex = 1
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(7, 20)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(27, 13)
        Me.Label23.TabIndex = 32
        Me.Label23.Text = "PTF"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.White
        Me.TabPage3.Controls.Add(Me.PanelbunuriTransportate)
        Me.TabPage3.Controls.Add(Me.btnAddbunTransportat)
        Me.TabPage3.Controls.Add(Me.DataGridView3)
        Me.TabPage3.Controls.Add(Me.vDataGridView3)
        Me.TabPage3.Location = New System.Drawing.Point(124, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(725, 501)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Articole"
        '
        'PanelbunuriTransportate
        '
        Me.PanelbunuriTransportate.Controls.Add(Me.DataGridView10)
        Me.PanelbunuriTransportate.Controls.Add(Me.vvaloareLeiFaraTva)
        Me.PanelbunuriTransportate.Controls.Add(Me.vgreutateNeta)
        Me.PanelbunuriTransportate.Controls.Add(Me.vgreutateBruta)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label57)
        Me.PanelbunuriTransportate.Controls.Add(Me.refDeclarantMarfa)
        Me.PanelbunuriTransportate.Controls.Add(Me.greutateNeta)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label53)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label56)
        Me.PanelbunuriTransportate.Controls.Add(Me.vcodTarifar)
        Me.PanelbunuriTransportate.Controls.Add(Me.vcantitate)
        Me.PanelbunuriTransportate.Controls.Add(Me.vdenumireMarfa)
        Me.PanelbunuriTransportate.Controls.Add(Me.btnCancelbunTransportat)
        Me.PanelbunuriTransportate.Controls.Add(Me.btnSavebunTransportat)
        Me.PanelbunuriTransportate.Controls.Add(Me.codScopOperatiune)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label52)
        Me.PanelbunuriTransportate.Controls.Add(Me.valoareLeiFaraTva)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label51)
        Me.PanelbunuriTransportate.Controls.Add(Me.greutateBruta)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label50)
        Me.PanelbunuriTransportate.Controls.Add(Me.codUnitateMasura)
        Me.PanelbunuriTransportate.Controls.Add(Me.cantitate)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label49)
        Me.PanelbunuriTransportate.Controls.Add(Me.codTarifar)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label48)
        Me.PanelbunuriTransportate.Controls.Add(Me.denumireMarfa)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label47)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label54)
        Me.PanelbunuriTransportate.Controls.Add(Me.Label55)
        Me.PanelbunuriTransportate.Location = New System.Drawing.Point(2, 30)
        Me.PanelbunuriTransportate.Name = "PanelbunuriTransportate"
        Me.PanelbunuriTransportate.Size = New System.Drawing.Size(720, 436)
        Me.PanelbunuriTransportate.TabIndex = 3
        Me.PanelbunuriTransportate.Visible = False
        '
        'DataGridView10
        '
        Me.DataGridView10.AllowUserToAddRows = False
        Me.DataGridView10.AllowUserToDeleteRows = False
        Me.DataGridView10.AllowUserToResizeColumns = False
        Me.DataGridView10.AllowUserToResizeRows = False
        Me.DataGridView10.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView10.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView10.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView10.ColumnHeadersHeight = 20
        Me.DataGridView10.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView10.ColumnHeadersVisible = False
        Me.DataGridView10.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_sgKey, Me.col_sgName, Me.col_sgCodTarifar})
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.Lavender
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView10.DefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridView10.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView10.GridColor = System.Drawing.Color.White
        Me.DataGridView10.Location = New System.Drawing.Point(125, 22)
        Me.DataGridView10.Name = "DataGridView10"
        Me.DataGridView10.ReadOnly = True
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView10.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.DataGridView10.RowHeadersVisible = False
        Me.DataGridView10.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridView10.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView10.ShowCellToolTips = False
        Me.DataGridView10.Size = New System.Drawing.Size(310, 5)
        Me.DataGridView10.TabIndex = 215
        Me.DataGridView10.TabStop = False
        Me.DataGridView10.Visible = False
        '
        'col_sgKey
        '
        Me.col_sgKey.HeaderText = "Key"
        Me.col_sgKey.Name = "col_sgKey"
        Me.col_sgKey.ReadOnly = True
        Me.col_sgKey.Visible = False
        '
        'col_sgName
        '
        Me.col_sgName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_sgName.HeaderText = "Denumire"
        Me.col_sgName.Name = "col_sgName"
        Me.col_sgName.ReadOnly = True
        Me.col_sgName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_sgName.Width = 200
        '
        'col_sgCodTarifar
        '
        Me.col_sgCodTarifar.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_sgCodTarifar.DefaultCellStyle = DataGridViewCellStyle10
        Me.col_sgCodTarifar.HeaderText = "Preț unitar"
        Me.col_sgCodTarifar.Name = "col_sgCodTarifar"
        Me.col_sgCodTarifar.ReadOnly = True
        Me.col_sgCodTarifar.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'vvaloareLeiFaraTva
        '
        Me.vvaloareLeiFaraTva.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vvaloareLeiFaraTva.Location = New System.Drawing.Point(699, 50)
        Me.vvaloareLeiFaraTva.Name = "vvaloareLeiFaraTva"
        Me.vvaloareLeiFaraTva.Size = New System.Drawing.Size(16, 16)
        Me.vvaloareLeiFaraTva.TabIndex = 214
        Me.vvaloareLeiFaraTva.TabStop = False
        Me.vvaloareLeiFaraTva.Visible = False
        '
        'vgreutateNeta
        '
        Me.vgreutateNeta.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vgreutateNeta.Location = New System.Drawing.Point(699, 8)
        Me.vgreutateNeta.Name = "vgreutateNeta"
        Me.vgreutateNeta.Size = New System.Drawing.Size(16, 16)
        Me.vgreutateNeta.TabIndex = 213
        Me.vgreutateNeta.TabStop = False
        Me.vgreutateNeta.Visible = False
        '
        'vgreutateBruta
        '
        Me.vgreutateBruta.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vgreutateBruta.Location = New System.Drawing.Point(699, 29)
        Me.vgreutateBruta.Name = "vgreutateBruta"
        Me.vgreutateBruta.Size = New System.Drawing.Size(16, 16)
        Me.vgreutateBruta.TabIndex = 212
        Me.vgreutateBruta.TabStop = False
        Me.vgreutateBruta.Visible = False
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(378, 70)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(97, 13)
        Me.Label57.TabIndex = 211
        Me.Label57.Text = "Referință declarant"
        '
        'refDeclarantMarfa
        '
        Me.refDeclarantMarfa.Location = New System.Drawing.Point(496, 68)
        Me.refDeclarantMarfa.Name = "refDeclarantMarfa"
        Me.refDeclarantMarfa.Size = New System.Drawing.Size(200, 20)
        Me.refDeclarantMarfa.TabIndex = 9
        '
        'greutateNeta
        '
        Me.greutateNeta.DecimalPlaces = 2
        Me.greutateNeta.Location = New System.Drawing.Point(496, 5)
        Me.greutateNeta.Maximum = New Decimal(New Integer() {-727379969, 232, 0, 0})
        Me.greutateNeta.Name = "greutateNeta"
        Me.greutateNeta.Size = New System.Drawing.Size(165, 20)
        Me.greutateNeta.TabIndex = 6
        Me.greutateNeta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.Location = New System.Drawing.Point(378, 6)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(85, 13)
        Me.Label53.TabIndex = 208
        Me.Label53.Text = "Greutate netă"
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(660, 9)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(19, 13)
        Me.Label56.TabIndex = 209
        Me.Label56.Text = "kg"
        '
        'vcodTarifar
        '
        Me.vcodTarifar.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vcodTarifar.Location = New System.Drawing.Point(328, 27)
        Me.vcodTarifar.Name = "vcodTarifar"
        Me.vcodTarifar.Size = New System.Drawing.Size(16, 16)
        Me.vcodTarifar.TabIndex = 206
        Me.vcodTarifar.TabStop = False
        Me.vcodTarifar.Visible = False
        '
        'vcantitate
        '
        Me.vcantitate.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vcantitate.Location = New System.Drawing.Point(328, 70)
        Me.vcantitate.Name = "vcantitate"
        Me.vcantitate.Size = New System.Drawing.Size(16, 16)
        Me.vcantitate.TabIndex = 205
        Me.vcantitate.TabStop = False
        Me.vcantitate.Visible = False
        '
        'vdenumireMarfa
        '
        Me.vdenumireMarfa.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vdenumireMarfa.Location = New System.Drawing.Point(328, 6)
        Me.vdenumireMarfa.Name = "vdenumireMarfa"
        Me.vdenumireMarfa.Size = New System.Drawing.Size(16, 16)
        Me.vdenumireMarfa.TabIndex = 204
        Me.vdenumireMarfa.TabStop = False
        Me.vdenumireMarfa.Visible = False
        '
        'btnCancelbunTransportat
        '
        Me.btnCancelbunTransportat.Location = New System.Drawing.Point(359, 88)
        Me.btnCancelbunTransportat.Name = "btnCancelbunTransportat"
        Me.btnCancelbunTransportat.Size = New System.Drawing.Size(68, 22)
        Me.btnCancelbunTransportat.TabIndex = 11
        Me.btnCancelbunTransportat.Text = "Renunță"
        Me.btnCancelbunTransportat.UseVisualStyleBackColor = True
        '
        'btnSavebunTransportat
        '
        Me.btnSavebunTransportat.Location = New System.Drawing.Point(292, 88)
        Me.btnSavebunTransportat.Name = "btnSavebunTransportat"
        Me.btnSavebunTransportat.Size = New System.Drawing.Size(68, 22)
        Me.btnSavebunTransportat.TabIndex = 10
        Me.btnSavebunTransportat.Text = "Salvează"
        Me.btnSavebunTransportat.UseVisualStyleBackColor = True
        '
        'codScopOperatiune
        '
        Me.codScopOperatiune.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.codScopOperatiune.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.codScopOperatiune.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.codScopOperatiune.FormattingEnabled = True
        Me.codScopOperatiune.Location = New System.Drawing.Point(125, 45)
        Me.codScopOperatiune.Name = "codScopOperatiune"
        Me.codScopOperatiune.Size = New System.Drawing.Size(200, 21)
        Me.codScopOperatiune.TabIndex = 3
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(7, 47)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(100, 13)
        Me.Label52.TabIndex = 199
        Me.Label52.Text = "Scop operațiune"
        '
        'valoareLeiFaraTva
        '
        Me.valoareLeiFaraTva.DecimalPlaces = 2
        Me.valoareLeiFaraTva.Location = New System.Drawing.Point(496, 47)
        Me.valoareLeiFaraTva.Maximum = New Decimal(New Integer() {-727379969, 232, 0, 0})
        Me.valoareLeiFaraTva.Name = "valoareLeiFaraTva"
        Me.valoareLeiFaraTva.Size = New System.Drawing.Size(165, 20)
        Me.valoareLeiFaraTva.TabIndex = 8
        Me.valoareLeiFaraTva.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(378, 48)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(104, 13)
        Me.Label51.TabIndex = 198
        Me.Label51.Text = "Valoare fără TVA"
        '
        'greutateBruta
        '
        Me.greutateBruta.DecimalPlaces = 2
        Me.greutateBruta.Location = New System.Drawing.Point(496, 26)
        Me.greutateBruta.Maximum = New Decimal(New Integer() {-727379969, 232, 0, 0})
        Me.greutateBruta.Name = "greutateBruta"
        Me.greutateBruta.Size = New System.Drawing.Size(165, 20)
        Me.greutateBruta.TabIndex = 7
        Me.greutateBruta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(378, 27)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(89, 13)
        Me.Label50.TabIndex = 197
        Me.Label50.Text = "Greutate brută"
        '
        'codUnitateMasura
        '
        Me.codUnitateMasura.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.codUnitateMasura.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.codUnitateMasura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.codUnitateMasura.FormattingEnabled = True
        Me.codUnitateMasura.Location = New System.Drawing.Point(238, 67)
        Me.codUnitateMasura.Name = "codUnitateMasura"
        Me.codUnitateMasura.Size = New System.Drawing.Size(87, 21)
        Me.codUnitateMasura.TabIndex = 5
        '
        'cantitate
        '
        Me.cantitate.DecimalPlaces = 2
        Me.cantitate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cantitate.Location = New System.Drawing.Point(125, 67)
        Me.cantitate.Maximum = New Decimal(New Integer() {-727379969, 232, 0, 0})
        Me.cantitate.Name = "cantitate"
        Me.cantitate.Size = New System.Drawing.Size(112, 21)
        Me.cantitate.TabIndex = 4
        Me.cantitate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(7, 68)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(58, 13)
        Me.Label49.TabIndex = 196
        Me.Label49.Text = "Cantitate"
        '
        'codTarifar
        '
        Me.codTarifar.Location = New System.Drawing.Point(125, 24)
        Me.codTarifar.Name = "codTarifar"
        Me.codTarifar.Size = New System.Drawing.Size(200, 20)
        Me.codTarifar.TabIndex = 2
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(7, 27)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(66, 13)
        Me.Label48.TabIndex = 192
        Me.Label48.Text = "Cod tarifar"
        '
        'denumireMarfa
        '
        Me.denumireMarfa.Location = New System.Drawing.Point(125, 3)
        Me.denumireMarfa.Name = "denumireMarfa"
        Me.denumireMarfa.Size = New System.Drawing.Size(200, 20)
        Me.denumireMarfa.TabIndex = 1
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(7, 6)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(60, 13)
        Me.Label47.TabIndex = 190
        Me.Label47.Text = "Denumire"
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(660, 30)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(19, 13)
        Me.Label54.TabIndex = 200
        Me.Label54.Text = "kg"
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(660, 50)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(21, 13)
        Me.Label55.TabIndex = 201
        Me.Label55.Text = "Lei"
        '
        'btnAddbunTransportat
        '
        Me.btnAddbunTransportat.Location = New System.Drawing.Point(6, 422)
        Me.btnAddbunTransportat.Name = "btnAddbunTransportat"
        Me.btnAddbunTransportat.Size = New System.Drawing.Size(68, 23)
        Me.btnAddbunTransportat.TabIndex = 2
        Me.btnAddbunTransportat.Text = "Adaugă"
        Me.btnAddbunTransportat.UseVisualStyleBackColor = True
        '
        'DataGridView3
        '
        Me.DataGridView3.AllowUserToAddRows = False
        Me.DataGridView3.AllowUserToDeleteRows = False
        Me.DataGridView3.AllowUserToResizeRows = False
        Me.DataGridView3.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView3.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!)
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridView3.ColumnHeadersHeight = 20
        Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_denumireMarfa, Me.col_codScopOperatiune, Me.col_cantitate, Me.col_codUnitateMasura, Me.col_codUnitateMasuraText, Me.col_greutateNeta, Me.col_greutateBruta, Me.col_valoareLeiFaraTva, Me.col_codTarifar, Me.col_refDeclarant})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.Transparent
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView3.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridView3.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView3.GridColor = System.Drawing.Color.White
        Me.DataGridView3.Location = New System.Drawing.Point(6, 10)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.ReadOnly = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView3.RowHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView3.RowHeadersVisible = False
        Me.DataGridView3.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView3.ShowCellToolTips = False
        Me.DataGridView3.Size = New System.Drawing.Size(692, 410)
        Me.DataGridView3.TabIndex = 1
        Me.DataGridView3.TabStop = False
        '
        'col_denumireMarfa
        '
        Me.col_denumireMarfa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.col_denumireMarfa.HeaderText = "Denumire"
        Me.col_denumireMarfa.Name = "col_denumireMarfa"
        Me.col_denumireMarfa.ReadOnly = True
        Me.col_denumireMarfa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'col_codScopOperatiune
        '
        Me.col_codScopOperatiune.HeaderText = "Scop"
        Me.col_codScopOperatiune.Name = "col_codScopOperatiune"
        Me.col_codScopOperatiune.ReadOnly = True
        Me.col_codScopOperatiune.Visible = False
        '
        'col_cantitate
        '
        Me.col_cantitate.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_cantitate.DefaultCellStyle = DataGridViewCellStyle16
        Me.col_cantitate.HeaderText = "Cantitate"
        Me.col_cantitate.Name = "col_cantitate"
        Me.col_cantitate.ReadOnly = True
        Me.col_cantitate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_cantitate.Width = 70
        '
        'col_codUnitateMasura
        '
        Me.col_codUnitateMasura.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_codUnitateMasura.HeaderText = "U.M. Cod"
        Me.col_codUnitateMasura.Name = "col_codUnitateMasura"
        Me.col_codUnitateMasura.ReadOnly = True
        Me.col_codUnitateMasura.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_codUnitateMasura.Visible = False
        Me.col_codUnitateMasura.Width = 40
        '
        'col_codUnitateMasuraText
        '
        Me.col_codUnitateMasuraText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_codUnitateMasuraText.HeaderText = "U.M. "
        Me.col_codUnitateMasuraText.Name = "col_codUnitateMasuraText"
        Me.col_codUnitateMasuraText.ReadOnly = True
        Me.col_codUnitateMasuraText.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_codUnitateMasuraText.Width = 40
        '
        'col_greutateNeta
        '
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_greutateNeta.DefaultCellStyle = DataGridViewCellStyle17
        Me.col_greutateNeta.HeaderText = "Greutate netă"
        Me.col_greutateNeta.Name = "col_greutateNeta"
        Me.col_greutateNeta.ReadOnly = True
        Me.col_greutateNeta.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.col_greutateNeta.Visible = False
        '
        'col_greutateBruta
        '
        Me.col_greutateBruta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_greutateBruta.DefaultCellStyle = DataGridViewCellStyle18
        Me.col_greutateBruta.HeaderText = "Greutate brută"
        Me.col_greutateBruta.Name = "col_greutateBruta"
        Me.col_greutateBruta.ReadOnly = True
        Me.col_greutateBruta.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'col_valoareLeiFaraTva
        '
        Me.col_valoareLeiFaraTva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.col_valoareLeiFaraTva.DefaultCellStyle = DataGridViewCellStyle2
        Me.col_valoareLeiFaraTva.HeaderText = "Valoare"
        Me.col_valoareLeiFaraTva.Name = "col_valoareLeiFaraTva"
        Me.col_valoareLeiFaraTva.ReadOnly = True
        Me.col_valoareLeiFaraTva.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'col_codTarifar
        '
        Me.col_codTarifar.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.col_codTarifar.HeaderText = "Cod tarifar"
        Me.col_codTarifar.Name = "col_codTarifar"
        Me.col_codTarifar.ReadOnly = True
        Me.col_codTarifar.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'col_refDeclarant
        '
        Me.col_refDeclarant.HeaderText = "Referință"
        Me.col_refDeclarant.Name = "col_refDeclarant"
        Me.col_refDeclarant.ReadOnly = True
        Me.col_refDeclarant.Visible = False
        '
        'vDataGridView3
        '
        Me.vDataGridView3.Image = Global.ixvebex.My.Resources.Resources.at
        Me.vDataGridView3.Location = New System.Drawing.Point(701, 13)
        Me.vDataGridView3.Name = "vDataGridView3"
        Me.vDataGridView3.Size = New System.Drawing.Size(16, 16)
        Me.vDataGridView3.TabIndex = 175
        Me.vDataGridView3.TabStop = False
        Me.vDataGridView3.Visible = False
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.White
        Me.TabPage4.Controls.Add(Me.btnExportXML)
        Me.TabPage4.Controls.Add(Me.btnImportXML)
        Me.TabPage4.Controls.Add(Me.GroupBox8)
        Me.TabPage4.Controls.Add(Me.GroupBox7)
        Me.TabPage4.Location = New System.Drawing.Point(124, 0)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(725, 501)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Recapitulare"
        '
        'btnExportXML
        '
        Me.btnExportXML.Location = New System.Drawing.Point(90, 473)
        Me.btnExportXML.Name = "btnExportXML"
        Me.btnExportXML.Size = New System.Drawing.Size(78, 22)
        Me.btnExportXML.TabIndex = 4
        Me.btnExportXML.Text = "Export XML"
        Me.btnExportXML.UseVisualStyleBackColor = True
        '
        'btnImportXML
        '
        Me.btnImportXML.Location = New System.Drawing.Point(13, 473)
        Me.btnImportXML.Name = "btnImportXML"
        Me.btnImportXML.Size = New System.Drawing.Size(78, 22)
        Me.btnImportXML.TabIndex = 3
        Me.btnImportXML.Text = "Import XML"
        Me.btnImportXML.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.VerifyRez)
        Me.GroupBox8.Location = New System.Drawing.Point(7, 82)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(706, 110)
        Me.GroupBox8.TabIndex = 2
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Verificare"
        '
        'VerifyRez
        '
        Me.VerifyRez.Location = New System.Drawing.Point(7, 16)
        Me.VerifyRez.Name = "VerifyRez"
        Me.VerifyRez.Size = New System.Drawing.Size(694, 89)
        Me.VerifyRez.TabIndex = 0
        Me.VerifyRez.Text = "e"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label61)
        Me.GroupBox7.Controls.Add(Me.Label60)
        Me.GroupBox7.Controls.Add(Me.Label58)
        Me.GroupBox7.Controls.Add(Me.GreutateBrutaTotala)
        Me.GroupBox7.Controls.Add(Me.Label59)
        Me.GroupBox7.Controls.Add(Me.ValoareLeiTotala)
        Me.GroupBox7.Location = New System.Drawing.Point(6, 10)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(706, 66)
        Me.GroupBox7.TabIndex = 1
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Totaluri"
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(289, 41)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(21, 13)
        Me.Label61.TabIndex = 189
        Me.Label61.Text = "Lei"
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(289, 20)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(19, 13)
        Me.Label60.TabIndex = 188
        Me.Label60.Text = "kg"
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(6, 20)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(104, 13)
        Me.Label58.TabIndex = 184
        Me.Label58.Text = "Greutate brută totală"
        '
        'GreutateBrutaTotala
        '
        Me.GreutateBrutaTotala.Location = New System.Drawing.Point(124, 20)
        Me.GreutateBrutaTotala.Name = "GreutateBrutaTotala"
        Me.GreutateBrutaTotala.Size = New System.Drawing.Size(163, 13)
        Me.GreutateBrutaTotala.TabIndex = 185
        Me.GreutateBrutaTotala.Text = "0.00"
        Me.GreutateBrutaTotala.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(6, 41)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(72, 13)
        Me.Label59.TabIndex = 186
        Me.Label59.Text = "Valoare totală"
        '
        'ValoareLeiTotala
        '
        Me.ValoareLeiTotala.Location = New System.Drawing.Point(124, 41)
        Me.ValoareLeiTotala.Name = "ValoareLeiTotala"
        Me.ValoareLeiTotala.Size = New System.Drawing.Size(163, 13)
        Me.ValoareLeiTotala.TabIndex = 187
        Me.ValoareLeiTotala.Text = "0.00"
        Me.ValoareLeiTotala.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Dialog27
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(849, 501)
        Me.Controls.Add(Me.DotNetBarTabcontrol1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog27"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BelriLix - Compune transport"
        Me.MenunotificariAnterioare.ResumeLayout(False)
        Me.MenudocumenteTransport.ResumeLayout(False)
        Me.MenubunuriTransportate.ResumeLayout(False)
        Me.DotNetBarTabcontrol1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.PaneldocumenteTransport.ResumeLayout(False)
        Me.PaneldocumenteTransport.PerformLayout()
        CType(Me.vobservatiiDocument, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vDataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.vdataTransport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vcodTaraOrgTransport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vnrRemorca2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vnrRemorca1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vnrVehicul, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vdenumireOrgTransport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vcodOrgTransport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.vpartenerComercialcodTara, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vpartenerComercialdenumire, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vpartenerComercialcod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelnotificariAnterioare.ResumeLayout(False)
        Me.PanelnotificariAnterioare.PerformLayout()
        CType(Me.vnotificareAnterioaraUIT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vcorectieUIT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vcodDeclarant, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.FinalTraseu.ResumeLayout(False)
        Me.FinalTraseu.PerformLayout()
        CType(Me.vFinalcodPostal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vFinaldenumireStrada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vFinaldenumireLocalitate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vFinalTraseu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StartTraseu.ResumeLayout(False)
        Me.StartTraseu.PerformLayout()
        CType(Me.vStartcodPostal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vStartTraseu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vStartdenumireStrada, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vStartdenumireLocalitate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.PanelbunuriTransportate.ResumeLayout(False)
        Me.PanelbunuriTransportate.PerformLayout()
        CType(Me.DataGridView10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vvaloareLeiFaraTva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vgreutateNeta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vgreutateBruta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.greutateNeta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vcodTarifar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vcantitate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vdenumireMarfa, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.valoareLeiFaraTva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.greutateBruta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cantitate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vDataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
