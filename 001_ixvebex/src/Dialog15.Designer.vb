<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog15
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.emid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emdata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emexpe = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emdest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emfirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emcui = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emamef = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emstare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.panelemsearch = New System.Windows.Forms.Panel()
        Me.emfss = New System.Windows.Forms.PictureBox()
        Me.emfsc = New System.Windows.Forms.Label()
        Me.emfsearch = New System.Windows.Forms.RichTextBox()
        Me.btninstrumente = New System.Windows.Forms.Button()
        Me.MenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ReanalizeazaMesajeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaportMesaje = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEmail = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AutorizeazaEmail = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutorizeazaFirma = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReanalizeazaMesajul = New System.Windows.Forms.ToolStripMenuItem()
        Me.Cauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.emupd = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.emibox = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelemsearch.SuspendLayout()
        CType(Me.emfss, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuInstrumente.SuspendLayout()
        Me.MenuEmail.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(884, 28)
        Me.Label1.TabIndex = 51
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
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
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.emid, Me.emdata, Me.emexpe, Me.emdest, Me.emfirma, Me.emcui, Me.emamef, Me.emstare_text, Me.emusn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(0, 28)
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
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(884, 305)
        Me.DataGridView1.TabIndex = 52
        Me.DataGridView1.TabStop = False
        '
        'emid
        '
        Me.emid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emid.FillWeight = 50.0!
        Me.emid.HeaderText = "id"
        Me.emid.Name = "emid"
        Me.emid.ReadOnly = True
        Me.emid.Visible = False
        Me.emid.Width = 50
        '
        'emdata
        '
        Me.emdata.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emdata.FillWeight = 95.0!
        Me.emdata.HeaderText = "Data"
        Me.emdata.Name = "emdata"
        Me.emdata.ReadOnly = True
        Me.emdata.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.emdata.Width = 95
        '
        'emexpe
        '
        Me.emexpe.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emexpe.HeaderText = "Expeditor"
        Me.emexpe.Name = "emexpe"
        Me.emexpe.ReadOnly = True
        Me.emexpe.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'emdest
        '
        Me.emdest.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emdest.HeaderText = "Destinatar"
        Me.emdest.Name = "emdest"
        Me.emdest.ReadOnly = True
        Me.emdest.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'emfirma
        '
        Me.emfirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emfirma.HeaderText = "Nume"
        Me.emfirma.Name = "emfirma"
        Me.emfirma.ReadOnly = True
        Me.emfirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.emfirma.Width = 120
        '
        'emcui
        '
        Me.emcui.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emcui.FillWeight = 56.0!
        Me.emcui.HeaderText = "CIF"
        Me.emcui.Name = "emcui"
        Me.emcui.ReadOnly = True
        Me.emcui.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.emcui.Width = 56
        '
        'emamef
        '
        Me.emamef.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emamef.FillWeight = 130.0!
        Me.emamef.HeaderText = "Fișiere"
        Me.emamef.Name = "emamef"
        Me.emamef.ReadOnly = True
        Me.emamef.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.emamef.Width = 130
        '
        'emstare_text
        '
        Me.emstare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.emstare_text.HeaderText = "Stare"
        Me.emstare_text.Name = "emstare_text"
        Me.emstare_text.ReadOnly = True
        Me.emstare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'emusn
        '
        Me.emusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.emusn.HeaderText = "User"
        Me.emusn.Name = "emusn"
        Me.emusn.ReadOnly = True
        Me.emusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'panelemsearch
        '
        Me.panelemsearch.BackColor = System.Drawing.Color.White
        Me.panelemsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelemsearch.Controls.Add(Me.emfss)
        Me.panelemsearch.Controls.Add(Me.emfsc)
        Me.panelemsearch.Controls.Add(Me.emfsearch)
        Me.panelemsearch.Location = New System.Drawing.Point(7, 3)
        Me.panelemsearch.Name = "panelemsearch"
        Me.panelemsearch.Size = New System.Drawing.Size(664, 22)
        Me.panelemsearch.TabIndex = 54
        '
        'emfss
        '
        Me.emfss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.emfss.BackColor = System.Drawing.Color.White
        Me.emfss.Image = My.Resources.Resources.refresh
        Me.emfss.ImageLocation = ""
        Me.emfss.Location = New System.Drawing.Point(647, 2)
        Me.emfss.Name = "emfss"
        Me.emfss.Size = New System.Drawing.Size(16, 16)
        Me.emfss.TabIndex = 63
        Me.emfss.TabStop = False
        '
        'emfsc
        '
        Me.emfsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.emfsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.emfsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.emfsc.Location = New System.Drawing.Point(623, 4)
        Me.emfsc.Name = "emfsc"
        Me.emfsc.Size = New System.Drawing.Size(25, 12)
        Me.emfsc.TabIndex = 67
        Me.emfsc.Text = "9999"
        Me.emfsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'emfsearch
        '
        Me.emfsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.emfsearch.DetectUrls = False
        Me.emfsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.emfsearch.ForeColor = System.Drawing.Color.Silver
        Me.emfsearch.Location = New System.Drawing.Point(0, 0)
        Me.emfsearch.Multiline = False
        Me.emfsearch.Name = "emfsearch"
        Me.emfsearch.Size = New System.Drawing.Size(624, 18)
        Me.emfsearch.TabIndex = 2
        Me.emfsearch.Text = "Caută..."
        '
        'btninstrumente
        '
        Me.btninstrumente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btninstrumente.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.btninstrumente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btninstrumente.Image = My.Resources.Resources.ard
        Me.btninstrumente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btninstrumente.Location = New System.Drawing.Point(672, 3)
        Me.btninstrumente.Name = "btninstrumente"
        Me.btninstrumente.Size = New System.Drawing.Size(80, 22)
        Me.btninstrumente.TabIndex = 1
        Me.btninstrumente.Text = "Instrumente"
        Me.btninstrumente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btninstrumente.UseVisualStyleBackColor = True
        '
        'MenuInstrumente
        '
        Me.MenuInstrumente.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReanalizeazaMesajeToolStripMenuItem, Me.RaportMesaje})
        Me.MenuInstrumente.Name = "spvMenuInstrumente"
        Me.MenuInstrumente.Size = New System.Drawing.Size(190, 48)
        '
        'ReanalizeazaMesajeToolStripMenuItem
        '
        Me.ReanalizeazaMesajeToolStripMenuItem.Image = My.Resources.Resources.refresh
        Me.ReanalizeazaMesajeToolStripMenuItem.Name = "ReanalizeazaMesajeToolStripMenuItem"
        Me.ReanalizeazaMesajeToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.ReanalizeazaMesajeToolStripMenuItem.Text = "Reanalizează mesajele"
        '
        'RaportMesaje
        '
        Me.RaportMesaje.Image = My.Resources.Resources.list
        Me.RaportMesaje.Name = "RaportMesaje"
        Me.RaportMesaje.Size = New System.Drawing.Size(189, 22)
        Me.RaportMesaje.Text = "Raport mesaje"
        '
        'MenuEmail
        '
        Me.MenuEmail.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AutorizeazaEmail, Me.AutorizeazaFirma, Me.ReanalizeazaMesajul, Me.Cauta})
        Me.MenuEmail.Name = "MenuFirma"
        Me.MenuEmail.Size = New System.Drawing.Size(199, 92)
        '
        'AutorizeazaEmail
        '
        Me.AutorizeazaEmail.Image = My.Resources.Resources.tick
        Me.AutorizeazaEmail.Name = "AutorizeazaEmail"
        Me.AutorizeazaEmail.Size = New System.Drawing.Size(198, 22)
        Me.AutorizeazaEmail.Text = "Autorizează expeditorul"
        '
        'AutorizeazaFirma
        '
        Me.AutorizeazaFirma.Image = My.Resources.Resources.tick
        Me.AutorizeazaFirma.Name = "AutorizeazaFirma"
        Me.AutorizeazaFirma.Size = New System.Drawing.Size(198, 22)
        Me.AutorizeazaFirma.Text = "Autorizează firma"
        '
        'ReanalizeazaMesajul
        '
        Me.ReanalizeazaMesajul.Image = My.Resources.Resources.refresh
        Me.ReanalizeazaMesajul.Name = "ReanalizeazaMesajul"
        Me.ReanalizeazaMesajul.Size = New System.Drawing.Size(198, 22)
        Me.ReanalizeazaMesajul.Text = "Reanalizează mesajul"
        '
        'Cauta
        '
        Me.Cauta.Image = My.Resources.Resources.magnifier
        Me.Cauta.Name = "Cauta"
        Me.Cauta.Size = New System.Drawing.Size(198, 22)
        Me.Cauta.Text = "Cauta"
        '
        'emupd
        '
        Me.emupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.emupd.AutoSize = True
        Me.emupd.Location = New System.Drawing.Point(760, 7)
        Me.emupd.Name = "emupd"
        Me.emupd.Size = New System.Drawing.Size(10, 13)
        Me.emupd.TabIndex = 56
        Me.emupd.Text = "."
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'emibox
        '
        Me.emibox.BackColor = System.Drawing.Color.Gold
        Me.emibox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.emibox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.emibox.Location = New System.Drawing.Point(0, 333)
        Me.emibox.Name = "emibox"
        Me.emibox.Size = New System.Drawing.Size(884, 28)
        Me.emibox.TabIndex = 57
        Me.emibox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.emibox.Visible = False
        '
        'Dialog15
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 361)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.emibox)
        Me.Controls.Add(Me.emupd)
        Me.Controls.Add(Me.btninstrumente)
        Me.Controls.Add(Me.panelemsearch)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 260)
        Me.Name = "Dialog15"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Inbox email"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelemsearch.ResumeLayout(False)
        CType(Me.emfss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuInstrumente.ResumeLayout(False)
        Me.MenuEmail.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents panelemsearch As System.Windows.Forms.Panel
    Friend WithEvents emfsearch As System.Windows.Forms.RichTextBox
    Friend WithEvents btninstrumente As System.Windows.Forms.Button
    Friend WithEvents MenuInstrumente As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ReanalizeazaMesajeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEmail As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AutorizeazaEmail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutorizeazaFirma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents emupd As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ReanalizeazaMesajul As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cauta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents emfss As System.Windows.Forms.PictureBox
    Friend WithEvents emfsc As System.Windows.Forms.Label
    Friend WithEvents emibox As System.Windows.Forms.Label
    Friend WithEvents RaportMesaje As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents emid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emdata As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emexpe As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emdest As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emfirma As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emcui As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emamef As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emstare_text As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents emusn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
