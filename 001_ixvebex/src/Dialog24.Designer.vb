<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog24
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
        Me.fid = New System.Windows.Forms.TextBox()
        Me.btnaprobatoate = New System.Windows.Forms.Button()
        Me.pgr = New System.Windows.Forms.ProgressBar()
        Me.vfid = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chnum = New System.Windows.Forms.CheckBox()
        Me.btnaproba = New System.Windows.Forms.Button()
        CType(Me.vfid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fid
        '
        Me.fid.Enabled = False
        Me.fid.Location = New System.Drawing.Point(162, 12)
        Me.fid.Name = "fid"
        Me.fid.Size = New System.Drawing.Size(100, 20)
        Me.fid.TabIndex = 2
        '
        'btnaprobatoate
        '
        Me.btnaprobatoate.Location = New System.Drawing.Point(162, 38)
        Me.btnaprobatoate.Name = "btnaprobatoate"
        Me.btnaprobatoate.Size = New System.Drawing.Size(150, 23)
        Me.btnaprobatoate.TabIndex = 4
        Me.btnaprobatoate.Text = "Aprobă "
        Me.btnaprobatoate.UseVisualStyleBackColor = True
        '
        'pgr
        '
        Me.pgr.Location = New System.Drawing.Point(163, 62)
        Me.pgr.Name = "pgr"
        Me.pgr.Size = New System.Drawing.Size(148, 10)
        Me.pgr.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgr.TabIndex = 125
        Me.pgr.Visible = False
        '
        'vfid
        '
        Me.vfid.Image = My.Resources.Resources.at
        Me.vfid.Location = New System.Drawing.Point(263, 15)
        Me.vfid.Name = "vfid"
        Me.vfid.Size = New System.Drawing.Size(16, 16)
        Me.vfid.TabIndex = 167
        Me.vfid.TabStop = False
        Me.vfid.Tag = "Trebuie să conțină cel puțin o cifră"
        Me.vfid.Visible = False
        '
        'chnum
        '
        Me.chnum.AutoSize = True
        Me.chnum.Location = New System.Drawing.Point(39, 14)
        Me.chnum.Name = "chnum"
        Me.chnum.Size = New System.Drawing.Size(124, 17)
        Me.chnum.TabIndex = 1
        Me.chnum.Text = "Modifică numerotație"
        Me.chnum.UseVisualStyleBackColor = True
        '
        'btnaproba
        '
        Me.btnaproba.Location = New System.Drawing.Point(13, 38)
        Me.btnaproba.Name = "btnaproba"
        Me.btnaproba.Size = New System.Drawing.Size(150, 23)
        Me.btnaproba.TabIndex = 3
        Me.btnaproba.Text = "Aprobă factura "
        Me.btnaproba.UseVisualStyleBackColor = True
        '
        'Dialog24
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(329, 81)
        Me.Controls.Add(Me.vfid)
        Me.Controls.Add(Me.btnaproba)
        Me.Controls.Add(Me.fid)
        Me.Controls.Add(Me.pgr)
        Me.Controls.Add(Me.btnaprobatoate)
        Me.Controls.Add(Me.chnum)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog24"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Aprobă facturi"
        CType(Me.vfid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fid As TextBox
    Friend WithEvents btnaprobatoate As Button
    Friend WithEvents pgr As ProgressBar
    Friend WithEvents vfid As PictureBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents chnum As CheckBox
    Friend WithEvents btnaproba As Button
End Class
