<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog10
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.fnume = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.btnemail = New System.Windows.Forms.Button()
        Me.fvtva = New System.Windows.Forms.CheckBox()
        Me.frecip = New System.Windows.Forms.CheckBox()
        Me.fdecla = New System.Windows.Forms.CheckBox()
        Me.fsum = New System.Windows.Forms.Label()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.luna = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.luna, Me.tip, Me.data})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(12, 12)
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
        Me.DataGridView1.Size = New System.Drawing.Size(193, 260)
        Me.DataGridView1.TabIndex = 1
        Me.DataGridView1.TabStop = False
        '
        'fnume
        '
        Me.fnume.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fnume.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fnume.Location = New System.Drawing.Point(207, 12)
        Me.fnume.Name = "fnume"
        Me.fnume.Size = New System.Drawing.Size(165, 17)
        Me.fnume.TabIndex = 72
        Me.fnume.Text = "."
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.pgr)
        Me.Panel2.Controls.Add(Me.btnemail)
        Me.Panel2.Controls.Add(Me.fvtva)
        Me.Panel2.Controls.Add(Me.frecip)
        Me.Panel2.Controls.Add(Me.fdecla)
        Me.Panel2.Location = New System.Drawing.Point(206, 33)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(167, 239)
        Me.Panel2.TabIndex = 2
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(6, 95)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(98, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 124
        Me.pgr.Visible = False
        '
        'btnemail
        '
        Me.btnemail.Location = New System.Drawing.Point(5, 72)
        Me.btnemail.Name = "btnemail"
        Me.btnemail.Size = New System.Drawing.Size(100, 23)
        Me.btnemail.TabIndex = 5
        Me.btnemail.Text = "Compune email"
        '
        'fvtva
        '
        Me.fvtva.AutoSize = True
        Me.fvtva.Checked = True
        Me.fvtva.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fvtva.Location = New System.Drawing.Point(5, 49)
        Me.fvtva.Name = "fvtva"
        Me.fvtva.Size = New System.Drawing.Size(82, 17)
        Me.fvtva.TabIndex = 4
        Me.fvtva.Text = "Raport TVA"
        Me.fvtva.UseVisualStyleBackColor = True
        '
        'frecip
        '
        Me.frecip.AutoSize = True
        Me.frecip.Checked = True
        Me.frecip.CheckState = System.Windows.Forms.CheckState.Checked
        Me.frecip.Location = New System.Drawing.Point(5, 26)
        Me.frecip.Name = "frecip"
        Me.frecip.Size = New System.Drawing.Size(67, 17)
        Me.frecip.TabIndex = 3
        Me.frecip.Text = "Recipise"
        Me.frecip.UseVisualStyleBackColor = True
        '
        'fdecla
        '
        Me.fdecla.AutoSize = True
        Me.fdecla.Checked = True
        Me.fdecla.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fdecla.Location = New System.Drawing.Point(5, 3)
        Me.fdecla.Name = "fdecla"
        Me.fdecla.Size = New System.Drawing.Size(70, 17)
        Me.fdecla.TabIndex = 2
        Me.fdecla.Text = "Declarații"
        Me.fdecla.UseVisualStyleBackColor = True
        '
        'fsum
        '
        Me.fsum.AutoSize = True
        Me.fsum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fsum.ForeColor = System.Drawing.Color.Green
        Me.fsum.Location = New System.Drawing.Point(12, 275)
        Me.fsum.Name = "fsum"
        Me.fsum.Size = New System.Drawing.Size(11, 13)
        Me.fsum.TabIndex = 75
        Me.fsum.Text = "."
        '
        'headcb
        '
        Me.headcb.AutoCheck = False
        Me.headcb.AutoSize = True
        Me.headcb.Location = New System.Drawing.Point(15, 17)
        Me.headcb.Name = "headcb"
        Me.headcb.Size = New System.Drawing.Size(15, 14)
        Me.headcb.TabIndex = 116
        Me.headcb.UseVisualStyleBackColor = True
        '
        'id
        '
        Me.id.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.id.FillWeight = 50.0!
        Me.id.HeaderText = "id"
        Me.id.Name = "id"
        Me.id.ReadOnly = True
        Me.id.Visible = False
        Me.id.Width = 50
        '
        'sel
        '
        Me.sel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.sel.FillWeight = 20.0!
        Me.sel.HeaderText = ""
        Me.sel.Name = "sel"
        Me.sel.ReadOnly = True
        Me.sel.Width = 20
        '
        'luna
        '
        Me.luna.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.luna.FillWeight = 50.0!
        Me.luna.HeaderText = "Luna"
        Me.luna.Name = "luna"
        Me.luna.ReadOnly = True
        Me.luna.Width = 50
        '
        'tip
        '
        Me.tip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.tip.FillWeight = 45.0!
        Me.tip.HeaderText = "Tip"
        Me.tip.Name = "tip"
        Me.tip.ReadOnly = True
        Me.tip.Width = 45
        '
        'data
        '
        Me.data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.data.FillWeight = 73.21127!
        Me.data.HeaderText = "Data"
        Me.data.Name = "data"
        Me.data.ReadOnly = True
        '
        'Dialog10
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(374, 311)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.fsum)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.fnume)
        Me.Controls.Add(Me.DataGridView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog10"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Trimite declarații pe email"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents fnume As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnemail As System.Windows.Forms.Button
    Friend WithEvents fsum As System.Windows.Forms.Label
    Friend WithEvents headcb As System.Windows.Forms.CheckBox
    Friend WithEvents fdecla As System.Windows.Forms.CheckBox
    Friend WithEvents frecip As System.Windows.Forms.CheckBox
    Friend WithEvents fvtva As System.Windows.Forms.CheckBox
    Friend WithEvents pgr As System.Windows.Forms.ProgressBar
    Friend WithEvents id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents luna As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tip As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents data As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
