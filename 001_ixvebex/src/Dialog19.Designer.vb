<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog19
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
        Me.fmesaj = New System.Windows.Forms.TextBox()
        Me.btnrasp = New System.Windows.Forms.Button()
        Me.ffact = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'fmesaj
        '
        Me.fmesaj.Location = New System.Drawing.Point(41, 32)
        Me.fmesaj.Name = "fmesaj"
        Me.fmesaj.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fmesaj.Size = New System.Drawing.Size(566, 20)
        Me.fmesaj.TabIndex = 119
        '
        'btnrasp
        '
        Me.btnrasp.Location = New System.Drawing.Point(607, 31)
        Me.btnrasp.Name = "btnrasp"
        Me.btnrasp.Size = New System.Drawing.Size(48, 22)
        Me.btnrasp.TabIndex = 120
        Me.btnrasp.Text = "Trimite"
        '
        'ffact
        '
        Me.ffact.AutoSize = True
        Me.ffact.Location = New System.Drawing.Point(6, 9)
        Me.ffact.Name = "ffact"
        Me.ffact.Size = New System.Drawing.Size(16, 13)
        Me.ffact.TabIndex = 122
        Me.ffact.Text = "..."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 123
        Me.Label1.Text = "Mesaj"
        '
        'Dialog19
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(664, 81)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ffact)
        Me.Controls.Add(Me.fmesaj)
        Me.Controls.Add(Me.btnrasp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog19"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Trimite obiecție la factură"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents fmesaj As TextBox
    Friend WithEvents btnrasp As Button
    Friend WithEvents ffact As Label
    Friend WithEvents Label1 As Label
End Class
