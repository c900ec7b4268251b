Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents ModificaFirmaDe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spvTransmitePlati As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AvansatToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpvReanalizeaza As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrimitePlatiVector As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormularePDF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panelfasearch As System.Windows.Forms.Panel
    Friend WithEvents fafss As System.Windows.Forms.PictureBox
    Friend WithEvents fafsearch As System.Windows.Forms.RichTextBox
    Friend WithEvents faupd As System.Windows.Forms.Label
    Friend WithEvents DataGridView4 As System.Windows.Forms.DataGridView
    Friend WithEvents fabtninstrumente As System.Windows.Forms.Button
    Friend WithEvents faibox As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents MenuFact As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FaDeschideZIP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaMarcheazaCaNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaIncearcaDinNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaVizibilitate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaSterge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents faMenuTbl As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents v_facif_f As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_facif_c As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_farecip_id As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaReseteazaColoane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaOrdonareImplicita As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaCauta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fafact_id As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents faMenuInstrumente As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FaIncearcaDinNouToate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaVizibilitateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaAscundeLista As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaAscundeToate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaArataLista As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaArataToate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_fafact_data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_farecip_data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaDeschidePDF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaIgnoraVerificarea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaStergeToateCuErori As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FaRaportFacturi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fvpp As System.Windows.Forms.PictureBox
End Class
