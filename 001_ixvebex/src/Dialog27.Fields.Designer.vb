Partial Class Dialog27
    Inherits System.Windows.Forms.Form

    Friend WithEvents DotNetBarTabcontrol1 As DotNetBarTabcontrol
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents codDeclarant As System.Windows.Forms.TextBox
    Friend WithEvents codTipOperatiune As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents vcodDeclarant As System.Windows.Forms.PictureBox
    Friend WithEvents vcorectieUIT As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents corectieUIT As System.Windows.Forms.TextBox
    Friend WithEvents declPostAvarie As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents refDeclarant As System.Windows.Forms.TextBox
    Friend WithEvents PanelnotificariAnterioare As System.Windows.Forms.Panel
    Friend WithEvents vnotificareAnterioaraUIT As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancelnotificareAnterioara As System.Windows.Forms.Button
    Friend WithEvents btnSavenotificareAnterioara As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents notificareAnterioaraUIT As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnAddnotificareAnterioara As System.Windows.Forms.Button
    Friend WithEvents col_notificareAnterioaraUIT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_notificareAnterioararefDeclarant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_notificareAnterioaraobservatii As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents notificareAnterioaraobservatii As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents notificareAnterioararefDeclarant As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents partenerComercialcodTara As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents partenerComercialdenumire As System.Windows.Forms.TextBox
    Friend WithEvents vpartenerComercialcod As System.Windows.Forms.PictureBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents partenerComercialcod As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents denumireOrgTransport As System.Windows.Forms.TextBox
    Friend WithEvents vcodOrgTransport As System.Windows.Forms.PictureBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents codOrgTransport As System.Windows.Forms.TextBox
    Friend WithEvents codTaraOrgTransport As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents vdenumireOrgTransport As System.Windows.Forms.PictureBox
    Friend WithEvents vpartenerComercialdenumire As System.Windows.Forms.PictureBox
    Friend WithEvents vnrRemorca2 As System.Windows.Forms.PictureBox

End Class
