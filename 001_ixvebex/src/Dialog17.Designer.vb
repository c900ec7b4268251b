<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog17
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.IncearcaDinNou = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuEmail = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExportAtasamente = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sterge = New System.Windows.Forms.ToolStripMenuItem()
        Me.Cauta = New System.Windows.Forms.ToolStripMenuItem()
        Me.IncearcaDinNouToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RaportMesaje = New System.Windows.Forms.ToolStripMenuItem()
        Me.etupd = New System.Windows.Forms.Label()
        Me.btninstrumente = New System.Windows.Forms.Button()
        Me.etfsearch = New System.Windows.Forms.RichTextBox()
        Me.paneletsearch = New System.Windows.Forms.Panel()
        Me.etfss = New System.Windows.Forms.PictureBox()
        Me.etfsc = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.etid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etdata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etexpe = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etdest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etfirma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etcui = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ettip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etstare_text = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.etusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MenuEmail.SuspendLayout()
        Me.MenuInstrumente.SuspendLayout()
        Me.paneletsearch.SuspendLayout()
        CType(Me.etfss, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'IncearcaDinNou
        '
        Me.IncearcaDinNou.Image = My.Resources.Resources.refresh
        Me.IncearcaDinNou.Name = "IncearcaDinNou"
        Me.IncearcaDinNou.Size = New System.Drawing.Size(172, 22)
        Me.IncearcaDinNou.Text = "Încearcă din nou"
        '
        'MenuEmail
        '
        Me.MenuEmail.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IncearcaDinNou, Me.ExportAtasamente, Me.Sterge, Me.Cauta})
        Me.MenuEmail.Name = "MenuFirma"
        Me.MenuEmail.Size = New System.Drawing.Size(173, 92)
        '
        'ExportAtasamente
        '
        Me.ExportAtasamente.Image = My.Resources.Resources.folder_go
        Me.ExportAtasamente.Name = "ExportAtasamente"
        Me.ExportAtasamente.Size = New System.Drawing.Size(172, 22)
        Me.ExportAtasamente.Text = "Export atașamente"
        '
        'Sterge
        '
        Me.Sterge.Image = My.Resources.Resources.cross
        Me.Sterge.Name = "Sterge"
        Me.Sterge.Size = New System.Drawing.Size(172, 22)
        Me.Sterge.Text = "Șterge"
        '
        'Cauta
        '
        Me.Cauta.Image = My.Resources.Resources.magnifier
        Me.Cauta.Name = "Cauta"
        Me.Cauta.Size = New System.Drawing.Size(172, 22)
        Me.Cauta.Text = "Cauta"
        '
        'IncearcaDinNouToolStripMenuItem
        '
        Me.IncearcaDinNouToolStripMenuItem.Image = My.Resources.Resources.refresh
        Me.IncearcaDinNouToolStripMenuItem.Name = "IncearcaDinNouToolStripMenuItem"
        Me.IncearcaDinNouToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.IncearcaDinNouToolStripMenuItem.Text = "Încearcă din nou"
        '
        'MenuInstrumente
        '
        Me.MenuInstrumente.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IncearcaDinNouToolStripMenuItem, Me.RaportMesaje})
        Me.MenuInstrumente.Name = "spvMenuInstrumente"
        Me.MenuInstrumente.Size = New System.Drawing.Size(163, 48)
        '
        'RaportMesaje
        '
        Me.RaportMesaje.Image = My.Resources.Resources.list
        Me.RaportMesaje.Name = "RaportMesaje"
        Me.RaportMesaje.Size = New System.Drawing.Size(162, 22)
        Me.RaportMesaje.Text = "Raport mesaje"
        '
        'etupd
        '
        Me.etupd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.etupd.AutoSize = True
        Me.etupd.Location = New System.Drawing.Point(760, 7)
        Me.etupd.Name = "etupd"
        Me.etupd.Size = New System.Drawing.Size(10, 13)
        Me.etupd.TabIndex = 61
        Me.etupd.Text = "."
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
        'etfsearch
        '
        Me.etfsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.etfsearch.DetectUrls = False
        Me.etfsearch.Font = New System.Drawing.Font("Arial", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.etfsearch.ForeColor = System.Drawing.Color.Silver
        Me.etfsearch.Location = New System.Drawing.Point(0, 0)
        Me.etfsearch.Multiline = False
        Me.etfsearch.Name = "etfsearch"
        Me.etfsearch.Size = New System.Drawing.Size(614, 18)
        Me.etfsearch.TabIndex = 2
        Me.etfsearch.Text = "Caută..."
        '
        'paneletsearch
        '
        Me.paneletsearch.BackColor = System.Drawing.Color.White
        Me.paneletsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.paneletsearch.Controls.Add(Me.etfss)
        Me.paneletsearch.Controls.Add(Me.etfsc)
        Me.paneletsearch.Controls.Add(Me.etfsearch)
        Me.paneletsearch.Location = New System.Drawing.Point(7, 3)
        Me.paneletsearch.Name = "paneletsearch"
        Me.paneletsearch.Size = New System.Drawing.Size(664, 22)
        Me.paneletsearch.TabIndex = 59
        '
        'etfss
        '
        Me.etfss.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.etfss.BackColor = System.Drawing.Color.White
        Me.etfss.Image = My.Resources.Resources.refresh
        Me.etfss.ImageLocation = ""
        Me.etfss.Location = New System.Drawing.Point(647, 2)
        Me.etfss.Name = "etfss"
        Me.etfss.Size = New System.Drawing.Size(16, 16)
        Me.etfss.TabIndex = 62
        Me.etfss.TabStop = False
        '
        'etfsc
        '
        Me.etfsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.etfsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.etfsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.etfsc.Location = New System.Drawing.Point(623, 4)
        Me.etfsc.Name = "etfsc"
        Me.etfsc.Size = New System.Drawing.Size(25, 12)
        Me.etfsc.TabIndex = 67
        Me.etfsc.Text = "9999"
        Me.etfsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.etid, Me.etdata, Me.etexpe, Me.etdest, Me.etfirma, Me.etcui, Me.ettip, Me.etata, Me.etstare_text, Me.etusn})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(0, 28)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(884, 333)
        Me.DataGridView1.TabIndex = 58
        Me.DataGridView1.TabStop = False
        '
        'etid
        '
        Me.etid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etid.FillWeight = 50.0!
        Me.etid.HeaderText = "id"
        Me.etid.Name = "etid"
        Me.etid.ReadOnly = True
        Me.etid.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.etid.Visible = False
        Me.etid.Width = 50
        '
        'etdata
        '
        Me.etdata.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etdata.FillWeight = 95.0!
        Me.etdata.HeaderText = "Data"
        Me.etdata.Name = "etdata"
        Me.etdata.ReadOnly = True
        Me.etdata.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.etdata.Width = 95
        '
        'etexpe
        '
        Me.etexpe.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etexpe.HeaderText = "Expeditor"
        Me.etexpe.Name = "etexpe"
        Me.etexpe.ReadOnly = True
        Me.etexpe.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'etdest
        '
        Me.etdest.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etdest.HeaderText = "Destinatar"
        Me.etdest.Name = "etdest"
        Me.etdest.ReadOnly = True
        Me.etdest.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'etfirma
        '
        Me.etfirma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etfirma.HeaderText = "Nume"
        Me.etfirma.Name = "etfirma"
        Me.etfirma.ReadOnly = True
        Me.etfirma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.etfirma.Width = 130
        '
        'etcui
        '
        Me.etcui.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etcui.FillWeight = 56.0!
        Me.etcui.HeaderText = "CIF"
        Me.etcui.Name = "etcui"
        Me.etcui.ReadOnly = True
        Me.etcui.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.etcui.Width = 56
        '
        'ettip
        '
        Me.ettip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ettip.HeaderText = "Tip"
        Me.ettip.Name = "ettip"
        Me.ettip.ReadOnly = True
        Me.ettip.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.ettip.Width = 110
        '
        'etata
        '
        Me.etata.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etata.FillWeight = 25.0!
        Me.etata.HeaderText = "A"
        Me.etata.Name = "etata"
        Me.etata.ReadOnly = True
        Me.etata.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.etata.Width = 25
        '
        'etstare_text
        '
        Me.etstare_text.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.etstare_text.FillWeight = 120.0!
        Me.etstare_text.HeaderText = "Stare"
        Me.etstare_text.Name = "etstare_text"
        Me.etstare_text.ReadOnly = True
        Me.etstare_text.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'etusn
        '
        Me.etusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.etusn.HeaderText = "User"
        Me.etusn.Name = "etusn"
        Me.etusn.ReadOnly = True
        Me.etusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(884, 28)
        Me.Label1.TabIndex = 57
        '
        'Dialog17
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 361)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.etupd)
        Me.Controls.Add(Me.btninstrumente)
        Me.Controls.Add(Me.paneletsearch)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 260)
        Me.Name = "Dialog17"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Outbox email"
        Me.MenuEmail.ResumeLayout(False)
        Me.MenuInstrumente.ResumeLayout(False)
        Me.paneletsearch.ResumeLayout(False)
        CType(Me.etfss, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents IncearcaDinNou As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEmail As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents IncearcaDinNouToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuInstrumente As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents etupd As System.Windows.Forms.Label
    Friend WithEvents btninstrumente As System.Windows.Forms.Button
    Friend WithEvents etfsearch As System.Windows.Forms.RichTextBox
    Friend WithEvents paneletsearch As System.Windows.Forms.Panel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Sterge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cauta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportAtasamente As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents etfss As System.Windows.Forms.PictureBox
    Friend WithEvents etfsc As System.Windows.Forms.Label
    Friend WithEvents RaportMesaje As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents etid As DataGridViewTextBoxColumn
	Friend WithEvents etdata As DataGridViewTextBoxColumn
	Friend WithEvents etexpe As DataGridViewTextBoxColumn
	Friend WithEvents etdest As DataGridViewTextBoxColumn
	Friend WithEvents etfirma As DataGridViewTextBoxColumn
	Friend WithEvents etcui As DataGridViewTextBoxColumn
	Friend WithEvents ettip As DataGridViewTextBoxColumn
	Friend WithEvents etata As DataGridViewTextBoxColumn
	Friend WithEvents etstare_text As DataGridViewTextBoxColumn
	Friend WithEvents etusn As DataGridViewTextBoxColumn
End Class
