<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog16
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
        Me.staduk = New System.Windows.Forms.Label()
        Me.stasign = New System.Windows.Forms.Label()
        Me.formiban = New System.Windows.Forms.ComboBox()
        Me.formfi = New System.Windows.Forms.ComboBox()
        Me.formtip = New System.Windows.Forms.ComboBox()
        Me.formsave = New System.Windows.Forms.Button()
        Me.fluna = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.detalii = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'staduk
        '
        Me.staduk.AutoSize = True
        Me.staduk.ForeColor = System.Drawing.Color.Red
        Me.staduk.Location = New System.Drawing.Point(219, 150)
        Me.staduk.Name = "staduk"
        Me.staduk.Size = New System.Drawing.Size(16, 13)
        Me.staduk.TabIndex = 20
        Me.staduk.Text = "..."
        '
        'stasign
        '
        Me.stasign.AutoSize = True
        Me.stasign.Location = New System.Drawing.Point(219, 129)
        Me.stasign.Name = "stasign"
        Me.stasign.Size = New System.Drawing.Size(16, 13)
        Me.stasign.TabIndex = 19
        Me.stasign.Text = "..."
        '
        'formiban
        '
        Me.formiban.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.formiban.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.formiban.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.formiban.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.formiban.FormattingEnabled = True
        Me.formiban.ItemHeight = 13
        Me.formiban.Location = New System.Drawing.Point(75, 103)
        Me.formiban.Name = "formiban"
        Me.formiban.Size = New System.Drawing.Size(387, 21)
        Me.formiban.TabIndex = 15
        '
        'formfi
        '
        Me.formfi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.formfi.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.formfi.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.formfi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.formfi.FormattingEnabled = True
        Me.formfi.ItemHeight = 13
        Me.formfi.Location = New System.Drawing.Point(75, 81)
        Me.formfi.Name = "formfi"
        Me.formfi.Size = New System.Drawing.Size(387, 21)
        Me.formfi.TabIndex = 14
        '
        'formtip
        '
        Me.formtip.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.formtip.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.formtip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.formtip.FormattingEnabled = True
        Me.formtip.ItemHeight = 13
        Me.formtip.Location = New System.Drawing.Point(76, 12)
        Me.formtip.Name = "formtip"
        Me.formtip.Size = New System.Drawing.Size(70, 21)
        Me.formtip.TabIndex = 12
        '
        'formsave
        '
        Me.formsave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.formsave.Image = Global.ixvebex.My.Resources.Resources.pdf
        Me.formsave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.formsave.Location = New System.Drawing.Point(74, 124)
        Me.formsave.Name = "formsave"
        Me.formsave.Size = New System.Drawing.Size(142, 23)
        Me.formsave.TabIndex = 16
        Me.formsave.Text = "    Deschide"
        Me.formsave.UseVisualStyleBackColor = True
        '
        'fluna
        '
        Me.fluna.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.fluna.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.fluna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fluna.FormattingEnabled = True
        Me.fluna.ItemHeight = 13
        Me.fluna.Location = New System.Drawing.Point(147, 12)
        Me.fluna.Name = "fluna"
        Me.fluna.Size = New System.Drawing.Size(70, 21)
        Me.fluna.TabIndex = 13
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 84)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "Completează"
        Me.Label6.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Tip, perioadă"
        '
        'detalii
        '
        Me.detalii.Location = New System.Drawing.Point(77, 36)
        Me.detalii.Name = "detalii"
        Me.detalii.Size = New System.Drawing.Size(386, 42)
        Me.detalii.TabIndex = 21
        Me.detalii.Text = "..."
        '
        'Dialog16
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 171)
        Me.Controls.Add(Me.detalii)
        Me.Controls.Add(Me.staduk)
        Me.Controls.Add(Me.stasign)
        Me.Controls.Add(Me.formiban)
        Me.Controls.Add(Me.formfi)
        Me.Controls.Add(Me.formtip)
        Me.Controls.Add(Me.formsave)
        Me.Controls.Add(Me.fluna)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog16"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxveBex - Formulare PDF"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents staduk As System.Windows.Forms.Label
    Friend WithEvents stasign As System.Windows.Forms.Label
    Friend WithEvents formiban As System.Windows.Forms.ComboBox
    Friend WithEvents formfi As System.Windows.Forms.ComboBox
    Friend WithEvents formtip As System.Windows.Forms.ComboBox
    Friend WithEvents formsave As System.Windows.Forms.Button
    Friend WithEvents fluna As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents detalii As System.Windows.Forms.Label
End Class
