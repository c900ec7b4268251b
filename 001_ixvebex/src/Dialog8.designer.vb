<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog8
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
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.fsu = New System.Windows.Forms.CheckBox()
        Me.ftip = New System.Windows.Forms.ComboBox()
        Me.fdata = New System.Windows.Forms.DateTimePicker()
        Me.attdecl = New System.Windows.Forms.CheckBox()
        Me.btnresetSTP = New System.Windows.Forms.Button()
        Me.btnresetEPL = New System.Windows.Forms.Button()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.cudata = New System.Windows.Forms.CheckBox()
        Me.tip_SMS = New System.Windows.Forms.RadioButton()
        Me.tip_Email = New System.Windows.Forms.RadioButton()
        Me.btnemail = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.firma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.suma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.email = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.vec = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fnume = New System.Windows.Forms.Label()
        Me.includetr = New System.Windows.Forms.CheckBox()
        Me.selluna = New System.Windows.Forms.ComboBox()
        Me.sskey = New System.Windows.Forms.PictureBox()
        Me.Panel2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.fsu)
        Me.Panel2.Controls.Add(Me.ftip)
        Me.Panel2.Controls.Add(Me.fdata)
        Me.Panel2.Controls.Add(Me.attdecl)
        Me.Panel2.Controls.Add(Me.btnresetSTP)
        Me.Panel2.Controls.Add(Me.btnresetEPL)
        Me.Panel2.Controls.Add(Me.pgr)
        Me.Panel2.Controls.Add(Me.cudata)
        Me.Panel2.Controls.Add(Me.tip_SMS)
        Me.Panel2.Controls.Add(Me.tip_Email)
        Me.Panel2.Controls.Add(Me.btnemail)
        Me.Panel2.Location = New System.Drawing.Point(241, 36)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(172, 239)
        Me.Panel2.TabIndex = 5
        '
        'fsu
        '
        Me.fsu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fsu.AutoCheck = False
        Me.fsu.AutoSize = True
        Me.fsu.Checked = True
        Me.fsu.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.fsu.Location = New System.Drawing.Point(5, 5)
        Me.fsu.Name = "fsu"
        Me.fsu.Size = New System.Drawing.Size(156, 17)
        Me.fsu.TabIndex = 1
        Me.fsu.Text = "Însumare după cod bugetar"
        Me.fsu.UseVisualStyleBackColor = True
        '
        'ftip
        '
        Me.ftip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ftip.DropDownWidth = 56
        Me.ftip.FormattingEnabled = True
        Me.ftip.Location = New System.Drawing.Point(17, 41)
        Me.ftip.Name = "ftip"
        Me.ftip.Size = New System.Drawing.Size(154, 21)
        Me.ftip.TabIndex = 3
        '
        'fdata
        '
        Me.fdata.CustomFormat = "dd.MM.yyyy"
        Me.fdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fdata.Location = New System.Drawing.Point(34, 63)
        Me.fdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.fdata.MinDate = New Date(2017, 1, 1, 0, 0, 0, 0)
        Me.fdata.Name = "fdata"
        Me.fdata.Size = New System.Drawing.Size(102, 20)
        Me.fdata.TabIndex = 5
        Me.fdata.Value = New Date(2017, 1, 1, 0, 0, 0, 0)
        '
        'attdecl
        '
        Me.attdecl.AutoSize = True
        Me.attdecl.Location = New System.Drawing.Point(19, 87)
        Me.attdecl.Name = "attdecl"
        Me.attdecl.Size = New System.Drawing.Size(70, 17)
        Me.attdecl.TabIndex = 6
        Me.attdecl.Text = "Atașează"
        Me.attdecl.UseVisualStyleBackColor = True
        '
        'btnresetSTP
        '
        Me.btnresetSTP.Location = New System.Drawing.Point(85, 208)
        Me.btnresetSTP.Name = "btnresetSTP"
        Me.btnresetSTP.Size = New System.Drawing.Size(80, 23)
        Me.btnresetSTP.TabIndex = 10
        Me.btnresetSTP.Text = "Retrimite STP"
        '
        'btnresetEPL
        '
        Me.btnresetEPL.Location = New System.Drawing.Point(6, 208)
        Me.btnresetEPL.Name = "btnresetEPL"
        Me.btnresetEPL.Size = New System.Drawing.Size(80, 23)
        Me.btnresetEPL.TabIndex = 9
        Me.btnresetEPL.Text = "Retrimite EPL"
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(20, 155)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(98, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 132
        Me.pgr.Visible = False
        '
        'cudata
        '
        Me.cudata.AutoSize = True
        Me.cudata.Checked = True
        Me.cudata.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cudata.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cudata.Location = New System.Drawing.Point(19, 66)
        Me.cudata.Name = "cudata"
        Me.cudata.Size = New System.Drawing.Size(74, 16)
        Me.cudata.TabIndex = 4
        Me.cudata.Text = "Include data"
        Me.cudata.UseVisualStyleBackColor = True
        '
        'tip_SMS
        '
        Me.tip_SMS.AutoSize = True
        Me.tip_SMS.Location = New System.Drawing.Point(5, 110)
        Me.tip_SMS.Name = "tip_SMS"
        Me.tip_SMS.Size = New System.Drawing.Size(48, 17)
        Me.tip_SMS.TabIndex = 7
        Me.tip_SMS.TabStop = True
        Me.tip_SMS.Text = "SMS"
        Me.tip_SMS.UseVisualStyleBackColor = True
        '
        'tip_Email
        '
        Me.tip_Email.AutoSize = True
        Me.tip_Email.Checked = True
        Me.tip_Email.Location = New System.Drawing.Point(5, 22)
        Me.tip_Email.Name = "tip_Email"
        Me.tip_Email.Size = New System.Drawing.Size(50, 17)
        Me.tip_Email.TabIndex = 2
        Me.tip_Email.TabStop = True
        Me.tip_Email.Text = "Email"
        Me.tip_Email.UseVisualStyleBackColor = True
        '
        'btnemail
        '
        Me.btnemail.Location = New System.Drawing.Point(19, 132)
        Me.btnemail.Name = "btnemail"
        Me.btnemail.Size = New System.Drawing.Size(100, 23)
        Me.btnemail.TabIndex = 8
        Me.btnemail.Text = "Compune mesaj"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.WhiteSmoke
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.firma, Me.suma, Me.email, Me.tel, Me.vec})
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.Color.PaleGreen
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(12, 12)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle16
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
        'suma
        '
        Me.suma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.suma.DefaultCellStyle = DataGridViewCellStyle17
        Me.suma.FillWeight = 63.0!
        Me.suma.HeaderText = "Suma"
        Me.suma.Name = "suma"
        Me.suma.ReadOnly = True
        Me.suma.Width = 63
        '
        'email
        '
        Me.email.HeaderText = "E"
        Me.email.Name = "email"
        Me.email.ReadOnly = True
        Me.email.Visible = False
        '
        'tel
        '
        Me.tel.HeaderText = "T"
        Me.tel.Name = "tel"
        Me.tel.ReadOnly = True
        Me.tel.Visible = False
        '
        'vec
        '
        Me.vec.HeaderText = "V"
        Me.vec.Name = "vec"
        Me.vec.ReadOnly = True
        Me.vec.Visible = False
        '
        'fnume
        '
        Me.fnume.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fnume.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fnume.Location = New System.Drawing.Point(242, 15)
        Me.fnume.Name = "fnume"
        Me.fnume.Size = New System.Drawing.Size(170, 17)
        Me.fnume.TabIndex = 121
        Me.fnume.Text = "Termen în"
        '
        'includetr
        '
        Me.includetr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.includetr.AutoSize = True
        Me.includetr.Location = New System.Drawing.Point(15, 279)
        Me.includetr.Name = "includetr"
        Me.includetr.Size = New System.Drawing.Size(213, 17)
        Me.includetr.TabIndex = 3
        Me.includetr.Text = "Include plăți deja trimise prin email/SMS"
        Me.includetr.UseVisualStyleBackColor = True
        '
        'selluna
        '
        Me.selluna.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.selluna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.selluna.FormattingEnabled = True
        Me.selluna.Location = New System.Drawing.Point(309, 13)
        Me.selluna.Name = "selluna"
        Me.selluna.Size = New System.Drawing.Size(77, 21)
        Me.selluna.TabIndex = 4
        '
        'sskey
        '
        Me.sskey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sskey.Image = My.Resources.Resources.magnifier
        Me.sskey.Location = New System.Drawing.Point(220, 256)
        Me.sskey.Name = "sskey"
        Me.sskey.Size = New System.Drawing.Size(16, 16)
        Me.sskey.TabIndex = 129
        Me.sskey.TabStop = False
        Me.sskey.Visible = False
        '
        'Dialog8
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(414, 311)
        Me.Controls.Add(Me.sskey)
        Me.Controls.Add(Me.selluna)
        Me.Controls.Add(Me.includetr)
        Me.Controls.Add(Me.fnume)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.DataGridView1)
        Me.MinimizeBox = False
        Me.Name = "Dialog8"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Transmite documente de plată"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents headcb As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnemail As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents tip_SMS As System.Windows.Forms.RadioButton
    Friend WithEvents tip_Email As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fnume As System.Windows.Forms.Label
    Friend WithEvents includetr As System.Windows.Forms.CheckBox
    Friend WithEvents fdata As System.Windows.Forms.DateTimePicker
    Friend WithEvents cudata As System.Windows.Forms.CheckBox
    Friend WithEvents selluna As System.Windows.Forms.ComboBox
    Friend WithEvents id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents firma As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents suma As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents email As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents tel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents vec As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents pgr As System.Windows.Forms.ProgressBar
    Friend WithEvents btnresetEPL As System.Windows.Forms.Button
    Friend WithEvents btnresetSTP As System.Windows.Forms.Button
    Friend WithEvents attdecl As System.Windows.Forms.CheckBox
    Friend WithEvents ftip As System.Windows.Forms.ComboBox
    Friend WithEvents sskey As PictureBox
    Friend WithEvents fsu As CheckBox
End Class
