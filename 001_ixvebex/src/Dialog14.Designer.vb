<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog14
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
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.fsum = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.nume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.email = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnsms = New System.Windows.Forms.Button()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.btndel = New System.Windows.Forms.Button()
        Me.btnaddpdf = New System.Windows.Forms.Button()
        Me.btnemail = New System.Windows.Forms.Button()
        Me.fistart = New System.Windows.Forms.Label()
        Me.sskey = New System.Windows.Forms.PictureBox()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'fsum
        '
        Me.fsum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fsum.AutoSize = True
        Me.fsum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fsum.ForeColor = System.Drawing.Color.Green
        Me.fsum.Location = New System.Drawing.Point(12, 275)
        Me.fsum.Name = "fsum"
        Me.fsum.Size = New System.Drawing.Size(11, 13)
        Me.fsum.TabIndex = 117
        Me.fsum.Text = "."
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
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.nume, Me.email, Me.tel, Me.ata})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(12, 12)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridView1.RowHeadersVisible = False
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.RowsDefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(336, 260)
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
        'nume
        '
        Me.nume.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.nume.FillWeight = 150.7592!
        Me.nume.HeaderText = "Nume"
        Me.nume.Name = "nume"
        Me.nume.ReadOnly = True
        '
        'email
        '
        Me.email.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.email.DefaultCellStyle = DataGridViewCellStyle15
        Me.email.FillWeight = 43.0!
        Me.email.HeaderText = "Email"
        Me.email.Name = "email"
        Me.email.ReadOnly = True
        Me.email.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.email.Width = 43
        '
        'tel
        '
        Me.tel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.tel.DefaultCellStyle = DataGridViewCellStyle16
        Me.tel.FillWeight = 43.0!
        Me.tel.HeaderText = "Tel"
        Me.tel.Name = "tel"
        Me.tel.ReadOnly = True
        Me.tel.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tel.Width = 43
        '
        'ata
        '
        Me.ata.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ata.FillWeight = 30.0!
        Me.ata.HeaderText = "Att"
        Me.ata.Name = "ata"
        Me.ata.ReadOnly = True
        Me.ata.Width = 30
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.btnsms)
        Me.Panel2.Controls.Add(Me.pgr)
        Me.Panel2.Controls.Add(Me.btndel)
        Me.Panel2.Controls.Add(Me.btnaddpdf)
        Me.Panel2.Controls.Add(Me.btnemail)
        Me.Panel2.Location = New System.Drawing.Point(349, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(211, 166)
        Me.Panel2.TabIndex = 3
        '
        'btnsms
        '
        Me.btnsms.Location = New System.Drawing.Point(104, 35)
        Me.btnsms.Name = "btnsms"
        Me.btnsms.Size = New System.Drawing.Size(100, 23)
        Me.btnsms.TabIndex = 7
        Me.btnsms.Text = "Compune SMS"
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(6, 58)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(98, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 146
        Me.pgr.Visible = False
        '
        'btndel
        '
        Me.btndel.Image = My.Resources.Resources.cross
        Me.btndel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btndel.Location = New System.Drawing.Point(123, 5)
        Me.btndel.Name = "btndel"
        Me.btndel.Size = New System.Drawing.Size(81, 24)
        Me.btndel.TabIndex = 5
        Me.btndel.Text = "     Șterge tot"
        Me.btndel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnaddpdf
        '
        Me.btnaddpdf.Image = My.Resources.Resources.pdf
        Me.btnaddpdf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnaddpdf.Location = New System.Drawing.Point(5, 5)
        Me.btnaddpdf.Name = "btnaddpdf"
        Me.btnaddpdf.Size = New System.Drawing.Size(119, 24)
        Me.btnaddpdf.TabIndex = 4
        Me.btnaddpdf.Text = "      Atașează fișiere"
        Me.btnaddpdf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnemail
        '
        Me.btnemail.Location = New System.Drawing.Point(5, 35)
        Me.btnemail.Name = "btnemail"
        Me.btnemail.Size = New System.Drawing.Size(100, 23)
        Me.btnemail.TabIndex = 6
        Me.btnemail.Text = "Compune email"
        '
        'fistart
        '
        Me.fistart.BackColor = System.Drawing.Color.DarkViolet
        Me.fistart.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fistart.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fistart.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.fistart.Image = My.Resources.Resources.upcloud
        Me.fistart.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.fistart.Location = New System.Drawing.Point(0, 181)
        Me.fistart.Name = "fistart"
        Me.fistart.Padding = New System.Windows.Forms.Padding(10)
        Me.fistart.Size = New System.Drawing.Size(564, 130)
        Me.fistart.TabIndex = 145
        Me.fistart.Text = "..."
        Me.fistart.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.fistart.Visible = False
        '
        'sskey
        '
        Me.sskey.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sskey.Image = My.Resources.Resources.magnifier
        Me.sskey.Location = New System.Drawing.Point(332, 256)
        Me.sskey.Name = "sskey"
        Me.sskey.Size = New System.Drawing.Size(16, 16)
        Me.sskey.TabIndex = 146
        Me.sskey.TabStop = False
        Me.sskey.Visible = False
        '
        'Dialog14
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 311)
        Me.Controls.Add(Me.fistart)
        Me.Controls.Add(Me.sskey)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.fsum)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel2)
        Me.MinimizeBox = False
        Me.Name = "Dialog14"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Transmite email/SMS la firme"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents headcb As System.Windows.Forms.CheckBox
    Friend WithEvents fsum As System.Windows.Forms.Label
	Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents btnemail As System.Windows.Forms.Button
	Friend WithEvents btnaddpdf As System.Windows.Forms.Button
	Friend WithEvents btndel As System.Windows.Forms.Button
	Friend WithEvents fistart As System.Windows.Forms.Label
	Friend WithEvents pgr As System.Windows.Forms.ProgressBar
	Friend WithEvents btnsms As System.Windows.Forms.Button
	Friend WithEvents id As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents sel As System.Windows.Forms.DataGridViewCheckBoxColumn
	Friend WithEvents nume As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents email As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents tel As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ata As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents sskey As System.Windows.Forms.PictureBox
End Class
