<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog2))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.modificari = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.loading = New System.Windows.Forms.PictureBox()
        Me.btn_update = New System.Windows.Forms.Button()
        Me.vp_java = New System.Windows.Forms.PictureBox()
        Me.vp_adobe = New System.Windows.Forms.PictureBox()
        Me.vp_mongo = New System.Windows.Forms.PictureBox()
        Me.vp_belrilix = New System.Windows.Forms.PictureBox()
        Me.va_java = New System.Windows.Forms.Label()
        Me.va_adobe = New System.Windows.Forms.Label()
        Me.va_mongo = New System.Windows.Forms.Label()
        Me.va_belrilix = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tver = New System.Windows.Forms.Label()
        Me.btnclearduk = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vp_java, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vp_adobe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vp_mongo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vp_belrilix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(95, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Producător: Exemplu Soft"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel1.Location = New System.Drawing.Point(214, 15)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(67, 13)
        Me.LinkLabel1.TabIndex = 4
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.producator.example"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "BelriLix"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.logo_volt
        Me.PictureBox1.Location = New System.Drawing.Point(342, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(190, 120)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'modificari
        '
        Me.modificari.Location = New System.Drawing.Point(15, 186)
        Me.modificari.Multiline = True
        Me.modificari.Name = "modificari"
        Me.modificari.ReadOnly = True
        Me.modificari.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.modificari.Size = New System.Drawing.Size(517, 263)
        Me.modificari.TabIndex = 11
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnclearduk)
        Me.GroupBox1.Controls.Add(Me.loading)
        Me.GroupBox1.Controls.Add(Me.btn_update)
        Me.GroupBox1.Controls.Add(Me.vp_java)
        Me.GroupBox1.Controls.Add(Me.vp_adobe)
        Me.GroupBox1.Controls.Add(Me.vp_mongo)
        Me.GroupBox1.Controls.Add(Me.vp_belrilix)
        Me.GroupBox1.Controls.Add(Me.va_java)
        Me.GroupBox1.Controls.Add(Me.va_adobe)
        Me.GroupBox1.Controls.Add(Me.va_mongo)
        Me.GroupBox1.Controls.Add(Me.va_belrilix)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(321, 142)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        '
        'loading
        '
        Me.loading.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.loading.Image = CType(resources.GetObject("loading.Image"), System.Drawing.Image)
        Me.loading.Location = New System.Drawing.Point(250, 116)
        Me.loading.Name = "loading"
        Me.loading.Size = New System.Drawing.Size(16, 16)
        Me.loading.TabIndex = 179
        Me.loading.TabStop = False
        Me.loading.Visible = False
        '
        'btn_update
        '
        Me.btn_update.Location = New System.Drawing.Point(123, 113)
        Me.btn_update.Name = "btn_update"
        Me.btn_update.Size = New System.Drawing.Size(75, 23)
        Me.btn_update.TabIndex = 178
        Me.btn_update.Text = "Actualizează"
        Me.btn_update.UseVisualStyleBackColor = True
        '
        'vp_java
        '
        Me.vp_java.Location = New System.Drawing.Point(250, 88)
        Me.vp_java.Name = "vp_java"
        Me.vp_java.Size = New System.Drawing.Size(16, 16)
        Me.vp_java.TabIndex = 177
        Me.vp_java.TabStop = False
        '
        'vp_adobe
        '
        Me.vp_adobe.Location = New System.Drawing.Point(250, 68)
        Me.vp_adobe.Name = "vp_adobe"
        Me.vp_adobe.Size = New System.Drawing.Size(16, 16)
        Me.vp_adobe.TabIndex = 176
        Me.vp_adobe.TabStop = False
        '
        'vp_mongo
        '
        Me.vp_mongo.Location = New System.Drawing.Point(250, 48)
        Me.vp_mongo.Name = "vp_mongo"
        Me.vp_mongo.Size = New System.Drawing.Size(16, 16)
        Me.vp_mongo.TabIndex = 175
        Me.vp_mongo.TabStop = False
        '
        'vp_belrilix
        '
        Me.vp_belrilix.Location = New System.Drawing.Point(250, 13)
        Me.vp_belrilix.Name = "vp_belrilix"
        Me.vp_belrilix.Size = New System.Drawing.Size(16, 16)
        Me.vp_belrilix.TabIndex = 174
        Me.vp_belrilix.TabStop = False
        '
        'va_java
        '
        Me.va_java.AutoSize = True
        Me.va_java.Location = New System.Drawing.Point(170, 90)
        Me.va_java.Name = "va_java"
        Me.va_java.Size = New System.Drawing.Size(16, 13)
        Me.va_java.TabIndex = 173
        Me.va_java.Text = "..."
        '
        'va_adobe
        '
        Me.va_adobe.AutoSize = True
        Me.va_adobe.Location = New System.Drawing.Point(170, 70)
        Me.va_adobe.Name = "va_adobe"
        Me.va_adobe.Size = New System.Drawing.Size(16, 13)
        Me.va_adobe.TabIndex = 172
        Me.va_adobe.Text = "..."
        '
        'va_mongo
        '
        Me.va_mongo.AutoSize = True
        Me.va_mongo.Location = New System.Drawing.Point(170, 50)
        Me.va_mongo.Name = "va_mongo"
        Me.va_mongo.Size = New System.Drawing.Size(19, 13)
        Me.va_mongo.TabIndex = 171
        Me.va_mongo.Text = "...."
        '
        'va_belrilix
        '
        Me.va_belrilix.AutoSize = True
        Me.va_belrilix.Location = New System.Drawing.Point(170, 15)
        Me.va_belrilix.Name = "va_belrilix"
        Me.va_belrilix.Size = New System.Drawing.Size(16, 13)
        Me.va_belrilix.TabIndex = 169
        Me.va_belrilix.Text = "..."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 13)
        Me.Label5.TabIndex = 168
        Me.Label5.Text = "MongoDB Server"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 90)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(134, 13)
        Me.Label7.TabIndex = 167
        Me.Label7.Text = "Java Runtime Environment"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 13)
        Me.Label6.TabIndex = 166
        Me.Label6.Text = "Adobe Acrobat Reader"
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(7, 37)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(308, 2)
        Me.Label4.TabIndex = 165
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "BelriLix"
        '
        'tver
        '
        Me.tver.AutoSize = True
        Me.tver.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tver.Location = New System.Drawing.Point(54, 12)
        Me.tver.Name = "tver"
        Me.tver.Size = New System.Drawing.Size(27, 16)
        Me.tver.TabIndex = 13
        Me.tver.Text = "0.0"
        '
        'btnclearduk
        '
        Me.btnclearduk.Image = My.Resources.Resources.refresh
        Me.btnclearduk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnclearduk.Location = New System.Drawing.Point(7, 113)
        Me.btnclearduk.Name = "btnclearduk"
        Me.btnclearduk.Size = New System.Drawing.Size(100, 22)
        Me.btnclearduk.TabIndex = 180
        Me.btnclearduk.Text = "     DUKIntegrator"
        Me.btnclearduk.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnclearduk.UseVisualStyleBackColor = True
        '
        'Dialog2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(544, 461)
        Me.Controls.Add(Me.tver)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.modificari)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog2"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxveBex - Actualizări"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vp_java, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vp_adobe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vp_mongo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vp_belrilix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents modificari As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents va_belrilix As System.Windows.Forms.Label
    Friend WithEvents va_java As System.Windows.Forms.Label
    Friend WithEvents va_adobe As System.Windows.Forms.Label
    Friend WithEvents va_mongo As System.Windows.Forms.Label
    Friend WithEvents vp_java As System.Windows.Forms.PictureBox
    Friend WithEvents vp_adobe As System.Windows.Forms.PictureBox
    Friend WithEvents vp_mongo As System.Windows.Forms.PictureBox
    Friend WithEvents vp_belrilix As System.Windows.Forms.PictureBox
    Friend WithEvents btn_update As System.Windows.Forms.Button
    Friend WithEvents tver As Label
    Friend WithEvents loading As PictureBox
    Friend WithEvents btnclearduk As Button
End Class
