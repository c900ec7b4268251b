<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog30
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
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.sskey = New System.Windows.Forms.PictureBox()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.fluna = New System.Windows.Forms.ComboBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fdata = New System.Windows.Forms.ComboBox()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.btnemail = New System.Windows.Forms.Button()
        Me.fattPDF = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fattXML = New System.Windows.Forms.CheckBox()
        Me.fattZIP = New System.Windows.Forms.CheckBox()
        Me.ftipT = New System.Windows.Forms.CheckBox()
        Me.ftipP = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.firma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sumaP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sumaT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.countP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.countT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.email = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'sskey
        '
        Me.sskey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sskey.Image = Global.ixvebex.My.Resources.Resources.magnifier
        Me.sskey.Location = New System.Drawing.Point(370, 256)
        Me.sskey.Name = "sskey"
        Me.sskey.Size = New System.Drawing.Size(16, 16)
        Me.sskey.TabIndex = 132
        Me.sskey.TabStop = False
        Me.sskey.Visible = False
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
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.firma, Me.sumaP, Me.sumaT, Me.countP, Me.countT, Me.email})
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
        Me.DataGridView1.Size = New System.Drawing.Size(374, 260)
        Me.DataGridView1.TabIndex = 1
        '
        'fluna
        '
        Me.fluna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fluna.FormattingEnabled = True
        Me.fluna.Location = New System.Drawing.Point(86, 3)
        Me.fluna.Name = "fluna"
        Me.fluna.Size = New System.Drawing.Size(80, 21)
        Me.fluna.TabIndex = 4
        '
        'fdata
        '
        Me.fdata.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fdata.FormattingEnabled = True
        Me.fdata.Items.AddRange(New Object() {"Dată factură", "Dată ANAF"})
        Me.fdata.Location = New System.Drawing.Point(5, 3)
        Me.fdata.Name = "fdata"
        Me.fdata.Size = New System.Drawing.Size(80, 21)
        Me.fdata.TabIndex = 3
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(34, 133)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(98, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 135
        Me.pgr.Visible = False
        '
        'btnemail
        '
        Me.btnemail.Location = New System.Drawing.Point(33, 110)
        Me.btnemail.Name = "btnemail"
        Me.btnemail.Size = New System.Drawing.Size(100, 23)
        Me.btnemail.TabIndex = 10
        Me.btnemail.Text = "Compune mesaj"
        '
        'fattPDF
        '
        Me.fattPDF.AutoSize = True
        Me.fattPDF.Location = New System.Drawing.Point(73, 49)
        Me.fattPDF.Name = "fattPDF"
        Me.fattPDF.Size = New System.Drawing.Size(47, 17)
        Me.fattPDF.TabIndex = 7
        Me.fattPDF.Text = "PDF"
        Me.fattPDF.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 13)
        Me.Label1.TabIndex = 136
        Me.Label1.Text = "Tip:"
        '
        'fattXML
        '
        Me.fattXML.AutoSize = True
        Me.fattXML.Location = New System.Drawing.Point(73, 68)
        Me.fattXML.Name = "fattXML"
        Me.fattXML.Size = New System.Drawing.Size(48, 17)
        Me.fattXML.TabIndex = 8
        Me.fattXML.Text = "XML"
        Me.fattXML.UseVisualStyleBackColor = True
        '
        'fattZIP
        '
        Me.fattZIP.AutoSize = True
        Me.fattZIP.Location = New System.Drawing.Point(73, 87)
        Me.fattZIP.Name = "fattZIP"
        Me.fattZIP.Size = New System.Drawing.Size(43, 17)
        Me.fattZIP.TabIndex = 9
        Me.fattZIP.Text = "ZIP"
        Me.fattZIP.UseVisualStyleBackColor = True
        '
        'ftipT
        '
        Me.ftipT.AutoSize = True
        Me.ftipT.Checked = True
        Me.ftipT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ftipT.Location = New System.Drawing.Point(9, 68)
        Me.ftipT.Name = "ftipT"
        Me.ftipT.Size = New System.Drawing.Size(59, 17)
        Me.ftipT.TabIndex = 6
        Me.ftipT.Text = "Trimise"
        Me.ftipT.UseVisualStyleBackColor = True
        '
        'ftipP
        '
        Me.ftipP.AutoSize = True
        Me.ftipP.Checked = True
        Me.ftipP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ftipP.Location = New System.Drawing.Point(9, 49)
        Me.ftipP.Name = "ftipP"
        Me.ftipP.Size = New System.Drawing.Size(57, 17)
        Me.ftipP.TabIndex = 5
        Me.ftipP.Text = "Primite"
        Me.ftipP.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(69, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 139
        Me.Label2.Text = "Atașamente:"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.fdata)
        Me.Panel1.Controls.Add(Me.pgr)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnemail)
        Me.Panel1.Controls.Add(Me.fluna)
        Me.Panel1.Controls.Add(Me.ftipT)
        Me.Panel1.Controls.Add(Me.fattPDF)
        Me.Panel1.Controls.Add(Me.ftipP)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.fattZIP)
        Me.Panel1.Controls.Add(Me.fattXML)
        Me.Panel1.Location = New System.Drawing.Point(389, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(171, 263)
        Me.Panel1.TabIndex = 140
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
        Me.firma.HeaderText = "Nume"
        Me.firma.Name = "firma"
        Me.firma.ReadOnly = True
        '
        'sumaP
        '
        Me.sumaP.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.sumaP.DefaultCellStyle = DataGridViewCellStyle4
        Me.sumaP.FillWeight = 80.0!
        Me.sumaP.HeaderText = "Sumă primite"
        Me.sumaP.Name = "sumaP"
        Me.sumaP.ReadOnly = True
        Me.sumaP.Width = 80
        '
        'sumaT
        '
        Me.sumaT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.sumaT.DefaultCellStyle = DataGridViewCellStyle5
        Me.sumaT.FillWeight = 80.0!
        Me.sumaT.HeaderText = "Sumă trimise"
        Me.sumaT.Name = "sumaT"
        Me.sumaT.ReadOnly = True
        Me.sumaT.Width = 80
        '
        'countP
        '
        Me.countP.HeaderText = "Nr. primite"
        Me.countP.Name = "countP"
        Me.countP.ReadOnly = True
        Me.countP.Visible = False
        '
        'countT
        '
        Me.countT.HeaderText = "Nr. trimise"
        Me.countT.Name = "countT"
        Me.countT.ReadOnly = True
        Me.countT.Visible = False
        '
        'email
        '
        Me.email.HeaderText = "E"
        Me.email.Name = "email"
        Me.email.ReadOnly = True
        Me.email.Visible = False
        '
        'Dialog30
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 311)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.sskey)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.DataGridView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog30"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Transmite sumar facturi"
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents sskey As PictureBox
    Friend WithEvents headcb As CheckBox
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents fluna As ComboBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents fdata As ComboBox
    Friend WithEvents pgr As ProgressBar
    Friend WithEvents btnemail As Button
    Friend WithEvents fattPDF As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents fattXML As CheckBox
    Friend WithEvents fattZIP As CheckBox
    Friend WithEvents ftipT As CheckBox
    Friend WithEvents ftipP As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents id As DataGridViewTextBoxColumn
    Friend WithEvents sel As DataGridViewCheckBoxColumn
    Friend WithEvents firma As DataGridViewTextBoxColumn
    Friend WithEvents sumaP As DataGridViewTextBoxColumn
    Friend WithEvents sumaT As DataGridViewTextBoxColumn
    Friend WithEvents countP As DataGridViewTextBoxColumn
    Friend WithEvents countT As DataGridViewTextBoxColumn
    Friend WithEvents email As DataGridViewCheckBoxColumn
End Class
