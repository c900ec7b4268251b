<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog6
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
        Me.fsablon = New System.Windows.Forms.ComboBox()
        Me.btnadd = New System.Windows.Forms.Button()
        Me.btnedt = New System.Windows.Forms.Button()
        Me.btndel = New System.Windows.Forms.Button()
        Me.btngen = New System.Windows.Forms.Button()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.sta = New System.Windows.Forms.Label()
        Me.help = New System.Windows.Forms.PictureBox()
        Me.resp = New System.Windows.Forms.ComboBox()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.firma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.res = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.vars = New System.Windows.Forms.RichTextBox()
        Me.sskey = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.help, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'fsablon
        '
        Me.fsablon.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.fsablon.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.fsablon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fsablon.FormattingEnabled = True
        Me.fsablon.Location = New System.Drawing.Point(4, 13)
        Me.fsablon.Name = "fsablon"
        Me.fsablon.Size = New System.Drawing.Size(260, 21)
        Me.fsablon.TabIndex = 4
        '
        'btnadd
        '
        Me.btnadd.Location = New System.Drawing.Point(20, 35)
        Me.btnadd.Name = "btnadd"
        Me.btnadd.Size = New System.Drawing.Size(56, 22)
        Me.btnadd.TabIndex = 5
        Me.btnadd.Text = "Adaugă"
        Me.btnadd.UseVisualStyleBackColor = True
        '
        'btnedt
        '
        Me.btnedt.Location = New System.Drawing.Point(75, 35)
        Me.btnedt.Name = "btnedt"
        Me.btnedt.Size = New System.Drawing.Size(56, 22)
        Me.btnedt.TabIndex = 6
        Me.btnedt.Text = "Modifică"
        Me.btnedt.UseVisualStyleBackColor = True
        '
        'btndel
        '
        Me.btndel.Location = New System.Drawing.Point(130, 35)
        Me.btndel.Name = "btndel"
        Me.btndel.Size = New System.Drawing.Size(56, 22)
        Me.btndel.TabIndex = 7
        Me.btndel.Text = "Șterge"
        Me.btndel.UseVisualStyleBackColor = True
        '
        'btngen
        '
        Me.btngen.Location = New System.Drawing.Point(185, 35)
        Me.btngen.Name = "btngen"
        Me.btngen.Size = New System.Drawing.Size(80, 22)
        Me.btngen.TabIndex = 8
        Me.btngen.Text = "Generează"
        Me.btngen.UseVisualStyleBackColor = True
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(4, 279)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(260, 20)
        Me.pgr.TabIndex = 5
        '
        'sta
        '
        Me.sta.AutoSize = True
        Me.sta.Location = New System.Drawing.Point(5, 263)
        Me.sta.Name = "sta"
        Me.sta.Size = New System.Drawing.Size(16, 13)
        Me.sta.TabIndex = 6
        Me.sta.Text = "..."
        '
        'help
        '
        Me.help.Image = My.Resources.Resources.help
        Me.help.Location = New System.Drawing.Point(4, 38)
        Me.help.Name = "help"
        Me.help.Size = New System.Drawing.Size(16, 16)
        Me.help.TabIndex = 7
        Me.help.TabStop = False
        '
        'resp
        '
        Me.resp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.resp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.resp.FormattingEnabled = True
        Me.resp.Location = New System.Drawing.Point(12, 278)
        Me.resp.Name = "resp"
        Me.resp.Size = New System.Drawing.Size(224, 21)
        Me.resp.TabIndex = 3
        '
        'headcb
        '
        Me.headcb.AutoCheck = False
        Me.headcb.AutoSize = True
        Me.headcb.Location = New System.Drawing.Point(15, 17)
        Me.headcb.Name = "headcb"
        Me.headcb.Size = New System.Drawing.Size(15, 14)
        Me.headcb.TabIndex = 2
        Me.headcb.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.firma, Me.res})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.PaleGreen
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(12, 12)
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
        Me.DataGridView1.Size = New System.Drawing.Size(224, 260)
        Me.DataGridView1.TabIndex = 1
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
        'firma
        '
        Me.firma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.firma.FillWeight = 60.0!
        Me.firma.HeaderText = "Nume"
        Me.firma.Name = "firma"
        Me.firma.ReadOnly = True
        '
        'res
        '
        Me.res.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.res.FillWeight = 68.0!
        Me.res.HeaderText = "Responsabil"
        Me.res.Name = "res"
        Me.res.ReadOnly = True
        Me.res.Width = 68
        '
        'vars
        '
        Me.vars.BackColor = System.Drawing.SystemColors.Control
        Me.vars.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.vars.Location = New System.Drawing.Point(4, 60)
        Me.vars.Name = "vars"
        Me.vars.ReadOnly = True
        Me.vars.Size = New System.Drawing.Size(260, 196)
        Me.vars.TabIndex = 127
        Me.vars.Text = ""
        '
        'sskey
        '
        Me.sskey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sskey.Image = My.Resources.Resources.magnifier
        Me.sskey.Location = New System.Drawing.Point(219, 256)
        Me.sskey.Name = "sskey"
        Me.sskey.Size = New System.Drawing.Size(16, 16)
        Me.sskey.TabIndex = 128
        Me.sskey.TabStop = False
        Me.sskey.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.fsablon)
        Me.Panel1.Controls.Add(Me.vars)
        Me.Panel1.Controls.Add(Me.btnadd)
        Me.Panel1.Controls.Add(Me.btnedt)
        Me.Panel1.Controls.Add(Me.btndel)
        Me.Panel1.Controls.Add(Me.btngen)
        Me.Panel1.Controls.Add(Me.help)
        Me.Panel1.Controls.Add(Me.pgr)
        Me.Panel1.Controls.Add(Me.sta)
        Me.Panel1.Location = New System.Drawing.Point(240, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(266, 301)
        Me.Panel1.TabIndex = 129
        '
        'Dialog6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 311)
        Me.Controls.Add(Me.sskey)
        Me.Controls.Add(Me.resp)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "Dialog6"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Generează documente"
        CType(Me.help, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fsablon As System.Windows.Forms.ComboBox
    Friend WithEvents btnadd As System.Windows.Forms.Button
    Friend WithEvents btnedt As System.Windows.Forms.Button
    Friend WithEvents btndel As System.Windows.Forms.Button
    Friend WithEvents btngen As System.Windows.Forms.Button
    Friend WithEvents pgr As System.Windows.Forms.ProgressBar
    Friend WithEvents sta As System.Windows.Forms.Label
    Friend WithEvents help As System.Windows.Forms.PictureBox
    Friend WithEvents resp As ComboBox
    Friend WithEvents headcb As CheckBox
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents id As DataGridViewTextBoxColumn
    Friend WithEvents sel As DataGridViewCheckBoxColumn
    Friend WithEvents firma As DataGridViewTextBoxColumn
    Friend WithEvents res As DataGridViewTextBoxColumn
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents vars As RichTextBox
    Friend WithEvents sskey As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
