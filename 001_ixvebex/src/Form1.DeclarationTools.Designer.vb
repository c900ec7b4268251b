Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents faurmz As System.Windows.Forms.Label
    Friend WithEvents FaTransmiteEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaTransmiteEmailToate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_faemail_fa_stare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_spdescarcat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fatip As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdaugaSolicitareSPV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeschideAtasament As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents defsc As System.Windows.Forms.Label
    Friend WithEvents fafsc As System.Windows.Forms.Label
    Friend WithEvents spfsc As System.Windows.Forms.Label
    Friend WithEvents fifsc As System.Windows.Forms.Label
    Friend WithEvents SpExportToate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaExportToate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaAdaugaFisiere As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaAvansat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaReanalizeaza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fafact_ctr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaContract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fafact_ord As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaTransmiteObiectie As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fafact_sum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabtr As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView5 As System.Windows.Forms.DataGridView
    Friend WithEvents tribox As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents trurmz As System.Windows.Forms.Label
    Friend WithEvents tvpp As System.Windows.Forms.PictureBox
    Friend WithEvents trupd As System.Windows.Forms.Label
    Friend WithEvents paneltrsearch As System.Windows.Forms.Panel
    Friend WithEvents trfss As System.Windows.Forms.PictureBox
    Friend WithEvents trfsearch As System.Windows.Forms.RichTextBox
    Friend WithEvents trfsc As System.Windows.Forms.Label
    Friend WithEvents trbtninstrumente As System.Windows.Forms.Button
    Friend WithEvents MenuTran As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TrIncearcaDinNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrIgnoraVerificarea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrDeschidePDF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrDeschideXML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrMarcheazaCaNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrTransmiteEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrVizibilitate As System.Windows.Forms.ToolStripMenuItem
End Class
