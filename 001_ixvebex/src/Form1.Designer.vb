Partial Class Form1
    Inherits System.Windows.Forms.Form


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuDecl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.IncearcaDinNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.IgnoraVerificarea = New System.Windows.Forms.ToolStripMenuItem()
        Me.DePreia = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeschideDeclaratia = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteDeclaratia = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeschideRecipisa = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteRecipisa = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparestePerechea = New System.Windows.Forms.ToolStripMenuItem()
        Me.VerificareTVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopiazaDatele = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransmiteEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.OP_tsmenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.Vizibilitate = New System.Windows.Forms.ToolStripMenuItem()
        Me.AvansatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeschidePDFEditabil = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeschideXml = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeschideZip = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.Reanalizeaza = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeStatusPlati = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdaugaSolicitareSPV = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModificaFirmaDe = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeDecl = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeclCautaLu = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeclCauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTbl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.v_decui = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_deamef = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_derecip_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_derecip_data = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_deemail_de_stare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_deopfv = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_deusn = New System.Windows.Forms.ToolStripMenuItem()
        Me.deseparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeReseteazaColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeOrdonareImplicita = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSpv = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeschideDoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeschideAtasament = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteSPV = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvMarcheazaCaNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransmiteEmailSPV = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvOP_tsmenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvCerereDeCompensare = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvGenereazaF4109 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvAdaugaSolicitari = New System.Windows.Forms.ToolStripMenuItem()
        Me.IncearcaDinNouSPV = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvVizibilitate = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeSPV = New System.Windows.Forms.ToolStripMenuItem()
        Me.AvansatToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvReanalizeaza = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvStergeStatusPlati = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvCautaLu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvCauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvMenuTbl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.v_spcui = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spdescarcat = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_sptip = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spanafId = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spsolicitare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spsolicitat = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spintrebare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spemail_sp_stare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spplati = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_spusn = New System.Windows.Forms.ToolStripMenuItem()
        Me.spseparatopr = New System.Windows.Forms.ToolStripSeparator()
        Me.SpReseteazaColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpOrdonareImplicita = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FormularePDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdaugaFisiere = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportDeclartiiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteDeclaratiiToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteRecipiseToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TiparesteToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.VizibilitateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AscundeLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.AscundeToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArataLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArataToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.AvansatToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReanalizeazaToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeExportToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransmiteEmailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListaPlatiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IncearcaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeToateCuErori = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeToateInAnaliza = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeAfisareColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvMenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.spvSolicitareNoua = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvIncearcaDinNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvDatorii = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvCompensari = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvExtraseTrez = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvBilanturi = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvNeconcordante = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvMesaje = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvTiparesteToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvMarcheazaLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvMarcheazaNouLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvMarcheazaVazutLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpvVizibilitateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvAscundeLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvAscundeToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvArataLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvArataToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvTransmiteEmailToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.spvTransmitePlati = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpExportToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpStergeToateCuErori = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpAfisareColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.stico = New System.Windows.Forms.ToolStripStatusLabel()
        Me.prico = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pgr = New System.Windows.Forms.ToolStripProgressBar()
        Me.statuslabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statusblank = New System.Windows.Forms.ToolStripStatusLabel()
        Me.statustel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.fiMenuTbl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.v_fiali = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fi_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_firegcom = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiadresa = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_ficert = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fivector = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiobs = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fires = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fitrez = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_ficaen = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiemail = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fitel = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_firep = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_figrupa = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiprts = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiemls = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiab = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiac = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fispv = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiefa = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fietr = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiepl = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fistp = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fiusn = New System.Windows.Forms.ToolStripMenuItem()
        Me.fiseparator = New System.Windows.Forms.ToolStripSeparator()
        Me.FiReseteazaColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.FiOrdonareImplicita = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFirme = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ModificaFirma = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopiazaCif = New System.Windows.Forms.ToolStripMenuItem()
        Me.StergeFirma = New System.Windows.Forms.ToolStripMenuItem()
        Me.fiTransmiteEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.fiOP = New System.Windows.Forms.ToolStripMenuItem()
        Me.fiOPCP = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdaugaSolicitareSPVFirma = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdaugaSolicitareActivitati = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormularePDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenereazaF4109 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FirmeCauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.fiMenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RaportToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportVector = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportAMEF = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportSume = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportStare = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportActivitati = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportDeclaratii = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportRectificative = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdaugaFirma = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModificaFirmaImplicit = New System.Windows.Forms.ToolStripMenuItem()
        Me.FiExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.FiImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdaugaSolicitariSPV = New System.Windows.Forms.ToolStripMenuItem()
        Me.ActualizareDateFirme = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenereazaF4109XML = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenereazaD100XML = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenereazaD112XML = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenereazaDocumenteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrimitePlatiVector = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransmiteSumarFacturi = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransmiteEmailSMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportAMEFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FiAfisareColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuFact = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FaIncearcaDinNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaIgnoraVerificarea = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaPreia = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaDeschidePDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaDeschideXML = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaDeschideZIP = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaTipareste = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaMarcheazaCaNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaCopiazaDatele = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaCompuneTr = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaTransmiteEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaTransmiteObiectie = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaVizibilitate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaContract = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaAvansat = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaReanalizeaza = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaCautaLu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaCauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.faMenuTbl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.v_fatip = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_facif = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_facif_f = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_facif_c = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fafirma_l = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fafact_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fafact_data = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fafact_sum = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fafact_ctr = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fafact_ord = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_faaviz_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_farecip_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_famesaj_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_farecip_data = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_faemail_fa_stare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_fausn = New System.Windows.Forms.ToolStripMenuItem()
        Me.faseparator = New System.Windows.Forms.ToolStripSeparator()
        Me.FaReseteazaColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaOrdonareImplicita = New System.Windows.Forms.ToolStripMenuItem()
        Me.faMenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FaCompuneFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaAdaugaFisiere = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaIncearcaDinNouToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaContinuaTransmitereaToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaRaportFacturi = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaTiparesteToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaMarcheazaLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaMarcheazaNouLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaMarcheazaVazutLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaVizibilitateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaAscundeLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaAscundeToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaArataLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaArataToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaTransmiteEmailToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaExportToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaStergeToateCuErori = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaAfisareColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTran = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TrIncearcaDinNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrIgnoraVerificarea = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrModifica = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrPreia = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrDeschidePDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrDeschideXML = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrTipareste = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrCopiazaUit = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrActiuni = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrConfirmare1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrModificare1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrStergere1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrCorectie = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrMarcheazaCaNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrCopiazaDatele = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrTransmiteEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrVizibilitate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrAvansat = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrReanalizeaza = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrCautaLu = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrCauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrMenuTbl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.v_trcif = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trfirma_p = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trfirma_t = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trtr_tipop = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trvehicul = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trtr_data = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trtr_ref = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trrecip_uit = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trrecip_id = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trrecip_data = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_tremail_tr_stare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_trusn = New System.Windows.Forms.ToolStripMenuItem()
        Me.trseparator = New System.Windows.Forms.ToolStripSeparator()
        Me.TrReseteazaColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrOrdonareImplicita = New System.Windows.Forms.ToolStripMenuItem()
        Me.trMenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TrCompuneTransport = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrAdaugaFisiere = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrIncearcaDinNouToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrContinuaTransmitereaToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrRaport = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrConfirmari = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrConfirmare = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrModificare = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrStergere = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrTiparesteToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrMarcheazaLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrMarcheazaNouLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrMarcheazaVazutLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrAscundeLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrAscundeToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrArataLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrArataToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrTransmiteEmailToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrExportToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrStergeToateCuErori = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrAfisareColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAc = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AcDetalii = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcPreia = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcAdaugaSolicitari = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcVizibilitate = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcSterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcCautaLu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcCauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcMenuTbl = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.v_accui = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_accontract = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acactivitate = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acdata_init = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acdata_final = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acres = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acfurnizor = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acemail_ac_stare = New System.Windows.Forms.ToolStripMenuItem()
        Me.v_acusn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AcReseteazaColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcOrdonareImplicita = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcMenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AcAdaugaSolicitare = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcActualizeaza = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcRaportActivitati = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcViz = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcAscundeLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcAscundeToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcArataLista = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcArataToate = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcTransmiteEmailSMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcAfisareColoane = New System.Windows.Forms.ToolStripMenuItem()
        Me.btn_update = New System.Windows.Forms.Button()
        Me.iver = New System.Windows.Forms.Label()
        Me.DotNetBarTabcontrol1 = New ixvebex.DotNetBarTabcontrol()
        Me.tabde = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.de_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.defirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.decui = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.deluna = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.detip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.deamef = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.destare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.derecip_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.derecip_data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.deemail_de_stare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.deplati = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.deusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btninstrumente = New System.Windows.Forms.Button()
        Me.depp = New System.Windows.Forms.PictureBox()
        Me.deurmz = New System.Windows.Forms.Label()
        Me.paneldesearch = New System.Windows.Forms.Panel()
        Me.defss = New System.Windows.Forms.PictureBox()
        Me.defsearch = New System.Windows.Forms.RichTextBox()
        Me.defsc = New System.Windows.Forms.Label()
        Me.upd = New System.Windows.Forms.Label()
        Me.ibox = New System.Windows.Forms.LinkLabel()
        Me.destart = New System.Windows.Forms.Label()
        Me.tabfa = New System.Windows.Forms.TabPage()
        Me.DataGridView4 = New System.Windows.Forms.DataGridView()
        Me.fa_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fatip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.facif = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafirma_f = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.facif_f = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafirma_c = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.facif_c = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafirma_l = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafact_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafact_data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafact_sum = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafact_ctr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fafact_ord = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.faaviz_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fastare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.farecip_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.famesaj_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.farecip_data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.faemail_fa_stare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fausn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.fabtninstrumente = New System.Windows.Forms.Button()
        Me.faurmz = New System.Windows.Forms.Label()
        Me.fvpp = New System.Windows.Forms.PictureBox()
        Me.faupd = New System.Windows.Forms.Label()
        Me.panelfasearch = New System.Windows.Forms.Panel()
        Me.fafss = New System.Windows.Forms.PictureBox()
        Me.fafsearch = New System.Windows.Forms.RichTextBox()
        Me.fafsc = New System.Windows.Forms.Label()
        Me.faibox = New System.Windows.Forms.Label()
        Me.fastart = New System.Windows.Forms.Label()
        Me.tabtr = New System.Windows.Forms.TabPage()
        Me.DataGridView5 = New System.Windows.Forms.DataGridView()
        Me.tr_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trfirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trcif = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trfirma_p = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trfirma_t = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trtr_tipop = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trvehicul = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trtr_data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trtr_ref = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trstare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trrecip_uit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trrecip_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trrecip_data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tremail_tr_stare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.trbtninstrumente = New System.Windows.Forms.Button()
        Me.trurmz = New System.Windows.Forms.Label()
        Me.tvpp = New System.Windows.Forms.PictureBox()
        Me.trupd = New System.Windows.Forms.Label()
        Me.paneltrsearch = New System.Windows.Forms.Panel()
        Me.trfss = New System.Windows.Forms.PictureBox()
        Me.trfsearch = New System.Windows.Forms.RichTextBox()
        Me.trfsc = New System.Windows.Forms.Label()
        Me.tribox = New System.Windows.Forms.Label()
        Me.trstart = New System.Windows.Forms.Label()
        Me.tabsp = New System.Windows.Forms.TabPage()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.sp_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spfirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spcui = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spdata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spdescarcat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sptip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spdetalii = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spstare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spanafId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spsolicitare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spsolicitat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spintrebare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spemail_sp_stare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spplati = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.spvbtninstrumente = New System.Windows.Forms.Button()
        Me.spurmz = New System.Windows.Forms.Label()
        Me.panelspsearch = New System.Windows.Forms.Panel()
        Me.spfss = New System.Windows.Forms.PictureBox()
        Me.spfsearch = New System.Windows.Forms.RichTextBox()
        Me.spfsc = New System.Windows.Forms.Label()
        Me.spvupd = New System.Windows.Forms.Label()
        Me.spvibox = New System.Windows.Forms.Label()
        Me.tabac = New System.Windows.Forms.TabPage()
        Me.DataGridView6 = New System.Windows.Forms.DataGridView()
        Me.ac_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acfirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.accui = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.accontract = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acactivitate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acdata_init = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acdata_final = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acstare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acfurnizor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acemail_ac_stare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.acusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.AcInstrumente = New System.Windows.Forms.Button()
        Me.acupd = New System.Windows.Forms.Label()
        Me.acurmz = New System.Windows.Forms.Label()
        Me.panelacsearch = New System.Windows.Forms.Panel()
        Me.acfss = New System.Windows.Forms.PictureBox()
        Me.acfsearch = New System.Windows.Forms.RichTextBox()
        Me.acfsc = New System.Windows.Forms.Label()
        Me.tabcf = New System.Windows.Forms.TabPage()
        Me.DataGridView3 = New System.Windows.Forms.DataGridView()
        Me.fiid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fifirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiali = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fi_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.firegcom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiadresa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ficert = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fivector = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiobs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fires = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fitrez = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ficaen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiemail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fitel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.firep = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.figrupa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiprts = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiemls = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiab = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiac = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fispv = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiefa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fietr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiepl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fistp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fiusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.fibtninstrumente = New System.Windows.Forms.Button()
        Me.fiupd = New System.Windows.Forms.Label()
        Me.panelfisearch = New System.Windows.Forms.Panel()
        Me.fifss = New System.Windows.Forms.PictureBox()
        Me.fifsearch = New System.Windows.Forms.RichTextBox()
        Me.fifsc = New System.Windows.Forms.Label()
        Me.fiibox = New System.Windows.Forms.Label()
        Me.tabae = New System.Windows.Forms.TabPage()
        Me.Button_ConfigurareRapida = New System.Windows.Forms.Button()
        Me.Button_Optim = New System.Windows.Forms.Button()
        Me.Button_Outbox = New System.Windows.Forms.Button()
        Me.Button_Inbox = New System.Windows.Forms.Button()
        Me.Button_VerificareD394 = New System.Windows.Forms.Button()
        Me.Button_OPFVOnline = New System.Windows.Forms.Button()
        Me.Button_Dukintegrator = New System.Windows.Forms.Button()
        Me.Button_DespreBelriLix = New System.Windows.Forms.Button()
        Me.Button_ManualUtilizare = New System.Windows.Forms.Button()
        Me.Button_InregistrareFirma = New System.Windows.Forms.Button()
        Me.Button_SeteazaPinToken = New System.Windows.Forms.Button()
        Me.Button_SetariAplicatie = New System.Windows.Forms.Button()
        Me.MenuDecl.SuspendLayout()
        Me.MenuTbl.SuspendLayout()
        Me.MenuSpv.SuspendLayout()
        Me.spvMenuTbl.SuspendLayout()
        Me.MenuInstrumente.SuspendLayout()
        Me.spvMenuInstrumente.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.fiMenuTbl.SuspendLayout()
        Me.MenuFirme.SuspendLayout()
        Me.fiMenuInstrumente.SuspendLayout()
        Me.MenuFact.SuspendLayout()
        Me.faMenuTbl.SuspendLayout()
        Me.faMenuInstrumente.SuspendLayout()
        Me.MenuTran.SuspendLayout()
        Me.TrMenuTbl.SuspendLayout()
        Me.trMenuInstrumente.SuspendLayout()
        Me.MenuAc.SuspendLayout()
        Me.AcMenuTbl.SuspendLayout()
        Me.AcMenuInstrumente.SuspendLayout()
        Me.DotNetBarTabcontrol1.SuspendLayout()
        Me.tabde.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.depp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.paneldesearch.SuspendLayout()
        CType(Me.defss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabfa.SuspendLayout()
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.fvpp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelfasearch.SuspendLayout()
        CType(Me.fafss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabtr.SuspendLayout()
        CType(Me.DataGridView5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.tvpp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.paneltrsearch.SuspendLayout()
        CType(Me.trfss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabsp.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.panelspsearch.SuspendLayout()
        CType(Me.spfss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabac.SuspendLayout()
        CType(Me.DataGridView6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.panelacsearch.SuspendLayout()
        CType(Me.acfss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabcf.SuspendLayout()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.panelfisearch.SuspendLayout()
        CType(Me.fifss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabae.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuDecl
        '
        Me.MenuDecl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IncearcaDinNou, Me.IgnoraVerificarea, Me.DePreia, Me.DeschideDeclaratia, Me.TiparesteDeclaratia, Me.DeschideRecipisa, Me.TiparesteRecipisa, Me.TiparestePerechea, Me.VerificareTVA, Me.CopiazaDatele, Me.TransmiteEmail, Me.OP_tsmenu, Me.Vizibilitate, Me.AvansatToolStripMenuItem, Me.StergeDecl, Me.DeclCautaLu, Me.DeclCauta})
        Me.MenuDecl.Name = "ContextMenuStrip1"
        Me.MenuDecl.Size = New System.Drawing.Size(193, 378)
        '
        'IncearcaDinNou
        '
        Me.IncearcaDinNou.Image = My.Resources.Resources.refresh
        Me.IncearcaDinNou.Name = "IncearcaDinNou"
        Me.IncearcaDinNou.Size = New System.Drawing.Size(192, 22)
        Me.IncearcaDinNou.Text = "Încearcă din nou"
        '
        'IgnoraVerificarea
        '
        Me.IgnoraVerificarea.Image = My.Resources.Resources.fastforward
        Me.IgnoraVerificarea.Name = "IgnoraVerificarea"
        Me.IgnoraVerificarea.Size = New System.Drawing.Size(192, 22)
        Me.IgnoraVerificarea.Text = "Continuă transmiterea"
        '
        'DePreia
        '
        Me.DePreia.Image = My.Resources.Resources.ok
        Me.DePreia.Name = "DePreia"
        Me.DePreia.Size = New System.Drawing.Size(192, 22)
        Me.DePreia.Text = "Preia"
        '
        'DeschideDeclaratia
        '
        Me.DeschideDeclaratia.Image = My.Resources.Resources.pdf
        Me.DeschideDeclaratia.Name = "DeschideDeclaratia"
        Me.DeschideDeclaratia.Size = New System.Drawing.Size(192, 22)
        Me.DeschideDeclaratia.Text = "Deschide declarația"
        '
        'TiparesteDeclaratia
        '
        Me.TiparesteDeclaratia.Image = My.Resources.Resources.printer
        Me.TiparesteDeclaratia.Name = "TiparesteDeclaratia"
        Me.TiparesteDeclaratia.Size = New System.Drawing.Size(192, 22)
        Me.TiparesteDeclaratia.Text = "Tipărește declarația"
        '
        'DeschideRecipisa
        '
        Me.DeschideRecipisa.Image = My.Resources.Resources.pdf
        Me.DeschideRecipisa.Name = "DeschideRecipisa"
        Me.DeschideRecipisa.Size = New System.Drawing.Size(192, 22)
        Me.DeschideRecipisa.Text = "Deschide recipisa"
        '
        'TiparesteRecipisa
        '
        Me.TiparesteRecipisa.Image = My.Resources.Resources.printer
        Me.TiparesteRecipisa.Name = "TiparesteRecipisa"
        Me.TiparesteRecipisa.Size = New System.Drawing.Size(192, 22)
        Me.TiparesteRecipisa.Text = "Tipărește recipisa"
        '
        'TiparestePerechea
        '
        Me.TiparestePerechea.Image = My.Resources.Resources.printer
        Me.TiparestePerechea.Name = "TiparestePerechea"
        Me.TiparestePerechea.Size = New System.Drawing.Size(192, 22)
        Me.TiparestePerechea.Text = "Tipărește perechea"
        '
        'VerificareTVA
        '
        Me.VerificareTVA.Image = My.Resources.Resources.tick
        Me.VerificareTVA.Name = "VerificareTVA"
        Me.VerificareTVA.Size = New System.Drawing.Size(192, 22)
        Me.VerificareTVA.Text = "Verifică TVA"
        '
        'CopiazaDatele
        '
        Me.CopiazaDatele.Image = My.Resources.Resources.copy
        Me.CopiazaDatele.Name = "CopiazaDatele"
        Me.CopiazaDatele.Size = New System.Drawing.Size(192, 22)
        Me.CopiazaDatele.Text = "Copiază datele"
        '
        'TransmiteEmail
        '
        Me.TransmiteEmail.Image = My.Resources.Resources.email
        Me.TransmiteEmail.Name = "TransmiteEmail"
        Me.TransmiteEmail.Size = New System.Drawing.Size(192, 22)
        Me.TransmiteEmail.Text = "Transmite email"
        '
        'OP_tsmenu
        '
        Me.OP_tsmenu.Image = My.Resources.Resources.bc
        Me.OP_tsmenu.Name = "OP_tsmenu"
        Me.OP_tsmenu.Size = New System.Drawing.Size(192, 22)
        Me.OP_tsmenu.Text = "Document de plată"
        '
        'Vizibilitate
        '
        Me.Vizibilitate.Image = My.Resources.Resources.eye
        Me.Vizibilitate.Name = "Vizibilitate"
        Me.Vizibilitate.Size = New System.Drawing.Size(192, 22)
        Me.Vizibilitate.Text = "Vizibilitate"
        '
        'AvansatToolStripMenuItem
        '
        Me.AvansatToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeschidePDFEditabil, Me.DeschideXml, Me.DeschideZip, Me.DeExport, Me.Reanalizeaza, Me.StergeStatusPlati, Me.AdaugaSolicitareSPV, Me.ModificaFirmaDe})
        Me.AvansatToolStripMenuItem.Name = "AvansatToolStripMenuItem"
        Me.AvansatToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.AvansatToolStripMenuItem.Text = "Avansat"
        '
        'DeschidePDFEditabil
        '
        Me.DeschidePDFEditabil.Image = My.Resources.Resources.pdf
        Me.DeschidePDFEditabil.Name = "DeschidePDFEditabil"
        Me.DeschidePDFEditabil.Size = New System.Drawing.Size(188, 22)
        Me.DeschidePDFEditabil.Text = "Deschide PDF editabil"
        '
        'DeschideXml
        '
        Me.DeschideXml.Image = My.Resources.Resources.xml
        Me.DeschideXml.Name = "DeschideXml"
        Me.DeschideXml.Size = New System.Drawing.Size(188, 22)
        Me.DeschideXml.Text = "Deschide XML"
        '
        'DeschideZip
        '
        Me.DeschideZip.Image = My.Resources.Resources.folder_pg
        Me.DeschideZip.Name = "DeschideZip"
        Me.DeschideZip.Size = New System.Drawing.Size(188, 22)
        Me.DeschideZip.Text = "Deschide ZIP"
        '
        'DeExport
        '
        Me.DeExport.Image = My.Resources.Resources.folder_go
        Me.DeExport.Name = "DeExport"
        Me.DeExport.Size = New System.Drawing.Size(188, 22)
        Me.DeExport.Text = "Export fișiere"
        '
        'Reanalizeaza
        '
        Me.Reanalizeaza.Image = My.Resources.Resources.refresh
        Me.Reanalizeaza.Name = "Reanalizeaza"
        Me.Reanalizeaza.Size = New System.Drawing.Size(188, 22)
        Me.Reanalizeaza.Text = "Reanalizează"
        '
        'StergeStatusPlati
        '
        Me.StergeStatusPlati.Image = My.Resources.Resources.cross
        Me.StergeStatusPlati.Name = "StergeStatusPlati"
        Me.StergeStatusPlati.Size = New System.Drawing.Size(188, 22)
        Me.StergeStatusPlati.Text = "Șterge status Plăți"
        '
        'AdaugaSolicitareSPV
        '
        Me.AdaugaSolicitareSPV.Image = My.Resources.Resources.asterisk
        Me.AdaugaSolicitareSPV.Name = "AdaugaSolicitareSPV"
        Me.AdaugaSolicitareSPV.Size = New System.Drawing.Size(188, 22)
        Me.AdaugaSolicitareSPV.Text = "Adaugă solicitare SPV"
        '
        'ModificaFirmaDe
        '
        Me.ModificaFirmaDe.Image = My.Resources.Resources.wrench
        Me.ModificaFirmaDe.Name = "ModificaFirmaDe"
        Me.ModificaFirmaDe.Size = New System.Drawing.Size(188, 22)
        Me.ModificaFirmaDe.Text = "Modifică firma"
        '
        'StergeDecl
        '
        Me.StergeDecl.Image = My.Resources.Resources.cross
        Me.StergeDecl.Name = "StergeDecl"
        Me.StergeDecl.Size = New System.Drawing.Size(192, 22)
        Me.StergeDecl.Text = "Șterge"
        '
        'DeclCautaLu
        '
        Me.DeclCautaLu.Image = My.Resources.Resources.magnifier
        Me.DeclCautaLu.Name = "DeclCautaLu"
        Me.DeclCautaLu.Size = New System.Drawing.Size(192, 22)
        Me.DeclCautaLu.Text = "Cauta Lu"
        '
        'DeclCauta
        '
        Me.DeclCauta.Image = My.Resources.Resources.magnifier
        Me.DeclCauta.Name = "DeclCauta"
        Me.DeclCauta.Size = New System.Drawing.Size(192, 22)
        Me.DeclCauta.Text = "Cauta"
        '
        'MenuTbl
        '
        Me.MenuTbl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.v_decui, Me.v_deamef, Me.v_derecip_id, Me.v_derecip_data, Me.v_deemail_de_stare, Me.v_deopfv, Me.v_deusn, Me.deseparator, Me.DeReseteazaColoane, Me.DeOrdonareImplicita})
        Me.MenuTbl.Name = "MenuTbl"
        Me.MenuTbl.ShowCheckMargin = True
        Me.MenuTbl.ShowImageMargin = False
        Me.MenuTbl.Size = New System.Drawing.Size(174, 208)
        '
        'v_decui
        '
        Me.v_decui.CheckOnClick = True
        Me.v_decui.Name = "v_decui"
        Me.v_decui.Size = New System.Drawing.Size(173, 22)
        Me.v_decui.Text = "CIF"
        '
        'v_deamef
        '
        Me.v_deamef.CheckOnClick = True
        Me.v_deamef.Name = "v_deamef"
        Me.v_deamef.Size = New System.Drawing.Size(173, 22)
        Me.v_deamef.Text = "AMEF"
        '
        'v_derecip_id
        '
        Me.v_derecip_id.CheckOnClick = True
        Me.v_derecip_id.Name = "v_derecip_id"
        Me.v_derecip_id.Size = New System.Drawing.Size(173, 22)
        Me.v_derecip_id.Text = "Index"
        '
        'v_derecip_data
        '
        Me.v_derecip_data.CheckOnClick = True
        Me.v_derecip_data.Name = "v_derecip_data"
        Me.v_derecip_data.Size = New System.Drawing.Size(173, 22)
        Me.v_derecip_data.Text = "Data"
        '
        'v_deemail_de_stare
        '
        Me.v_deemail_de_stare.CheckOnClick = True
        Me.v_deemail_de_stare.Name = "v_deemail_de_stare"
        Me.v_deemail_de_stare.Size = New System.Drawing.Size(173, 22)
        Me.v_deemail_de_stare.Text = "Tr.Email"
        '
        'v_deopfv
        '
        Me.v_deopfv.CheckOnClick = True
        Me.v_deopfv.Name = "v_deopfv"
        Me.v_deopfv.Size = New System.Drawing.Size(173, 22)
        Me.v_deopfv.Text = "Plăți"
        '
        'v_deusn
        '
        Me.v_deusn.CheckOnClick = True
        Me.v_deusn.Name = "v_deusn"
        Me.v_deusn.Size = New System.Drawing.Size(173, 22)
        Me.v_deusn.Text = "User"
        '
        'deseparator
        '
        Me.deseparator.Name = "deseparator"
        Me.deseparator.Size = New System.Drawing.Size(170, 6)
        '
        'DeReseteazaColoane
        '
        Me.DeReseteazaColoane.Name = "DeReseteazaColoane"
        Me.DeReseteazaColoane.Size = New System.Drawing.Size(173, 22)
        Me.DeReseteazaColoane.Text = "Resetează coloane"
        '
        'DeOrdonareImplicita
        '
        Me.DeOrdonareImplicita.Name = "DeOrdonareImplicita"
        Me.DeOrdonareImplicita.Size = New System.Drawing.Size(173, 22)
        Me.DeOrdonareImplicita.Text = "Ordonare implicită"
        '
        'MenuSpv
        '
        Me.MenuSpv.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeschideDoc, Me.DeschideAtasament, Me.TiparesteSPV, Me.SpvMarcheazaCaNou, Me.SpExport, Me.TransmiteEmailSPV, Me.spvOP_tsmenu, Me.SpvCerereDeCompensare, Me.SpvGenereazaF4109, Me.SpvAdaugaSolicitari, Me.IncearcaDinNouSPV, Me.spvVizibilitate, Me.StergeSPV, Me.AvansatToolStripMenuItem1, Me.SpvCautaLu, Me.SpvCauta})
        Me.MenuSpv.Name = "MenuFirma"
        Me.MenuSpv.Size = New System.Drawing.Size(193, 356)
        '
        'DeschideDoc
        '
        Me.DeschideDoc.Image = My.Resources.Resources.pdf
        Me.DeschideDoc.Name = "DeschideDoc"
        Me.DeschideDoc.Size = New System.Drawing.Size(192, 22)
        Me.DeschideDoc.Text = "Deschide document"
        '
        'DeschideAtasament
        '
        Me.DeschideAtasament.Name = "DeschideAtasament"
        Me.DeschideAtasament.Size = New System.Drawing.Size(192, 22)
        Me.DeschideAtasament.Text = "Deschide atașament"
        '
        'TiparesteSPV
        '
        Me.TiparesteSPV.Image = My.Resources.Resources.printer
        Me.TiparesteSPV.Name = "TiparesteSPV"
        Me.TiparesteSPV.Size = New System.Drawing.Size(192, 22)
        Me.TiparesteSPV.Text = "Tipărește document"
        '
        'SpvMarcheazaCaNou
        '
        Me.SpvMarcheazaCaNou.Image = My.Resources.Resources.flag_green
        Me.SpvMarcheazaCaNou.Name = "SpvMarcheazaCaNou"
        Me.SpvMarcheazaCaNou.Size = New System.Drawing.Size(192, 22)
        Me.SpvMarcheazaCaNou.Text = "Marchează"
        '
        'SpExport
        '
        Me.SpExport.Image = My.Resources.Resources.folder_go
        Me.SpExport.Name = "SpExport"
        Me.SpExport.Size = New System.Drawing.Size(192, 22)
        Me.SpExport.Text = "Export fișier"
        '
        'TransmiteEmailSPV
        '
        Me.TransmiteEmailSPV.Image = My.Resources.Resources.email
        Me.TransmiteEmailSPV.Name = "TransmiteEmailSPV"
        Me.TransmiteEmailSPV.Size = New System.Drawing.Size(192, 22)
        Me.TransmiteEmailSPV.Text = "Transmite email"
        '
        'spvOP_tsmenu
        '
        Me.spvOP_tsmenu.Image = My.Resources.Resources.bc
        Me.spvOP_tsmenu.Name = "spvOP_tsmenu"
        Me.spvOP_tsmenu.Size = New System.Drawing.Size(192, 22)
        Me.spvOP_tsmenu.Text = "Document de plată"
        '
        'SpvCerereDeCompensare
        '
        Me.SpvCerereDeCompensare.Image = My.Resources.Resources.pdf
        Me.SpvCerereDeCompensare.Name = "SpvCerereDeCompensare"
        Me.SpvCerereDeCompensare.Size = New System.Drawing.Size(192, 22)
        Me.SpvCerereDeCompensare.Text = "Cerere de compensare"
        '
        'SpvGenereazaF4109
        '
        Me.SpvGenereazaF4109.Image = My.Resources.Resources.pdf
        Me.SpvGenereazaF4109.Name = "SpvGenereazaF4109"
        Me.SpvGenereazaF4109.Size = New System.Drawing.Size(192, 22)
        Me.SpvGenereazaF4109.Text = "Generează F4109"
        '
        'SpvAdaugaSolicitari
        '
        Me.SpvAdaugaSolicitari.Image = My.Resources.Resources.asterisk
        Me.SpvAdaugaSolicitari.Name = "SpvAdaugaSolicitari"
        Me.SpvAdaugaSolicitari.Size = New System.Drawing.Size(192, 22)
        Me.SpvAdaugaSolicitari.Text = "Adaugă solicitări"
        '
        'IncearcaDinNouSPV
        '
        Me.IncearcaDinNouSPV.Image = My.Resources.Resources.refresh
        Me.IncearcaDinNouSPV.Name = "IncearcaDinNouSPV"
        Me.IncearcaDinNouSPV.Size = New System.Drawing.Size(192, 22)
        Me.IncearcaDinNouSPV.Text = "Încearcă din nou"
        '
        'spvVizibilitate
        '
        Me.spvVizibilitate.Image = My.Resources.Resources.eye
        Me.spvVizibilitate.Name = "spvVizibilitate"
        Me.spvVizibilitate.Size = New System.Drawing.Size(192, 22)
        Me.spvVizibilitate.Text = "Vizibilitate"
        '
        'StergeSPV
        '
        Me.StergeSPV.Image = My.Resources.Resources.cross
        Me.StergeSPV.Name = "StergeSPV"
        Me.StergeSPV.Size = New System.Drawing.Size(192, 22)
        Me.StergeSPV.Text = "Șterge"
        '
        'AvansatToolStripMenuItem1
        '
        Me.AvansatToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SpvReanalizeaza, Me.SpvStergeStatusPlati})
        Me.AvansatToolStripMenuItem1.Name = "AvansatToolStripMenuItem1"
        Me.AvansatToolStripMenuItem1.Size = New System.Drawing.Size(192, 22)
        Me.AvansatToolStripMenuItem1.Text = "Avansat"
        '
        'SpvReanalizeaza
        '
        Me.SpvReanalizeaza.Image = My.Resources.Resources.refresh
        Me.SpvReanalizeaza.Name = "SpvReanalizeaza"
        Me.SpvReanalizeaza.Size = New System.Drawing.Size(167, 22)
        Me.SpvReanalizeaza.Text = "Reanalizează"
        '
        'SpvStergeStatusPlati
        '
        Me.SpvStergeStatusPlati.Image = My.Resources.Resources.cross
        Me.SpvStergeStatusPlati.Name = "SpvStergeStatusPlati"
        Me.SpvStergeStatusPlati.Size = New System.Drawing.Size(167, 22)
        Me.SpvStergeStatusPlati.Text = "Șterge status Plăți"
        '
        'SpvCautaLu
        '
        Me.SpvCautaLu.Image = My.Resources.Resources.magnifier
        Me.SpvCautaLu.Name = "SpvCautaLu"
        Me.SpvCautaLu.Size = New System.Drawing.Size(192, 22)
        Me.SpvCautaLu.Text = "Cauta Lu"
        '
        'SpvCauta
        '
        Me.SpvCauta.Image = My.Resources.Resources.magnifier
        Me.SpvCauta.Name = "SpvCauta"
        Me.SpvCauta.Size = New System.Drawing.Size(192, 22)
        Me.SpvCauta.Text = "Caută"
        '
        'spvMenuTbl
        '
        Me.spvMenuTbl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.v_spcui, Me.v_spdescarcat, Me.v_sptip, Me.v_spanafId, Me.v_spsolicitare, Me.v_spsolicitat, Me.v_spintrebare, Me.v_spemail_sp_stare, Me.v_spplati, Me.v_spusn, Me.spseparatopr, Me.SpReseteazaColoane, Me.SpOrdonareImplicita})
        Me.spvMenuTbl.Name = "MenuTbl"
        Me.spvMenuTbl.ShowCheckMargin = True
        Me.spvMenuTbl.ShowImageMargin = False
        Me.spvMenuTbl.Size = New System.Drawing.Size(174, 274)
        '
        'v_spcui
        '
        Me.v_spcui.CheckOnClick = True
        Me.v_spcui.Name = "v_spcui"
        Me.v_spcui.Size = New System.Drawing.Size(173, 22)
        Me.v_spcui.Text = "CIF"
        '
        'v_spdescarcat
        '
        Me.v_spdescarcat.CheckOnClick = True
        Me.v_spdescarcat.Name = "v_spdescarcat"
        Me.v_spdescarcat.Size = New System.Drawing.Size(173, 22)
        Me.v_spdescarcat.Text = "Descărcat (data)"
        '
        'v_sptip
        '
        Me.v_sptip.CheckOnClick = True
        Me.v_sptip.Name = "v_sptip"
        Me.v_sptip.Size = New System.Drawing.Size(173, 22)
        Me.v_sptip.Text = "Tip"
        '
        'v_spanafId
        '
        Me.v_spanafId.CheckOnClick = True
        Me.v_spanafId.Name = "v_spanafId"
        Me.v_spanafId.Size = New System.Drawing.Size(173, 22)
        Me.v_spanafId.Text = "Index"
        '
        'v_spsolicitare
        '
        Me.v_spsolicitare.CheckOnClick = True
        Me.v_spsolicitare.Name = "v_spsolicitare"
        Me.v_spsolicitare.Size = New System.Drawing.Size(173, 22)
        Me.v_spsolicitare.Text = "Solicitare"
        '
        'v_spsolicitat
        '
        Me.v_spsolicitat.CheckOnClick = True
        Me.v_spsolicitat.Name = "v_spsolicitat"
        Me.v_spsolicitat.Size = New System.Drawing.Size(173, 22)
        Me.v_spsolicitat.Text = "Solicitat (data)"
        '
        'v_spintrebare
        '
        Me.v_spintrebare.CheckOnClick = True
        Me.v_spintrebare.Name = "v_spintrebare"
        Me.v_spintrebare.Size = New System.Drawing.Size(173, 22)
        Me.v_spintrebare.Text = "Întrebare"
        '
        'v_spemail_sp_stare
        '
        Me.v_spemail_sp_stare.CheckOnClick = True
        Me.v_spemail_sp_stare.Name = "v_spemail_sp_stare"
        Me.v_spemail_sp_stare.Size = New System.Drawing.Size(173, 22)
        Me.v_spemail_sp_stare.Text = "Tr.Email"
        '
        'v_spplati
        '
        Me.v_spplati.CheckOnClick = True
        Me.v_spplati.Name = "v_spplati"
        Me.v_spplati.Size = New System.Drawing.Size(173, 22)
        Me.v_spplati.Text = "Plăți"
        '
        'v_spusn
        '
        Me.v_spusn.CheckOnClick = True
        Me.v_spusn.Name = "v_spusn"
        Me.v_spusn.Size = New System.Drawing.Size(173, 22)
        Me.v_spusn.Text = "User"
        '
        'spseparatopr
        '
        Me.spseparatopr.Name = "spseparatopr"
        Me.spseparatopr.Size = New System.Drawing.Size(170, 6)
        '
        'SpReseteazaColoane
        '
        Me.SpReseteazaColoane.Name = "SpReseteazaColoane"
        Me.SpReseteazaColoane.Size = New System.Drawing.Size(173, 22)
        Me.SpReseteazaColoane.Text = "Resetează coloane"
        '
        'SpOrdonareImplicita
        '
        Me.SpOrdonareImplicita.CheckOnClick = True
        Me.SpOrdonareImplicita.Name = "SpOrdonareImplicita"
        Me.SpOrdonareImplicita.Size = New System.Drawing.Size(173, 22)
        Me.SpOrdonareImplicita.Text = "Ordonare implicită"
        '
        'MenuInstrumente
        '
        Me.MenuInstrumente.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FormularePDF, Me.AdaugaFisiere, Me.RaportDeclartiiToolStripMenuItem, Me.TiparesteMenu, Me.VizibilitateToolStripMenuItem, Me.AvansatToolStripMenuItem2, Me.DeExportToate, Me.TransmiteEmailToolStripMenuItem, Me.ListaPlatiToolStripMenuItem, Me.IncearcaToolStripMenuItem, Me.StergeToate, Me.DeAfisareColoane})
        Me.MenuInstrumente.Name = "MenuInstrumente"
        Me.MenuInstrumente.Size = New System.Drawing.Size(188, 268)
        '
        'FormularePDF
        '
        Me.FormularePDF.Image = My.Resources.Resources.pdf
        Me.FormularePDF.Name = "FormularePDF"
        Me.FormularePDF.Size = New System.Drawing.Size(187, 22)
        Me.FormularePDF.Text = "Formulare PDF"
        '
        'AdaugaFisiere
        '
        Me.AdaugaFisiere.Name = "AdaugaFisiere"
        Me.AdaugaFisiere.Size = New System.Drawing.Size(187, 22)
        Me.AdaugaFisiere.Text = "Încarcă fișiere"
        '
        'RaportDeclartiiToolStripMenuItem
        '
        Me.RaportDeclartiiToolStripMenuItem.Image = My.Resources.Resources.list
        Me.RaportDeclartiiToolStripMenuItem.Name = "RaportDeclartiiToolStripMenuItem"
        Me.RaportDeclartiiToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.RaportDeclartiiToolStripMenuItem.Text = "Raport declarații"
        '
        'TiparesteMenu
        '
        Me.TiparesteMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TiparesteDeclaratiiToate, Me.TiparesteRecipiseToate, Me.TiparesteToate})
        Me.TiparesteMenu.Image = My.Resources.Resources.printer
        Me.TiparesteMenu.Name = "TiparesteMenu"
        Me.TiparesteMenu.Size = New System.Drawing.Size(187, 22)
        Me.TiparesteMenu.Text = "Tipareste"
        '
        'TiparesteDeclaratiiToate
        '
        Me.TiparesteDeclaratiiToate.Name = "TiparesteDeclaratiiToate"
        Me.TiparesteDeclaratiiToate.Size = New System.Drawing.Size(122, 22)
        Me.TiparesteDeclaratiiToate.Text = "declarații"
        '
        'TiparesteRecipiseToate
        '
        Me.TiparesteRecipiseToate.Name = "TiparesteRecipiseToate"
        Me.TiparesteRecipiseToate.Size = New System.Drawing.Size(122, 22)
        Me.TiparesteRecipiseToate.Text = "recipise"
        '
        'TiparesteToate
        '
        Me.TiparesteToate.Name = "TiparesteToate"
        Me.TiparesteToate.Size = New System.Drawing.Size(122, 22)
        Me.TiparesteToate.Text = "toate"
        '
        'VizibilitateToolStripMenuItem
        '
        Me.VizibilitateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AscundeLista, Me.AscundeToate, Me.ArataLista, Me.ArataToate})
        Me.VizibilitateToolStripMenuItem.Image = My.Resources.Resources.eye
        Me.VizibilitateToolStripMenuItem.Name = "VizibilitateToolStripMenuItem"
        Me.VizibilitateToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
        Me.InitializeComponentPart5()
    End Sub
End Class
