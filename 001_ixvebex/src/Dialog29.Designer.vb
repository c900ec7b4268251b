<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog29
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.lgid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lgdata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lgcat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lgcui = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lgdes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lgusn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.panellgsearch = New System.Windows.Forms.Panel()
        Me.lgfsc = New System.Windows.Forms.Label()
        Me.lgfsearch = New System.Windows.Forms.RichTextBox()
        Me.btninstrumente = New System.Windows.Forms.Button()
        Me.MenuInstrumente = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RaportMesaje = New System.Windows.Forms.ToolStripMenuItem()
        Me.emupd = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panellgsearch.SuspendLayout()
        Me.MenuInstrumente.SuspendLayout()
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
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.lgid, Me.lgdata, Me.lgcat, Me.lgcui, Me.lgdes, Me.lgusn})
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
        Me.DataGridView1.TabIndex = 52
        Me.DataGridView1.TabStop = False
        '
        'lgid
        '
        Me.lgid.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.lgid.FillWeight = 50.0!
        Me.lgid.HeaderText = "id"
        Me.lgid.Name = "lgid"
        Me.lgid.ReadOnly = True
        Me.lgid.Visible = False
        Me.lgid.Width = 50
        '
        'lgdata
        '
        Me.lgdata.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.lgdata.FillWeight = 95.0!
        Me.lgdata.HeaderText = "Data"
        Me.lgdata.Name = "lgdata"
        Me.lgdata.ReadOnly = True
        Me.lgdata.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.lgdata.Width = 95
        '
        'lgcat
        '
        Me.lgcat.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.lgcat.HeaderText = "Categorie"
        Me.lgcat.Name = "lgcat"
        Me.lgcat.ReadOnly = True
        Me.lgcat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'lgcui
        '
        Me.lgcui.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.lgcui.FillWeight = 56.0!
        Me.lgcui.HeaderText = "CIF"
        Me.lgcui.Name = "lgcui"
        Me.lgcui.ReadOnly = True
        Me.lgcui.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.lgcui.Width = 56
        '
        'lgdes
        '
        Me.lgdes.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.lgdes.HeaderText = "Descriere"
        Me.lgdes.Name = "lgdes"
        Me.lgdes.ReadOnly = True
        Me.lgdes.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'lgusn
        '
        Me.lgusn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.lgusn.HeaderText = "User"
        Me.lgusn.Name = "lgusn"
        Me.lgusn.ReadOnly = True
        Me.lgusn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        '
        'panellgsearch
        '
        Me.panellgsearch.BackColor = System.Drawing.Color.White
        Me.panellgsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panellgsearch.Controls.Add(Me.lgfsc)
        Me.panellgsearch.Controls.Add(Me.lgfsearch)
        Me.panellgsearch.Location = New System.Drawing.Point(7, 3)
        Me.panellgsearch.Name = "panellgsearch"
        Me.panellgsearch.Size = New System.Drawing.Size(664, 22)
        Me.panellgsearch.TabIndex = 54
        '
        'lgfsc
        '
        Me.lgfsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lgfsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lgfsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.lgfsc.Location = New System.Drawing.Point(623, 4)
        Me.lgfsc.Name = "lgfsc"
        Me.lgfsc.Size = New System.Drawing.Size(25, 12)
        Me.lgfsc.TabIndex = 67
        Me.lgfsc.Text = "9999"
        Me.lgfsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lgfsearch
        '
        Me.lgfsearch.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lgfsearch.DetectUrls = False
        Me.lgfsearch.Font = New System.Drawing.Font("Arial", 11.0!)
        Me.lgfsearch.ForeColor = System.Drawing.Color.Silver
        Me.lgfsearch.Location = New System.Drawing.Point(0, 0)
        Me.lgfsearch.Multiline = False
        Me.lgfsearch.Name = "lgfsearch"
        Me.lgfsearch.Size = New System.Drawing.Size(624, 18)
        Me.lgfsearch.TabIndex = 2
        Me.lgfsearch.Text = "Caută..."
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
        Me.MenuInstrumente.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RaportMesaje})
        Me.MenuInstrumente.Name = "spvMenuInstrumente"
        Me.MenuInstrumente.Size = New System.Drawing.Size(150, 26)
        '
        'RaportMesaje
        '
        Me.RaportMesaje.Image = My.Resources.Resources.list
        Me.RaportMesaje.Name = "RaportMesaje"
        Me.RaportMesaje.Size = New System.Drawing.Size(149, 22)
        Me.RaportMesaje.Text = "Raport mesaje"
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
        'Dialog29
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 361)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.emupd)
        Me.Controls.Add(Me.btninstrumente)
        Me.Controls.Add(Me.panellgsearch)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 260)
        Me.Name = "Dialog29"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Jurnal procesare fișiere"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panellgsearch.ResumeLayout(False)
        Me.MenuInstrumente.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents panellgsearch As Panel
    Friend WithEvents lgfsearch As RichTextBox
    Friend WithEvents btninstrumente As Button
    Friend WithEvents MenuInstrumente As ContextMenuStrip
    Friend WithEvents emupd As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lgfsc As Label
    Friend WithEvents RaportMesaje As ToolStripMenuItem
    Friend WithEvents lgid As DataGridViewTextBoxColumn
    Friend WithEvents lgdata As DataGridViewTextBoxColumn
    Friend WithEvents lgcat As DataGridViewTextBoxColumn
    Friend WithEvents lgcui As DataGridViewTextBoxColumn
    Friend WithEvents lgdes As DataGridViewTextBoxColumn
    Friend WithEvents lgusn As DataGridViewTextBoxColumn
End Class
