<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog3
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog3))
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.sta = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.st = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.nume = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.emit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.exp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.stare = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ser = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnmodpasiv = New System.Windows.Forms.Button()
        Me.btncumpara = New System.Windows.Forms.Button()
        Me.btnkill = New System.Windows.Forms.Button()
        Me.PanelProxy = New System.Windows.Forms.Panel()
        Me.fproxy = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dt = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.ed = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnsuport = New System.Windows.Forms.Button()
        Me.codsh = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelProxy.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(323, 227)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 28)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Renunță"
        '
        'sta
        '
        Me.sta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.sta.Location = New System.Drawing.Point(118, 9)
        Me.sta.Name = "sta"
        Me.sta.Size = New System.Drawing.Size(414, 28)
        Me.sta.TabIndex = 2
        Me.sta.Text = "Caută certificate..."
        Me.sta.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(143, 65)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(531, 142)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "-"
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
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.st, Me.sel, Me.nume, Me.emit, Me.exp, Me.stare, Me.ser})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Location = New System.Drawing.Point(121, 41)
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
        Me.DataGridView1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.Size = New System.Drawing.Size(551, 166)
        Me.DataGridView1.TabIndex = 2
        '
        'st
        '
        Me.st.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.st.Frozen = True
        Me.st.HeaderText = "st"
        Me.st.Name = "st"
        Me.st.ReadOnly = True
        Me.st.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.st.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.st.Visible = False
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
        Me.nume.HeaderText = "Nume (Email)"
        Me.nume.MinimumWidth = 50
        Me.nume.Name = "nume"
        Me.nume.ReadOnly = True
        Me.nume.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'emit
        '
        Me.emit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.emit.DefaultCellStyle = DataGridViewCellStyle4
        Me.emit.HeaderText = "Emitent"
        Me.emit.Name = "emit"
        Me.emit.ReadOnly = True
        Me.emit.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.emit.Width = 155
        '
        'exp
        '
        Me.exp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.exp.FillWeight = 35.0!
        Me.exp.HeaderText = "Expiră"
        Me.exp.MinimumWidth = 35
        Me.exp.Name = "exp"
        Me.exp.ReadOnly = True
        Me.exp.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.exp.Width = 65
        '
        'stare
        '
        Me.stare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.stare.FillWeight = 11.3122!
        Me.stare.HeaderText = "Stare"
        Me.stare.MinimumWidth = 120
        Me.stare.Name = "stare"
        Me.stare.ReadOnly = True
        Me.stare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.stare.Width = 120
        '
        'ser
        '
        Me.ser.HeaderText = "ser"
        Me.ser.Name = "ser"
        Me.ser.ReadOnly = True
        Me.ser.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ser.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.token
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'btnmodpasiv
        '
        Me.btnmodpasiv.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnmodpasiv.Location = New System.Drawing.Point(423, 227)
        Me.btnmodpasiv.Name = "btnmodpasiv"
        Me.btnmodpasiv.Size = New System.Drawing.Size(100, 28)
        Me.btnmodpasiv.TabIndex = 4
        Me.btnmodpasiv.Text = "Mod Pasiv"
        Me.btnmodpasiv.UseVisualStyleBackColor = True
        '
        'btncumpara
        '
        Me.btncumpara.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btncumpara.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btncumpara.Location = New System.Drawing.Point(143, 227)
        Me.btncumpara.Name = "btncumpara"
        Me.btncumpara.Size = New System.Drawing.Size(180, 28)
        Me.btncumpara.TabIndex = 0
        Me.btncumpara.Text = "Înregistrare / Reînnoire"
        Me.btncumpara.UseVisualStyleBackColor = True
        '
        'btnkill
        '
        Me.btnkill.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnkill.Location = New System.Drawing.Point(561, 12)
        Me.btnkill.Name = "btnkill"
        Me.btnkill.Size = New System.Drawing.Size(111, 22)
        Me.btnkill.TabIndex = 1
        Me.btnkill.Text = "Oprește restul"
        Me.btnkill.UseVisualStyleBackColor = True
        '
        'PanelProxy
        '
        Me.PanelProxy.Controls.Add(Me.fproxy)
        Me.PanelProxy.Controls.Add(Me.Label1)
        Me.PanelProxy.Location = New System.Drawing.Point(12, 171)
        Me.PanelProxy.Name = "PanelProxy"
        Me.PanelProxy.Size = New System.Drawing.Size(108, 40)
        Me.PanelProxy.TabIndex = 8
        '
        'fproxy
        '
        Me.fproxy.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fproxy.Location = New System.Drawing.Point(3, 18)
        Me.fproxy.Name = "fproxy"
        Me.fproxy.Size = New System.Drawing.Size(97, 18)
        Me.fproxy.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Location = New System.Drawing.Point(2, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Proxy HTTPs:"
        '
        'dt
        '
        Me.dt.AutoSize = True
        Me.dt.ForeColor = System.Drawing.Color.DimGray
        Me.dt.Location = New System.Drawing.Point(12, 122)
        Me.dt.Name = "dt"
        Me.dt.Size = New System.Drawing.Size(16, 13)
        Me.dt.TabIndex = 9
        Me.dt.Text = "..."
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(630, 218)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(42, 13)
        Me.LinkLabel1.TabIndex = 6
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "certmgr"
        '
        'ed
        '
        Me.ed.AutoSize = True
        Me.ed.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ed.ForeColor = System.Drawing.Color.DimGray
        Me.ed.Location = New System.Drawing.Point(12, 236)
        Me.ed.Name = "ed"
        Me.ed.Size = New System.Drawing.Size(14, 12)
        Me.ed.TabIndex = 12
        Me.ed.Text = "..."
        '
        'btnsuport
        '
        Me.btnsuport.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnsuport.Image = My.Resources.Resources.help
        Me.btnsuport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnsuport.Location = New System.Drawing.Point(610, 234)
        Me.btnsuport.Name = "btnsuport"
        Me.btnsuport.Size = New System.Drawing.Size(64, 22)
        Me.btnsuport.TabIndex = 7
        Me.btnsuport.Text = "    Suport"
        Me.btnsuport.UseVisualStyleBackColor = True
        '
        'codsh
        '
        Me.codsh.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.codsh.Location = New System.Drawing.Point(523, 228)
        Me.codsh.Name = "codsh"
        Me.codsh.Size = New System.Drawing.Size(66, 26)
        Me.codsh.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(524, 216)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Cod acces:"
        '
        'Dialog3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(684, 261)
        Me.Controls.Add(Me.codsh)
        Me.Controls.Add(Me.btnsuport)
        Me.Controls.Add(Me.ed)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.dt)
        Me.Controls.Add(Me.PanelProxy)
        Me.Controls.Add(Me.btnkill)
        Me.Controls.Add(Me.btncumpara)
        Me.Controls.Add(Me.btnmodpasiv)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.sta)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Certificate"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelProxy.ResumeLayout(False)
        Me.PanelProxy.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents sta As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents btnmodpasiv As System.Windows.Forms.Button
    Friend WithEvents btncumpara As Button
    Friend WithEvents btnkill As Button
    Friend WithEvents PanelProxy As Panel
    Friend WithEvents fproxy As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents dt As Label
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents ed As Label
    Friend WithEvents st As DataGridViewTextBoxColumn
    Friend WithEvents sel As DataGridViewCheckBoxColumn
    Friend WithEvents nume As DataGridViewTextBoxColumn
    Friend WithEvents emit As DataGridViewTextBoxColumn
    Friend WithEvents exp As DataGridViewTextBoxColumn
    Friend WithEvents stare As DataGridViewTextBoxColumn
    Friend WithEvents ser As DataGridViewTextBoxColumn
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents btnsuport As Button
    Friend WithEvents codsh As TextBox
    Friend WithEvents Label3 As Label
End Class
