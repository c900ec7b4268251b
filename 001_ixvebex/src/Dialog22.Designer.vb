<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog22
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
        Me.wmsg = New System.Windows.Forms.WebBrowser()
        Me.hsender = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.hreceiver = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btntrimite = New System.Windows.Forms.Button()
        Me.hsubject = New System.Windows.Forms.TextBox()
        Me.mnvars = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.hmodel = New System.Windows.Forms.ComboBox()
        Me.stot = New System.Windows.Forms.Label()
        Me.wsubject = New System.Windows.Forms.PictureBox()
        Me.wmessage = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.hdata = New System.Windows.Forms.DateTimePicker()
        Me.cudata = New System.Windows.Forms.CheckBox()
        Me.asender = New System.Windows.Forms.Label()
        Me.areceiver = New System.Windows.Forms.Label()
        Me.hconv = New System.Windows.Forms.CheckBox()
        Me.hmdlsav = New System.Windows.Forms.Button()
        Me.remodel = New System.Windows.Forms.PictureBox()
        Me.whreceiver = New System.Windows.Forms.PictureBox()
        Me.whsender = New System.Windows.Forms.PictureBox()
        CType(Me.wsubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wmessage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.remodel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.whreceiver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.whsender, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'wmsg
        '
        Me.wmsg.AllowNavigation = False
        Me.wmsg.AllowWebBrowserDrop = False
        Me.wmsg.Location = New System.Drawing.Point(60, 108)
        Me.wmsg.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wmsg.Name = "wmsg"
        Me.wmsg.ScrollBarsEnabled = False
        Me.wmsg.Size = New System.Drawing.Size(670, 423)
        Me.wmsg.TabIndex = 8
        '
        'hsender
        '
        Me.hsender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.hsender.FormattingEnabled = True
        Me.hsender.Location = New System.Drawing.Point(60, 12)
        Me.hsender.Name = "hsender"
        Me.hsender.Size = New System.Drawing.Size(250, 21)
        Me.hsender.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "De la"
        '
        'hreceiver
        '
        Me.hreceiver.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.hreceiver.Location = New System.Drawing.Point(60, 34)
        Me.hreceiver.Name = "hreceiver"
        Me.hreceiver.Size = New System.Drawing.Size(250, 20)
        Me.hreceiver.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "La"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 89)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Subiect"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 116)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Mesaj"
        '
        'btntrimite
        '
        Me.btntrimite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btntrimite.Location = New System.Drawing.Point(60, 537)
        Me.btntrimite.Name = "btntrimite"
        Me.btntrimite.Size = New System.Drawing.Size(100, 30)
        Me.btntrimite.TabIndex = 9
        Me.btntrimite.Text = "Trimite"
        Me.btntrimite.UseVisualStyleBackColor = True
        '
        'hsubject
        '
        Me.hsubject.ContextMenuStrip = Me.mnvars
        Me.hsubject.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.hsubject.Location = New System.Drawing.Point(60, 84)
        Me.hsubject.Name = "hsubject"
        Me.hsubject.Size = New System.Drawing.Size(670, 22)
        Me.hsubject.TabIndex = 7
        '
        'mnvars
        '
        Me.mnvars.Name = "mnvars"
        Me.mnvars.Size = New System.Drawing.Size(61, 4)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 13)
        Me.Label5.TabIndex = 33
        Me.Label5.Text = "Model"
        '
        'hmodel
        '
        Me.hmodel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.hmodel.FormattingEnabled = True
        Me.hmodel.Location = New System.Drawing.Point(60, 55)
        Me.hmodel.Name = "hmodel"
        Me.hmodel.Size = New System.Drawing.Size(250, 21)
        Me.hmodel.TabIndex = 4
        '
        'stot
        '
        Me.stot.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.stot.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stot.ForeColor = System.Drawing.Color.Green
        Me.stot.Location = New System.Drawing.Point(487, 546)
        Me.stot.Name = "stot"
        Me.stot.Size = New System.Drawing.Size(242, 21)
        Me.stot.TabIndex = 34
        Me.stot.Text = "..."
        Me.stot.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'wsubject
        '
        Me.wsubject.Location = New System.Drawing.Point(736, 88)
        Me.wsubject.Name = "wsubject"
        Me.wsubject.Size = New System.Drawing.Size(16, 16)
        Me.wsubject.TabIndex = 35
        Me.wsubject.TabStop = False
        '
        'wmessage
        '
        Me.wmessage.Location = New System.Drawing.Point(736, 115)
        Me.wmessage.Name = "wmessage"
        Me.wmessage.Size = New System.Drawing.Size(16, 16)
        Me.wmessage.TabIndex = 36
        Me.wmessage.TabStop = False
        '
        'hdata
        '
        Me.hdata.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.hdata.CustomFormat = "dd.MM.yyyy HH:mm"
        Me.hdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.hdata.Location = New System.Drawing.Point(181, 543)
        Me.hdata.Name = "hdata"
        Me.hdata.Size = New System.Drawing.Size(129, 20)
        Me.hdata.TabIndex = 11
        Me.hdata.Value = New Date(2022, 1, 1, 0, 0, 0, 0)
        Me.hdata.Visible = False
        '
        'cudata
        '
        Me.cudata.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cudata.AutoSize = True
        Me.cudata.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cudata.Location = New System.Drawing.Point(166, 546)
        Me.cudata.Name = "cudata"
        Me.cudata.Size = New System.Drawing.Size(120, 16)
        Me.cudata.TabIndex = 10
        Me.cudata.Text = "Programează trimiterea"
        Me.cudata.UseVisualStyleBackColor = True
        '
        'asender
        '
        Me.asender.Location = New System.Drawing.Point(394, 15)
        Me.asender.Name = "asender"
        Me.asender.Size = New System.Drawing.Size(240, 13)
        Me.asender.TabIndex = 40
        Me.asender.Text = "..."
        '
        'areceiver
        '
        Me.areceiver.Location = New System.Drawing.Point(394, 37)
        Me.areceiver.Name = "areceiver"
        Me.areceiver.Size = New System.Drawing.Size(240, 13)
        Me.areceiver.TabIndex = 41
        Me.areceiver.Text = "..."
        '
        'hconv
        '
        Me.hconv.AutoSize = True
        Me.hconv.Location = New System.Drawing.Point(397, 57)
        Me.hconv.Name = "hconv"
        Me.hconv.Size = New System.Drawing.Size(208, 17)
        Me.hconv.TabIndex = 6
        Me.hconv.Text = "Convertește instant variabilele în valori"
        Me.hconv.UseVisualStyleBackColor = True
        '
        'hmdlsav
        '
        Me.hmdlsav.Location = New System.Drawing.Point(310, 55)
        Me.hmdlsav.Name = "hmdlsav"
        Me.hmdlsav.Size = New System.Drawing.Size(60, 22)
        Me.hmdlsav.TabIndex = 5
        Me.hmdlsav.Text = "Salvează"
        Me.hmdlsav.UseVisualStyleBackColor = True
        '
        'remodel
        '
        Me.remodel.Image = My.Resources.Resources.refresh
        Me.remodel.Location = New System.Drawing.Point(45, 57)
        Me.remodel.Name = "remodel"
        Me.remodel.Size = New System.Drawing.Size(16, 16)
        Me.remodel.TabIndex = 42
        Me.remodel.TabStop = False
        Me.remodel.Tag = "Reîncarcă modelul"
        '
        'whreceiver
        '
        Me.whreceiver.Location = New System.Drawing.Point(313, 37)
        Me.whreceiver.Name = "whreceiver"
        Me.whreceiver.Size = New System.Drawing.Size(16, 16)
        Me.whreceiver.TabIndex = 165
        Me.whreceiver.TabStop = False
        Me.whreceiver.Tag = ""
        '
        'whsender
        '
        Me.whsender.Location = New System.Drawing.Point(313, 15)
        Me.whsender.Name = "whsender"
        Me.whsender.Size = New System.Drawing.Size(16, 16)
        Me.whsender.TabIndex = 166
        Me.whsender.TabStop = False
        Me.whsender.Tag = ""
        '
        'Dialog22
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(764, 581)
        Me.Controls.Add(Me.whsender)
        Me.Controls.Add(Me.whreceiver)
        Me.Controls.Add(Me.hmodel)
        Me.Controls.Add(Me.remodel)
        Me.Controls.Add(Me.hmdlsav)
        Me.Controls.Add(Me.hconv)
        Me.Controls.Add(Me.areceiver)
        Me.Controls.Add(Me.asender)
        Me.Controls.Add(Me.hdata)
        Me.Controls.Add(Me.cudata)
        Me.Controls.Add(Me.wmessage)
        Me.Controls.Add(Me.wsubject)
        Me.Controls.Add(Me.stot)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.hsubject)
        Me.Controls.Add(Me.btntrimite)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.hreceiver)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.hsender)
        Me.Controls.Add(Me.wmsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog22"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Compune mesaj"
        CType(Me.wsubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wmessage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.remodel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.whreceiver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.whsender, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents wmsg As System.Windows.Forms.WebBrowser
    Friend WithEvents hsender As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents hreceiver As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btntrimite As System.Windows.Forms.Button
    Friend WithEvents hsubject As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents hmodel As System.Windows.Forms.ComboBox
    Friend WithEvents stot As System.Windows.Forms.Label
    Friend WithEvents wsubject As System.Windows.Forms.PictureBox
    Friend WithEvents wmessage As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnvars As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents hdata As System.Windows.Forms.DateTimePicker
    Friend WithEvents cudata As System.Windows.Forms.CheckBox
    Friend WithEvents asender As System.Windows.Forms.Label
    Friend WithEvents areceiver As System.Windows.Forms.Label
    Friend WithEvents hconv As System.Windows.Forms.CheckBox
    Friend WithEvents hmdlsav As System.Windows.Forms.Button
    Friend WithEvents remodel As System.Windows.Forms.PictureBox
    Friend WithEvents whreceiver As System.Windows.Forms.PictureBox
    Friend WithEvents whsender As System.Windows.Forms.PictureBox
End Class
