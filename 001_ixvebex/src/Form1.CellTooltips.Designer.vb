Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents fiupd As Label
    Friend WithEvents v_firegcom As ToolStripMenuItem
    Friend WithEvents v_sptip As ToolStripMenuItem
    Friend WithEvents fiOPCP As ToolStripMenuItem
    Friend WithEvents AdaugaFisiere As ToolStripMenuItem
    Friend WithEvents TiparesteSPV As ToolStripMenuItem
    Friend WithEvents SpExport As ToolStripMenuItem
    Friend WithEvents AvansatToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeschideXml As ToolStripMenuItem
    Friend WithEvents DeschideZip As ToolStripMenuItem
    Friend WithEvents DeExport As ToolStripMenuItem
    Friend WithEvents Reanalizeaza As ToolStripMenuItem
    Friend WithEvents prico As ToolStripStatusLabel
    Friend WithEvents defss As PictureBox
    Friend WithEvents spfss As PictureBox
    Friend WithEvents fifss As PictureBox
    Friend WithEvents StergeToate As ToolStripMenuItem
    Friend WithEvents GenereazaD100XML As ToolStripMenuItem
    Friend WithEvents v_ficaen As ToolStripMenuItem
    Friend WithEvents stico As ToolStripStatusLabel
    Friend WithEvents VizibilitateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AscundeLista As ToolStripMenuItem
    Friend WithEvents AscundeToate As ToolStripMenuItem
    Friend WithEvents ArataLista As ToolStripMenuItem
    Friend WithEvents ArataToate As ToolStripMenuItem
    Friend WithEvents Vizibilitate As ToolStripMenuItem
    Friend WithEvents spvVizibilitate As ToolStripMenuItem
    Friend WithEvents SpvVizibilitateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents spvAscundeLista As ToolStripMenuItem
    Friend WithEvents spvAscundeToate As ToolStripMenuItem
    Friend WithEvents spvArataLista As ToolStripMenuItem
    Friend WithEvents spvArataToate As ToolStripMenuItem
    Friend WithEvents SpvAdaugaSolicitari As ToolStripMenuItem
    Friend WithEvents TiparestePerechea As ToolStripMenuItem
    Friend WithEvents GenereazaDocumenteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents spvOP_tsmenu As ToolStripMenuItem
    Friend WithEvents FormularePDFToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RaportSume As ToolStripMenuItem
    Friend WithEvents v_spplati As ToolStripMenuItem
    Friend WithEvents DeschidePDFEditabil As ToolStripMenuItem
    Friend WithEvents DeOrdonareImplicita As ToolStripMenuItem
    Friend WithEvents SpOrdonareImplicita As ToolStripMenuItem
    Friend WithEvents FiOrdonareImplicita As ToolStripMenuItem
    Friend WithEvents v_firep As ToolStripMenuItem
End Class
