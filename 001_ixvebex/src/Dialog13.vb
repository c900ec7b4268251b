Imports System.ComponentModel
Imports System.Text
Imports DnsClient.Protocol
Imports ExcelLibrary.SpreadSheet
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports SharpCompress.Writers.Zip

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' tip is public and starts as "V", so a caller that shows the form without setting it gets
    ''' that value.
    ''' </summary>
    Public tip As String = "V"
    Public rf As String = ""
    Public selected As Boolean = True
    Public mySp As proces.oSp
    Dim format As String = ""
    Dim alist As Boolean = False
    ''' <summary>
    ''' Declared without New, so both workers stay Nothing until code assigns an instance.
    ''' </summary>
    Dim bgw As BackgroundWorker
    Dim bgwe As BackgroundWorker
    ''' <summary>
    ''' Keys are unique: adding a Long key already present throws rather than replacing the entry.
    ''' </summary>
    Dim cfs As New Dictionary(Of Long, proces.oCf)
    ''' <summary>
    ''' Each list is created empty along with the form, so code can Add to it without a null check.
    ''' </summary>
    Dim sps As New List(Of proces.oSp)
    Dim acs As New List(Of proces.oAc)
    Dim des As New List(Of proces.oDe)
    Dim fas As New List(Of proces.oFa)
    Dim trs As New List(Of proces.oTr)
    Dim ets As New List(Of proces.oEt)
    Dim ems As New List(Of proces.oEm)
    Dim lgs As New List(Of proces.oLg)
    Dim sels As New List(Of Long)
    ''' <summary>
    ''' An index of -1 lies outside every row and column, so the form starts with no cell recorded
    ''' as the last one.
    ''' </summary>
    Dim lastcell As New System.Drawing.Point(-1, -1)
    ''' <summary>
    ''' drs holds items of a type nested in Dialog22.
    ''' </summary>
    Dim drs As New List(Of Dialog22.oDr)
    Dim dls As New List(Of ObjectId)
    ''' <summary>
    ''' As with cfs, Add throws on a repeated key, while assigning through the indexer replaces the
    ''' value.
    ''' </summary>
    Dim sld As New Dictionary(Of String, Decimal)
    Dim catre = ""

    Dim searchs As String = ""
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly.
    ''' </summary>
    Dim stim As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Multiline makes ^ and $ anchor at each line, so every match is one line of text. The
    ''' character classes never cross a newline, so Singleline does not change what this pattern
    ''' matches. Fields are split by single spaces, and the fourth group takes either a dd/MM/yyyy
    ''' date or the literal Neconfirmat.
    ''' </summary>
    Dim rolx = New System.Text.RegularExpressions.Regex("^(?:\d+ )?([A-Z]{1}[^\n]+? )?(\d{2}\/\d{2}\/\d{4} )?(\d{2}\/\d{2}\/\d{4} |Neconfirmat )([A-Z]+[a-z]* )?([A-Z]+ )?([\-\d]+ )([\-\d]+ )([\-\d]+ )([\-\d]+ )([\w]+ )?([\-\d]+ )([\-\d]+ )([\-\d]+)( [A-Z]+)?$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.Singleline)

    ''' <summary>
    ''' Field initializers run before this body, so the lists, timer and regex already exist when
    ''' InitializeComponent builds the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is assigned only inside InitializeComponent, so the Nothing check covers
            ' a form whose construction failed before that point. When disposing is False, the
            ' container is left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sitting in Finally, the base form is disposed even when disposing the component
            ' container throws.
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
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnPDF = New System.Windows.Forms.Button()
        Me.fluna = New System.Windows.Forms.ComboBox()
        Me.finex = New System.Windows.Forms.CheckBox()
        Me.fper = New System.Windows.Forms.ComboBox()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.sta = New System.Windows.Forms.Label()
        Me.fdata = New System.Windows.Forms.DateTimePicker()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnemail = New System.Windows.Forms.Button()
        Me.headcb = New System.Windows.Forms.CheckBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.firma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.res = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.resp = New System.Windows.Forms.ComboBox()
        Me.btnXLSX = New System.Windows.Forms.Button()
        Me.cldf = New System.Windows.Forms.CheckedListBox()
        Me.btnXML = New System.Windows.Forms.Button()
        Me.sskey = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.fnr = New System.Windows.Forms.TextBox()
        Me.fltcf = New System.Windows.Forms.CheckBox()
        Me.Panel2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnPDF
        '
        Me.btnPDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnPDF.Image = My.Resources.Resources.pdf
        Me.btnPDF.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPDF.Location = New System.Drawing.Point(168, 9)
        Me.btnPDF.Name = "btnPDF"
        Me.btnPDF.Size = New System.Drawing.Size(50, 23)
        Me.btnPDF.TabIndex = 8
        Me.btnPDF.Text = "         PDF"
        Me.btnPDF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPDF.UseVisualStyleBackColor = True
        '
        'fluna
        '
        Me.fluna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fluna.DropDownWidth = 56
        Me.fluna.FormattingEnabled = True
        Me.fluna.Location = New System.Drawing.Point(86, 10)
        Me.fluna.Name = "fluna"
        Me.fluna.Size = New System.Drawing.Size(82, 21)
        Me.fluna.TabIndex = 6
        '
        'finex
        '
        Me.finex.AutoSize = True
        Me.finex.Location = New System.Drawing.Point(5, 36)
        Me.finex.Name = "finex"
        Me.finex.Size = New System.Drawing.Size(29, 17)
        Me.finex.TabIndex = 7
        Me.finex.Text = "-"
        Me.finex.UseVisualStyleBackColor = True
        '
        'fper
        '
        Me.fper.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fper.DropDownWidth = 56
        Me.fper.FormattingEnabled = True
        Me.fper.Location = New System.Drawing.Point(5, 10)
        Me.fper.Name = "fper"
        Me.fper.Size = New System.Drawing.Size(80, 21)
        Me.fper.TabIndex = 5
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(5, 78)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(260, 21)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 9
        Me.pgr.Visible = False
        '
        'sta
        '
        Me.sta.AutoSize = True
        Me.sta.Location = New System.Drawing.Point(10, 62)
        Me.sta.Name = "sta"
        Me.sta.Size = New System.Drawing.Size(16, 13)
        Me.sta.TabIndex = 8
        Me.sta.Text = "..."
        '
        'fdata
        '
        Me.fdata.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fdata.CustomFormat = "dd.MM.yyyy"
        Me.fdata.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fdata.Location = New System.Drawing.Point(86, 10)
        Me.fdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.fdata.MinDate = New Date(2004, 1, 1, 0, 0, 0, 0)
        Me.fdata.Name = "fdata"
        Me.fdata.Size = New System.Drawing.Size(82, 21)
        Me.fdata.TabIndex = 6
        Me.fdata.Value = New Date(2017, 1, 1, 0, 0, 0, 0)
        Me.fdata.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.btnemail)
        Me.Panel2.Location = New System.Drawing.Point(240, 227)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(272, 43)
        Me.Panel2.TabIndex = 10
        '
        'btnemail
        '
        Me.btnemail.Location = New System.Drawing.Point(5, 5)
        Me.btnemail.Name = "btnemail"
        Me.btnemail.Size = New System.Drawing.Size(100, 23)
        Me.btnemail.TabIndex = 11
        Me.btnemail.Text = "Compune email"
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
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle25.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle25.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle25.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle25.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle25
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.id, Me.sel, Me.firma, Me.res})
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle26.BackColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle26.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle26.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle26.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle26.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle26
        Me.DataGridView1.GridColor = System.Drawing.Color.White
        Me.DataGridView1.Location = New System.Drawing.Point(12, 12)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle27.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle27.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle27.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle27.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle27.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle27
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
        'resp
        '
        Me.resp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.resp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.resp.DropDownWidth = 200
        Me.resp.FormattingEnabled = True
        Me.resp.Location = New System.Drawing.Point(150, 278)
        Me.resp.Name = "resp"
        Me.resp.Size = New System.Drawing.Size(86, 21)
        Me.resp.TabIndex = 3
        '
        'btnXLSX
        '
        Me.btnXLSX.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnXLSX.Image = My.Resources.Resources.xls
        Me.btnXLSX.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnXLSX.Location = New System.Drawing.Point(217, 9)
        Me.btnXLSX.Name = "btnXLSX"
        Me.btnXLSX.Size = New System.Drawing.Size(50, 23)
        Me.btnXLSX.TabIndex = 9
        Me.btnXLSX.Text = "       XLSX"
        Me.btnXLSX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnXLSX.UseVisualStyleBackColor = True
        '
        'cldf
        '
        Me.cldf.CheckOnClick = True
        Me.cldf.FormattingEnabled = True
        Me.cldf.Location = New System.Drawing.Point(2, 9)
        Me.cldf.Name = "cldf"
        Me.cldf.Size = New System.Drawing.Size(163, 214)
        Me.cldf.TabIndex = 4
        Me.cldf.Visible = False
        '
        'btnXML
        '
        Me.btnXML.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnXML.Image = My.Resources.Resources.xml
        Me.btnXML.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnXML.Location = New System.Drawing.Point(217, 31)
        Me.btnXML.Name = "btnXML"
        Me.btnXML.Size = New System.Drawing.Size(50, 23)
        Me.btnXML.TabIndex = 10
        Me.btnXML.Text = "       XML"
        Me.btnXML.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnXML.UseVisualStyleBackColor = True
        '
        'sskey
        '
        Me.sskey.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sskey.Image = My.Resources.Resources.magnifier
        Me.sskey.Location = New System.Drawing.Point(222, 256)
        Me.sskey.Name = "sskey"
        Me.sskey.Size = New System.Drawing.Size(16, 16)
        Me.sskey.TabIndex = 118
        Me.sskey.TabStop = False
        Me.sskey.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.cldf)
        Me.Panel1.Controls.Add(Me.fper)
        Me.Panel1.Controls.Add(Me.btnXML)
        Me.Panel1.Controls.Add(Me.btnXLSX)
        Me.Panel1.Controls.Add(Me.pgr)
        Me.Panel1.Controls.Add(Me.sta)
        Me.Panel1.Controls.Add(Me.btnPDF)
        Me.Panel1.Controls.Add(Me.finex)
        Me.Panel1.Controls.Add(Me.fnr)
        Me.Panel1.Controls.Add(Me.fluna)
        Me.Panel1.Controls.Add(Me.fdata)
        Me.Panel1.Location = New System.Drawing.Point(240, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(272, 225)
        Me.Panel1.TabIndex = 119
        '
        'fnr
        '
        Me.fnr.Location = New System.Drawing.Point(5, 10)
        Me.fnr.Name = "fnr"
        Me.fnr.Size = New System.Drawing.Size(77, 20)
        Me.fnr.TabIndex = 5
        '
        'fltcf
        '
        Me.fltcf.AutoSize = True
        Me.fltcf.Location = New System.Drawing.Point(17, 281)
        Me.fltcf.Name = "fltcf"
        Me.fltcf.Size = New System.Drawing.Size(129, 17)
        Me.fltcf.TabIndex = 120
        Me.fltcf.Text = "Conform căutare firme"
        Me.fltcf.UseVisualStyleBackColor = True
        '
        'Dialog13
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 311)
        Me.Controls.Add(Me.fltcf)
        Me.Controls.Add(Me.sskey)
        Me.Controls.Add(Me.resp)
        Me.Controls.Add(Me.headcb)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "Dialog13"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Raport"
        Me.Panel2.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sskey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls; assigning a new control to a field
    ''' moves those handlers onto it.
    ''' </summary>
    Friend WithEvents btnPDF As System.Windows.Forms.Button
    Friend WithEvents fluna As System.Windows.Forms.ComboBox
    Friend WithEvents finex As System.Windows.Forms.CheckBox
    Friend WithEvents fper As System.Windows.Forms.ComboBox
    Friend WithEvents pgr As System.Windows.Forms.ProgressBar
    Friend WithEvents sta As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnemail As System.Windows.Forms.Button
    ''' <summary>
    ''' fdata and fluna share Panel1 position (86,10), and fnr and fper share (5,10). fdata starts
    ''' hidden, so only one control of each pair is meant to show at a time.
    ''' </summary>
    Friend WithEvents fdata As System.Windows.Forms.DateTimePicker
    ''' <summary>
    ''' AutoCheck is False, so clicking does not toggle the box and code must set Checked. At
    ''' (15,17) it sits over the sel header: id is hidden, so sel starts at grid x 12 and spans 12
    ''' to 32, covering the box's 15 to 30.
    ''' </summary>
    Friend WithEvents headcb As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' AddRange puts the columns at indexes 0 id, 1 sel, 2 firma and 3 res. id is hidden but its
    ''' cells still hold values.
    ''' </summary>
    Friend WithEvents id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents firma As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents res As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents resp As System.Windows.Forms.ComboBox
    Friend WithEvents btnXLSX As System.Windows.Forms.Button
    ''' <summary>
    ''' CheckOnClick checks an item with one click. The list starts hidden and spans 163x214 over
    ''' the other Panel1 controls.
    ''' </summary>
    Friend WithEvents cldf As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnXML As System.Windows.Forms.Button
    ''' <summary>
    ''' At (222,256) and 16x16, the icon covers the grid's bottom-right corner, since the grid ends
    ''' at x 236 and y 272.
    ''' </summary>
    Friend WithEvents sskey As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents fnr As System.Windows.Forms.TextBox
    Friend WithEvents fltcf As System.Windows.Forms.CheckBox
End Class
