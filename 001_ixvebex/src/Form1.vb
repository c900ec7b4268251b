Imports System.Web
Imports System.Web.Script.Serialization
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports ixvebex.proces

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend together with WithEvents lets any code in the same assembly reach the control, and
    ''' lets methods in other parts of the partial class attach to its events with a Handles clause.
    ''' Reassigning the field moves those handlers from the old instance to the new one, and setting
    ''' it to Nothing detaches them.
    ''' </summary>
    Friend WithEvents fifsearch As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    ''' <summary>
    ''' A ContextMenuStrip appears only when Show is called, or when it is assigned to a control's
    ''' ContextMenuStrip property and the user right-clicks there. The order of the
    ''' ToolStripMenuItem fields below does not decide which strip holds an item or where it sits;
    ''' the strip's Items collection does.
    ''' </summary>
    Friend WithEvents fiMenuTbl As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents v_fi_id As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_ficert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fiadresa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fivector As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fiobs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fires As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fitrez As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fiemail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fitel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FiReseteazaColoane As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' MenuFirme and fiMenuInstrumente are two more strips declared beside fiMenuTbl. Keeping all
    ''' three as fields lets any handler in the partial class open or change them directly, with no
    ''' lookup by name.
    ''' </summary>
    Friend WithEvents MenuFirme As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ModificaFirma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StergeFirma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fiTransmiteEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fiOP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdaugaSolicitareSPVFirma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fiMenuInstrumente As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AdaugaFirma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FiExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FiImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdaugaSolicitariSPV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ActualizareDateFirme As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RaportToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RaportAMEF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RaportVector As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spvTransmiteEmailToate As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Button raises Click for a mouse click, and also for Enter or Space while it has focus. A
    ''' handler bound with Handles Button_Outbox.Click therefore runs for both kinds of input.
    ''' </summary>
    Friend WithEvents Button_Outbox As System.Windows.Forms.Button
    Friend WithEvents ExportAMEFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RaportStare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeclCauta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpvCauta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirmeCauta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpvMarcheazaCaNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GenereazaF4109 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GenereazaF4109XML As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' depp is a PictureBox, and any Image set on it is drawn according to SizeMode. Through
    ''' WithEvents it can raise Click like the buttons, although a PictureBox never takes keyboard
    ''' focus.
    ''' </summary>
    Friend WithEvents depp As System.Windows.Forms.PictureBox
    Friend WithEvents TransmiteEmailSMS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spvMesaje As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The tray icon stays visible until Visible is set to False or the icon is disposed. If the
    ''' process ends without either, the icon can stay in the tray until the pointer passes over it.
    ''' </summary>
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    ''' <summary>
    ''' The file's own Imports do not include System.Windows.Forms, so the short type names from
    ''' here on depend on the project-level imports.
    ''' </summary>
    Friend WithEvents spvExtraseTrez As ToolStripMenuItem
    ''' <summary>
    ''' fiibox is a Label, and labels do not take focus. A Click handler on it is reached from the
    ''' mouse, not from the keyboard as with the Button fields.
    ''' </summary>
    Friend WithEvents fiibox As Label
    Friend WithEvents TrSterge As ToolStripMenuItem
    Friend WithEvents TrAvansat As ToolStripMenuItem
    Friend WithEvents TrReanalizeaza As ToolStripMenuItem
    Friend WithEvents TrCauta As ToolStripMenuItem
    ''' <summary>
    ''' As with fiMenuTbl, adding or removing an item in this strip's Items collection changes the
    ''' menu at run time. The WithEvents field still refers to the item either way, so its handlers
    ''' stay attached even while the item is not on any strip.
    ''' </summary>
    Friend WithEvents TrMenuTbl As ContextMenuStrip
    Friend WithEvents v_trcif As ToolStripMenuItem
    Friend WithEvents v_trfirma_p As ToolStripMenuItem
    Friend WithEvents v_trfirma_t As ToolStripMenuItem
    Friend WithEvents v_trvehicul As ToolStripMenuItem
    Friend WithEvents v_trtr_data As ToolStripMenuItem
    Friend WithEvents v_trrecip_uit As ToolStripMenuItem
    Friend WithEvents v_trrecip_id As ToolStripMenuItem
    Friend WithEvents v_trrecip_data As ToolStripMenuItem
    Friend WithEvents v_tremail_tr_stare As ToolStripMenuItem
    Friend WithEvents TrReseteazaColoane As ToolStripMenuItem
    Friend WithEvents TrOrdonareImplicita As ToolStripMenuItem
    Friend WithEvents trMenuInstrumente As ContextMenuStrip
    Friend WithEvents TrAdaugaFisiere As ToolStripMenuItem
    Friend WithEvents TrIncearcaDinNouToate As ToolStripMenuItem
    Friend WithEvents TrRaport As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripMenuItem
    Friend WithEvents TrAscundeLista As ToolStripMenuItem
    Friend WithEvents TrAscundeToate As ToolStripMenuItem
    Friend WithEvents TrArataLista As ToolStripMenuItem
    Friend WithEvents TrArataToate As ToolStripMenuItem
    Friend WithEvents TrTransmiteEmailToate As ToolStripMenuItem
    Friend WithEvents TrExportToate As ToolStripMenuItem
    Friend WithEvents TrStergeToateCuErori As ToolStripMenuItem
    Friend WithEvents TrCopiazaUit As ToolStripMenuItem
    ''' <summary>
    ''' fastart and trstart are Labels like fiibox. Their Text may only be changed on the thread
    ''' that created the form, otherwise through Invoke or BeginInvoke. With cross-thread checks on,
    ''' as under the debugger, a direct change from another thread raises InvalidOperationException.
    ''' </summary>
    Friend WithEvents fastart As Label
    Friend WithEvents trstart As Label
    Friend WithEvents SpStergeToateCuErori As ToolStripMenuItem
    Friend WithEvents FaContinuaTransmitereaToate As ToolStripMenuItem
    Friend WithEvents TrContinuaTransmitereaToate As ToolStripMenuItem
    ''' <summary>
    ''' Code can click Button_Optim through PerformClick, which raises the same Click event a
    ''' Handles clause listens to. PerformClick does nothing while the button cannot be selected,
    ''' for example when it is disabled.
    ''' </summary>
    Friend WithEvents Button_Optim As Button
    Friend WithEvents v_deusn As ToolStripMenuItem
    Friend WithEvents v_spusn As ToolStripMenuItem
    Friend WithEvents v_fiusn As ToolStripMenuItem
    Friend WithEvents v_fausn As ToolStripMenuItem
    Friend WithEvents v_trusn As ToolStripMenuItem
    Friend WithEvents v_trtr_ref As ToolStripMenuItem
    Friend WithEvents FaTipareste As ToolStripMenuItem
    Friend WithEvents TrTipareste As ToolStripMenuItem
    Friend WithEvents ModificaFirmaImplicit As ToolStripMenuItem
    Friend WithEvents v_fiprts As ToolStripMenuItem
    Friend WithEvents v_fiemls As ToolStripMenuItem
    ''' <summary>
    ''' Each of these five ToolStripSeparator fields cannot be selected and only draws a divider
    ''' between neighbouring items. Hiding a separator is a separate step from hiding the items
    ''' around it.
    ''' </summary>
    Friend WithEvents deseparator As ToolStripSeparator
    Friend WithEvents spseparatopr As ToolStripSeparator
    Friend WithEvents fiseparator As ToolStripSeparator
    Friend WithEvents faseparator As ToolStripSeparator
    Friend WithEvents trseparator As ToolStripSeparator
    Friend WithEvents GenereazaD112XML As ToolStripMenuItem
    Friend WithEvents v_figrupa As ToolStripMenuItem
    ''' <summary>
    ''' Controls placed on a TabPage show only while that page is selected in its TabControl. They
    ''' keep their data and state while another page is shown.
    ''' </summary>
    Friend WithEvents tabac As TabPage
    ''' <summary>
    ''' A DataGridView shows either rows bound through DataSource or rows added straight to Rows,
    ''' not both. Adding to Rows while DataSource is set raises InvalidOperationException.
    ''' </summary>
    Friend WithEvents DataGridView6 As DataGridView
    Friend WithEvents Panel6 As Panel
    Friend WithEvents acurmz As Label
    Friend WithEvents AcInstrumente As Button
    Friend WithEvents panelacsearch As Panel
    Friend WithEvents acfss As PictureBox
    ''' <summary>
    ''' acfsearch is a RichTextBox like fifsearch. Its Text property returns the plain string
    ''' without formatting codes, which the Rtf property would include.
    ''' </summary>
    Friend WithEvents acfsearch As RichTextBox
    Friend WithEvents acfsc As Label
    Friend WithEvents MenuAc As ContextMenuStrip
    Friend WithEvents AcDetalii As ToolStripMenuItem
    Friend WithEvents AcPreia As ToolStripMenuItem
    Friend WithEvents AcVizibilitate As ToolStripMenuItem
    Friend WithEvents AcSterge As ToolStripMenuItem
    Friend WithEvents AcCauta As ToolStripMenuItem
    ''' <summary>
    ''' AcMenuTbl follows the same pattern as fiMenuTbl and TrMenuTbl: a ContextMenuStrip among
    ''' ToolStripMenuItem fields that share a v_ prefix. That shared shape is a naming convention
    ''' only; nothing in these declarations ties the items to a strip.
    ''' </summary>
    Friend WithEvents AcMenuTbl As ContextMenuStrip
    Friend WithEvents v_accui As ToolStripMenuItem
    Friend WithEvents v_acactivitate As ToolStripMenuItem
    Friend WithEvents v_acdata_init As ToolStripMenuItem
    Friend WithEvents v_acdata_final As ToolStripMenuItem
    Friend WithEvents v_acres As ToolStripMenuItem
    Friend WithEvents v_acfurnizor As ToolStripMenuItem
    Friend WithEvents v_acusn As ToolStripMenuItem
    ''' <summary>
    ''' ToolStripSeparator1 keeps a numbered default name, unlike the prefixed separators above.
    ''' Renaming it means updating every reference in the partial class, since Handles clauses and
    ''' code refer to the field by name.
    ''' </summary>
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents AcReseteazaColoane As ToolStripMenuItem
    Friend WithEvents AcOrdonareImplicita As ToolStripMenuItem
    Friend WithEvents AcMenuInstrumente As ContextMenuStrip
    Friend WithEvents AcAdaugaSolicitare As ToolStripMenuItem
    Friend WithEvents AcRaportActivitati As ToolStripMenuItem
    Friend WithEvents AcViz As ToolStripMenuItem
    Friend WithEvents AcAscundeLista As ToolStripMenuItem
    Friend WithEvents AcAscundeToate As ToolStripMenuItem
    Friend WithEvents AcArataLista As ToolStripMenuItem
    Friend WithEvents AcArataToate As ToolStripMenuItem
    Friend WithEvents AcTransmiteEmailSMS As ToolStripMenuItem
    Friend WithEvents v_acemail_ac_stare As ToolStripMenuItem
    Friend WithEvents RaportActivitati As ToolStripMenuItem
    Friend WithEvents v_accontract As ToolStripMenuItem
    ''' <summary>
    ''' These DataGridViewTextBoxColumn fields are columns, not grids. A column can belong to only
    ''' one DataGridView at a time, and adding it to a second grid's Columns raises
    ''' InvalidOperationException.
    ''' </summary>
    Friend WithEvents fafact_ord As DataGridViewTextBoxColumn
    Friend WithEvents faaviz_id As DataGridViewTextBoxColumn
    Friend WithEvents fastare_text As DataGridViewTextBoxColumn
    Friend WithEvents farecip_id As DataGridViewTextBoxColumn
    Friend WithEvents famesaj_id As DataGridViewTextBoxColumn
    Friend WithEvents farecip_data As DataGridViewTextBoxColumn
    Friend WithEvents faemail_fa_stare As DataGridViewTextBoxColumn
    Friend WithEvents fausn As DataGridViewTextBoxColumn
    ''' <summary>
    ''' v_famesaj_id ends with the same text as the famesaj_id column field above, but one is a menu
    ''' item and the other a grid column. Nothing in these declarations links the two.
    ''' </summary>
    Friend WithEvents v_famesaj_id As ToolStripMenuItem

    ''' <summary>
    ''' Dim at class level declares a Private field. Each of the six fields is typed by its own
    ''' record class, so it can only hold a value of that type, and each starts as Nothing.
    ''' </summary>
    Dim myClickDe As proces.oDe
    Dim myClickSp As proces.oSp
    Dim myClickCf As proces.oCf
    Dim myClickFa As proces.oFa
    Dim myClickTr As proces.oTr
    Dim myClickAc As proces.oAc

End Class
