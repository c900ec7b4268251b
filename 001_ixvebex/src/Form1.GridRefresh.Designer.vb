Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents deurmz As System.Windows.Forms.Label
    Friend WithEvents MenuDecl As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeschideDeclaratia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeschideRecipisa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IncearcaDinNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopiazaDatele As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StergeDecl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents TiparesteRecipisa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTbl As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents v_decui As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_derecip_id As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_derecip_data As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeReseteazaColoane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents destart As System.Windows.Forms.Label
    Friend WithEvents DotNetBarTabcontrol1 As ixvebex.DotNetBarTabcontrol
    Friend WithEvents tabde As System.Windows.Forms.TabPage
    Friend WithEvents tabfa As System.Windows.Forms.TabPage
    Friend WithEvents tabae As System.Windows.Forms.TabPage
    Friend WithEvents Button_DespreBelriLix As System.Windows.Forms.Button
    Friend WithEvents Button_ManualUtilizare As System.Windows.Forms.Button
    Friend WithEvents Button_InregistrareFirma As System.Windows.Forms.Button
    Friend WithEvents Button_SeteazaPinToken As System.Windows.Forms.Button
    Friend WithEvents Button_SetariAplicatie As System.Windows.Forms.Button
    Friend WithEvents Button_Dukintegrator As System.Windows.Forms.Button
    Friend WithEvents OP_tsmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransmiteEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_deemail_de_stare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabsp As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents MenuSpv As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeschideDoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransmiteEmailSPV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_deopfv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spvMenuTbl As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents v_spcui As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_spanafId As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents v_spemail_sp_stare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpReseteazaColoane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btninstrumente As System.Windows.Forms.Button
End Class
