<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Dialog4
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog4))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.vconf_notafter = New System.Windows.Forms.PictureBox()
        Me.confexp = New System.Windows.Forms.Label()
        Me.conf_nume = New System.Windows.Forms.ComboBox()
        Me.conf_notafter = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.confbutton = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.conf_data = New System.Windows.Forms.TextBox()
        Me.delconf = New System.Windows.Forms.Button()
        Me.setdoc = New System.Windows.Forms.Button()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.vfadresa = New System.Windows.Forms.PictureBox()
        Me.vflocalitate = New System.Windows.Forms.PictureBox()
        Me.vfjudet = New System.Windows.Forms.PictureBox()
        Me.vfnume = New System.Windows.Forms.PictureBox()
        Me.vfcif = New System.Windows.Forms.PictureBox()
        Me.fadresa = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.flocalitate = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.fjudet = New System.Windows.Forms.ComboBox()
        Me.fnume = New System.Windows.Forms.TextBox()
        Me.fcif = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.f150button = New System.Windows.Forms.Button()
        Me.loading = New System.Windows.Forms.PictureBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.vrcnp = New System.Windows.Forms.PictureBox()
        Me.vremitent = New System.Windows.Forms.PictureBox()
        Me.vrnr = New System.Windows.Forms.PictureBox()
        Me.vrseria = New System.Windows.Forms.PictureBox()
        Me.vrdomiciliu = New System.Windows.Forms.PictureBox()
        Me.vffunctie = New System.Windows.Forms.PictureBox()
        Me.vfreprezentant = New System.Windows.Forms.PictureBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.rcnp = New System.Windows.Forms.TextBox()
        Me.rdata = New System.Windows.Forms.DateTimePicker()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.remitent = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.rdomiciliu = New System.Windows.Forms.TextBox()
        Me.rnr = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rseria = New System.Windows.Forms.TextBox()
        Me.ract = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ffunctie = New System.Windows.Forms.TextBox()
        Me.freprezentant = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.fmycf = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.vfemitent = New System.Windows.Forms.PictureBox()
        Me.vfnr = New System.Windows.Forms.PictureBox()
        Me.vfseria = New System.Windows.Forms.PictureBox()
        Me.vfdomiciliu = New System.Windows.Forms.PictureBox()
        Me.regdata = New System.Windows.Forms.DateTimePicker()
        Me.regnr = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.bimputernicire = New System.Windows.Forms.Button()
        Me.cspv = New System.Windows.Forms.CheckBox()
        Me.cdepunere = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.fcnp = New System.Windows.Forms.TextBox()
        Me.fdata = New System.Windows.Forms.DateTimePicker()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.femitent = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.fnr = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.fseria = New System.Windows.Forms.TextBox()
        Me.fact = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.fdomiciliu = New System.Windows.Forms.TextBox()
        Me.fimputernicit = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.vconf_notafter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.vfadresa, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vflocalitate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfjudet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfcif, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.vrcnp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vremitent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vrnr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vrseria, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vrdomiciliu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vffunctie, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfreprezentant, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.vfemitent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfnr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfseria, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.vfdomiciliu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.vconf_notafter)
        Me.GroupBox1.Controls.Add(Me.confexp)
        Me.GroupBox1.Controls.Add(Me.conf_nume)
        Me.GroupBox1.Controls.Add(Me.conf_notafter)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.confbutton)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.conf_data)
        Me.GroupBox1.Controls.Add(Me.delconf)
        Me.GroupBox1.Controls.Add(Me.setdoc)
        Me.GroupBox1.Controls.Add(Me.Label31)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(614, 76)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Document de confirmare"
        '
        'vconf_notafter
        '
        Me.vconf_notafter.Image = My.Resources.Resources.at
        Me.vconf_notafter.Location = New System.Drawing.Point(592, 39)
        Me.vconf_notafter.Name = "vconf_notafter"
        Me.vconf_notafter.Size = New System.Drawing.Size(16, 16)
        Me.vconf_notafter.TabIndex = 173
        Me.vconf_notafter.TabStop = False
        Me.vconf_notafter.Tag = "Trebuie să fie valabil la data curentă"
        Me.vconf_notafter.Visible = False
        '
        'confexp
        '
        Me.confexp.AutoSize = True
        Me.confexp.ForeColor = System.Drawing.Color.Red
        Me.confexp.Location = New System.Drawing.Point(316, 56)
        Me.confexp.Name = "confexp"
        Me.confexp.Size = New System.Drawing.Size(274, 13)
        Me.confexp.TabIndex = 19
        Me.confexp.Text = "Trebuie să obțineți un nou document de confirmare PDF!"
        Me.confexp.Visible = False
        '
        'conf_nume
        '
        Me.conf_nume.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.conf_nume.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.conf_nume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.conf_nume.DropDownWidth = 400
        Me.conf_nume.FormattingEnabled = True
        Me.conf_nume.Location = New System.Drawing.Point(75, 18)
        Me.conf_nume.Name = "conf_nume"
        Me.conf_nume.Size = New System.Drawing.Size(200, 21)
        Me.conf_nume.TabIndex = 1
        '
        'conf_notafter
        '
        Me.conf_notafter.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.conf_notafter.Location = New System.Drawing.Point(458, 36)
        Me.conf_notafter.Name = "conf_notafter"
        Me.conf_notafter.ReadOnly = True
        Me.conf_notafter.Size = New System.Drawing.Size(131, 20)
        Me.conf_notafter.TabIndex = 17
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(316, 39)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(127, 13)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Document valabil până la"
        '
        'confbutton
        '
        Me.confbutton.Location = New System.Drawing.Point(75, 45)
        Me.confbutton.Name = "confbutton"
        Me.confbutton.Size = New System.Drawing.Size(67, 22)
        Me.confbutton.TabIndex = 3
        Me.confbutton.Text = "Exportă"
        Me.confbutton.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(316, 18)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(104, 13)
        Me.Label11.TabIndex = 16
        Me.Label11.Text = "Document semnat la"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(2, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Titular"
        '
        'conf_data
        '
        Me.conf_data.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.conf_data.Location = New System.Drawing.Point(458, 15)
        Me.conf_data.Name = "conf_data"
        Me.conf_data.ReadOnly = True
        Me.conf_data.Size = New System.Drawing.Size(131, 20)
        Me.conf_data.TabIndex = 2
        '
        'delconf
        '
        Me.delconf.Location = New System.Drawing.Point(207, 45)
        Me.delconf.Name = "delconf"
        Me.delconf.Size = New System.Drawing.Size(67, 22)
        Me.delconf.TabIndex = 5
        Me.delconf.Text = "Șterge"
        Me.delconf.UseVisualStyleBackColor = True
        '
        'setdoc
        '
        Me.setdoc.Location = New System.Drawing.Point(141, 45)
        Me.setdoc.Name = "setdoc"
        Me.setdoc.Size = New System.Drawing.Size(67, 22)
        Me.setdoc.TabIndex = 4
        Me.setdoc.Text = "Înlocuiește"
        Me.setdoc.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(2, 50)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(58, 13)
        Me.Label31.TabIndex = 174
        Me.Label31.Text = "Fișier PDF:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.vfadresa)
        Me.GroupBox2.Controls.Add(Me.vflocalitate)
        Me.GroupBox2.Controls.Add(Me.vfjudet)
        Me.GroupBox2.Controls.Add(Me.vfnume)
        Me.GroupBox2.Controls.Add(Me.vfcif)
        Me.GroupBox2.Controls.Add(Me.fadresa)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.flocalitate)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.fjudet)
        Me.GroupBox2.Controls.Add(Me.fnume)
        Me.GroupBox2.Controls.Add(Me.fcif)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 94)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(300, 130)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Date identificare"
        '
        'vfadresa
        '
        Me.vfadresa.Image = My.Resources.Resources.at
        Me.vfadresa.Location = New System.Drawing.Point(277, 104)
        Me.vfadresa.Name = "vfadresa"
        Me.vfadresa.Size = New System.Drawing.Size(16, 16)
        Me.vfadresa.TabIndex = 170
        Me.vfadresa.TabStop = False
        Me.vfadresa.Tag = "Minim 4 caractere A-Z 0-9 - . , /"
        Me.vfadresa.Visible = False
        '
        'vflocalitate
        '
        Me.vflocalitate.Image = My.Resources.Resources.at
        Me.vflocalitate.Location = New System.Drawing.Point(277, 83)
        Me.vflocalitate.Name = "vflocalitate"
        Me.vflocalitate.Size = New System.Drawing.Size(16, 16)
        Me.vflocalitate.TabIndex = 169
        Me.vflocalitate.TabStop = False
        Me.vflocalitate.Tag = "Minim 2 caractere A-Z 0-9 - . sau Sector 1-6"
        Me.vflocalitate.Visible = False
        '
        'vfjudet
        '
        Me.vfjudet.Image = My.Resources.Resources.at
        Me.vfjudet.Location = New System.Drawing.Point(277, 62)
        Me.vfjudet.Name = "vfjudet"
        Me.vfjudet.Size = New System.Drawing.Size(16, 16)
        Me.vfjudet.TabIndex = 168
        Me.vfjudet.TabStop = False
        Me.vfjudet.Tag = "Selecție obligatorie"
        Me.vfjudet.Visible = False
        '
        'vfnume
        '
        Me.vfnume.Image = My.Resources.Resources.at
        Me.vfnume.Location = New System.Drawing.Point(277, 41)
        Me.vfnume.Name = "vfnume"
        Me.vfnume.Size = New System.Drawing.Size(16, 16)
        Me.vfnume.TabIndex = 161
        Me.vfnume.TabStop = False
        Me.vfnume.Tag = "Minim 4 caractere"
        Me.vfnume.Visible = False
        '
        'vfcif
        '
        Me.vfcif.Image = My.Resources.Resources.at
        Me.vfcif.Location = New System.Drawing.Point(277, 20)
        Me.vfcif.Name = "vfcif"
        Me.vfcif.Size = New System.Drawing.Size(16, 16)
        Me.vfcif.TabIndex = 160
        Me.vfcif.TabStop = False
        Me.vfcif.Tag = "Cod de identificare fiscală sau Cod Numeric Personal"
        Me.vfcif.Visible = False
        '
        'fadresa
        '
        Me.fadresa.Location = New System.Drawing.Point(75, 102)
        Me.fadresa.Name = "fadresa"
        Me.fadresa.Size = New System.Drawing.Size(200, 20)
        Me.fadresa.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 105)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(46, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Adresă"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label5.Location = New System.Drawing.Point(4, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(63, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Localitate"
        '
        'flocalitate
        '
        Me.flocalitate.Location = New System.Drawing.Point(75, 81)
        Me.flocalitate.Name = "flocalitate"
        Me.flocalitate.Size = New System.Drawing.Size(200, 20)
        Me.flocalitate.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Nume"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "CIF/CNP"
        '
        'fjudet
        '
        Me.fjudet.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.fjudet.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.fjudet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fjudet.FormattingEnabled = True
        Me.fjudet.Items.AddRange(New Object() {"", "Alba", "Arad", "Arges", "Bacau", "Bihor", "Bistrita-Nasaud", "Botosani", "Brasov", "Braila", "Bucuresti", "Buzau", "Caras-Severin", "Calarasi", "Cluj", "Constanta", "Covasna", "Dambovita", "Dolj", "Galati", "Giurgiu", "Gorj", "Harghita", "Hunedoara", "Iasi", "Ialomita", "Ilfov", "Maramures", "Mehedinti", "Mures", "Neamt", "Olt", "Prahova", "Satu Mare", "Salaj", "Sibiu", "Suceava", "Teleorman", "Timis", "Tulcea", "Valcea", "Vaslui", "Vrancea"})
        Me.fjudet.Location = New System.Drawing.Point(75, 59)
        Me.fjudet.Name = "fjudet"
        Me.fjudet.Size = New System.Drawing.Size(200, 21)
        Me.fjudet.TabIndex = 3
        '
        'fnume
        '
        Me.fnume.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnume.Location = New System.Drawing.Point(75, 38)
        Me.fnume.Name = "fnume"
        Me.fnume.Size = New System.Drawing.Size(200, 20)
        Me.fnume.TabIndex = 2
        '
        'fcif
        '
        Me.fcif.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fcif.Location = New System.Drawing.Point(75, 17)
        Me.fcif.Name = "fcif"
        Me.fcif.Size = New System.Drawing.Size(200, 20)
        Me.fcif.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, 63)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Județ"
        '
        'f150button
        '
        Me.f150button.Location = New System.Drawing.Point(75, 3)
        Me.f150button.Name = "f150button"
        Me.f150button.Size = New System.Drawing.Size(80, 23)
        Me.f150button.TabIndex = 1
        Me.f150button.Text = "F150"
        Me.f150button.UseVisualStyleBackColor = True
        '
        'loading
        '
        Me.loading.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.loading.Image = CType(resources.GetObject("loading.Image"), System.Drawing.Image)
        Me.loading.Location = New System.Drawing.Point(604, 436)
        Me.loading.Name = "loading"
        Me.loading.Size = New System.Drawing.Size(16, 16)
        Me.loading.TabIndex = 2
        Me.loading.TabStop = False
        Me.loading.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.vrcnp)
        Me.GroupBox3.Controls.Add(Me.vremitent)
        Me.GroupBox3.Controls.Add(Me.vrnr)
        Me.GroupBox3.Controls.Add(Me.vrseria)
        Me.GroupBox3.Controls.Add(Me.vrdomiciliu)
        Me.GroupBox3.Controls.Add(Me.vffunctie)
        Me.GroupBox3.Controls.Add(Me.vfreprezentant)
        Me.GroupBox3.Controls.Add(Me.Label26)
        Me.GroupBox3.Controls.Add(Me.rcnp)
        Me.GroupBox3.Controls.Add(Me.rdata)
        Me.GroupBox3.Controls.Add(Me.Label27)
        Me.GroupBox3.Controls.Add(Me.remitent)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Controls.Add(Me.rdomiciliu)
        Me.GroupBox3.Controls.Add(Me.rnr)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.rseria)
        Me.GroupBox3.Controls.Add(Me.ract)
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Controls.Add(Me.Label24)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.ffunctie)
        Me.GroupBox3.Controls.Add(Me.freprezentant)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 230)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(300, 193)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Reprezentant legal al firmei"
        '
        'vrcnp
        '
        Me.vrcnp.Image = My.Resources.Resources.at
        Me.vrcnp.Location = New System.Drawing.Point(178, 170)
        Me.vrcnp.Name = "vrcnp"
        Me.vrcnp.Size = New System.Drawing.Size(16, 16)
        Me.vrcnp.TabIndex = 175
        Me.vrcnp.TabStop = False
        Me.vrcnp.Tag = "Cod Numeric Personal"
        Me.vrcnp.Visible = False
        '
        'vremitent
        '
        Me.vremitent.Image = My.Resources.Resources.at
        Me.vremitent.Location = New System.Drawing.Point(277, 128)
        Me.vremitent.Name = "vremitent"
        Me.vremitent.Size = New System.Drawing.Size(16, 16)
        Me.vremitent.TabIndex = 174
        Me.vremitent.TabStop = False
        Me.vremitent.Tag = "Minim 2 caractere A-Z 0-9 - ."
        Me.vremitent.Visible = False
        '
        'vrnr
        '
        Me.vrnr.Image = My.Resources.Resources.at
        Me.vrnr.Location = New System.Drawing.Point(176, 107)
        Me.vrnr.Name = "vrnr"
        Me.vrnr.Size = New System.Drawing.Size(16, 16)
        Me.vrnr.TabIndex = 173
        Me.vrnr.TabStop = False
        Me.vrnr.Tag = "Caractere 0-9"
        Me.vrnr.Visible = False
        '
        'vrseria
        '
        Me.vrseria.Image = My.Resources.Resources.at
        Me.vrseria.Location = New System.Drawing.Point(106, 107)
        Me.vrseria.Name = "vrseria"
        Me.vrseria.Size = New System.Drawing.Size(16, 16)
        Me.vrseria.TabIndex = 172
        Me.vrseria.TabStop = False
        Me.vrseria.Tag = "Caractere A-Z"
        Me.vrseria.Visible = False
        '
        'vrdomiciliu
        '
        Me.vrdomiciliu.Image = My.Resources.Resources.at
        Me.vrdomiciliu.Location = New System.Drawing.Point(277, 64)
        Me.vrdomiciliu.Name = "vrdomiciliu"
        Me.vrdomiciliu.Size = New System.Drawing.Size(16, 16)
        Me.vrdomiciliu.TabIndex = 171
        Me.vrdomiciliu.TabStop = False
        Me.vrdomiciliu.Tag = "Minim 4 caractere A-Z 0-9 - . , /"
        Me.vrdomiciliu.Visible = False
        '
        'vffunctie
        '
        Me.vffunctie.Image = My.Resources.Resources.at
        Me.vffunctie.Location = New System.Drawing.Point(277, 43)
        Me.vffunctie.Name = "vffunctie"
        Me.vffunctie.Size = New System.Drawing.Size(16, 16)
        Me.vffunctie.TabIndex = 167
        Me.vffunctie.TabStop = False
        Me.vffunctie.Tag = "Minim 6 caractere A-Z 0-9 -"
        Me.vffunctie.Visible = False
        '
        'vfreprezentant
        '
        Me.vfreprezentant.Image = My.Resources.Resources.at
        Me.vfreprezentant.Location = New System.Drawing.Point(277, 22)
        Me.vfreprezentant.Name = "vfreprezentant"
        Me.vfreprezentant.Size = New System.Drawing.Size(16, 16)
        Me.vfreprezentant.TabIndex = 166
        Me.vfreprezentant.TabStop = False
        Me.vfreprezentant.Tag = "Minim 6 caractere A-Z 0-9 -"
        Me.vfreprezentant.Visible = False
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(4, 170)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(29, 13)
        Me.Label26.TabIndex = 34
        Me.Label26.Text = "CNP"
        '
        'rcnp
        '
        Me.rcnp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.rcnp.Location = New System.Drawing.Point(75, 167)
        Me.rcnp.Name = "rcnp"
        Me.rcnp.Size = New System.Drawing.Size(100, 20)
        Me.rcnp.TabIndex = 9
        '
        'rdata
        '
        Me.rdata.CustomFormat = "dd.MM.yyyy"
        Me.rdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.rdata.Location = New System.Drawing.Point(75, 146)
        Me.rdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.rdata.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.rdata.Name = "rdata"
        Me.rdata.Size = New System.Drawing.Size(100, 20)
        Me.rdata.TabIndex = 8
        Me.rdata.Value = New Date(2019, 1, 1, 0, 0, 0, 0)
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(4, 149)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(65, 13)
        Me.Label27.TabIndex = 33
        Me.Label27.Text = "Data emiterii"
        '
        'remitent
        '
        Me.remitent.Location = New System.Drawing.Point(75, 125)
        Me.remitent.Name = "remitent"
        Me.remitent.Size = New System.Drawing.Size(200, 20)
        Me.remitent.TabIndex = 7
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(4, 128)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(44, 13)
        Me.Label28.TabIndex = 32
        Me.Label28.Text = "Emis de"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(4, 64)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(49, 13)
        Me.Label25.TabIndex = 28
        Me.Label25.Text = "Domiciliu"
        '
        'rdomiciliu
        '
        Me.rdomiciliu.Location = New System.Drawing.Point(75, 61)
        Me.rdomiciliu.Name = "rdomiciliu"
        Me.rdomiciliu.Size = New System.Drawing.Size(200, 20)
        Me.rdomiciliu.TabIndex = 3
        '
        'rnr
        '
        Me.rnr.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.rnr.Location = New System.Drawing.Point(124, 104)
        Me.rnr.Name = "rnr"
        Me.rnr.Size = New System.Drawing.Size(50, 20)
        Me.rnr.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(105, 107)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "nr"
        '
        'rseria
        '
        Me.rseria.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.rseria.Location = New System.Drawing.Point(75, 104)
        Me.rseria.Name = "rseria"
        Me.rseria.Size = New System.Drawing.Size(30, 20)
        Me.rseria.TabIndex = 5
        '
        'ract
        '
        Me.ract.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ract.DropDownWidth = 160
        Me.ract.FormattingEnabled = True
        Me.ract.Items.AddRange(New Object() {"Carte de identitate", "Buletin de identitate", "Carte de rezidență permanentă", "Permis de ședere temporară", "Certificat de înregistrare", "Pașaport", "Act de identitate nerezident"})
        Me.ract.Location = New System.Drawing.Point(75, 82)
        Me.ract.Name = "ract"
        Me.ract.Size = New System.Drawing.Size(199, 21)
        Me.ract.TabIndex = 4
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(4, 85)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(69, 13)
        Me.Label23.TabIndex = 25
        Me.Label23.Text = "Act identitate"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(49, 107)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(29, 13)
        Me.Label24.TabIndex = 24
        Me.Label24.Text = "seria"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label8.Location = New System.Drawing.Point(4, 43)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(49, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Funcție"
        '
        'ffunctie
        '
        Me.ffunctie.Location = New System.Drawing.Point(75, 40)
        Me.ffunctie.Name = "ffunctie"
        Me.ffunctie.Size = New System.Drawing.Size(200, 20)
        Me.ffunctie.TabIndex = 2
        '
        'freprezentant
        '
        Me.freprezentant.Location = New System.Drawing.Point(75, 19)
        Me.freprezentant.Name = "freprezentant"
        Me.freprezentant.Size = New System.Drawing.Size(200, 20)
        Me.freprezentant.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label9.Location = New System.Drawing.Point(4, 22)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 13)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Nume"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.fmycf)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.f150button)
        Me.Panel1.Location = New System.Drawing.Point(12, 429)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(314, 28)
        Me.Panel1.TabIndex = 4
        '
        'fmycf
        '
        Me.fmycf.AutoSize = True
        Me.fmycf.Checked = True
        Me.fmycf.CheckState = System.Windows.Forms.CheckState.Checked
        Me.fmycf.Location = New System.Drawing.Point(161, 7)
        Me.fmycf.Name = "fmycf"
        Me.fmycf.Size = New System.Drawing.Size(137, 17)
        Me.fmycf.TabIndex = 18
        Me.fmycf.Text = "Actualizează în „Firme"""
        Me.fmycf.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(38, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Obține"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.vfemitent)
        Me.GroupBox4.Controls.Add(Me.vfnr)
        Me.GroupBox4.Controls.Add(Me.vfseria)
        Me.GroupBox4.Controls.Add(Me.vfdomiciliu)
        Me.GroupBox4.Controls.Add(Me.regdata)
        Me.GroupBox4.Controls.Add(Me.regnr)
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Controls.Add(Me.bimputernicire)
        Me.GroupBox4.Controls.Add(Me.cspv)
        Me.GroupBox4.Controls.Add(Me.cdepunere)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.fcnp)
        Me.GroupBox4.Controls.Add(Me.fdata)
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.femitent)
        Me.GroupBox4.Controls.Add(Me.Label18)
        Me.GroupBox4.Controls.Add(Me.fnr)
        Me.GroupBox4.Controls.Add(Me.Label17)
        Me.GroupBox4.Controls.Add(Me.fseria)
        Me.GroupBox4.Controls.Add(Me.fact)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.fdomiciliu)
        Me.GroupBox4.Controls.Add(Me.fimputernicit)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.Label29)
        Me.GroupBox4.Controls.Add(Me.Label30)
        Me.GroupBox4.Location = New System.Drawing.Point(326, 94)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(300, 329)
        Me.GroupBox4.TabIndex = 15
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Împuternicit"
        '
        'vfemitent
        '
        Me.vfemitent.Image = My.Resources.Resources.at
        Me.vfemitent.Location = New System.Drawing.Point(278, 105)
        Me.vfemitent.Name = "vfemitent"
        Me.vfemitent.Size = New System.Drawing.Size(16, 16)
        Me.vfemitent.TabIndex = 176
        Me.vfemitent.TabStop = False
        Me.vfemitent.Tag = "Minim 2 caractere A-Z 0-9 - ."
        Me.vfemitent.Visible = False
        '
        'vfnr
        '
        Me.vfnr.Image = My.Resources.Resources.at
        Me.vfnr.Location = New System.Drawing.Point(177, 85)
        Me.vfnr.Name = "vfnr"
        Me.vfnr.Size = New System.Drawing.Size(16, 16)
        Me.vfnr.TabIndex = 175
        Me.vfnr.TabStop = False
        Me.vfnr.Tag = "Caractere 0-9"
        Me.vfnr.Visible = False
        '
        'vfseria
        '
        Me.vfseria.Image = My.Resources.Resources.at
        Me.vfseria.Location = New System.Drawing.Point(107, 85)
        Me.vfseria.Name = "vfseria"
        Me.vfseria.Size = New System.Drawing.Size(16, 16)
        Me.vfseria.TabIndex = 174
        Me.vfseria.TabStop = False
        Me.vfseria.Tag = "Caractere A-Z"
        Me.vfseria.Visible = False
        '
        'vfdomiciliu
        '
        Me.vfdomiciliu.Image = My.Resources.Resources.at
        Me.vfdomiciliu.Location = New System.Drawing.Point(278, 42)
        Me.vfdomiciliu.Name = "vfdomiciliu"
        Me.vfdomiciliu.Size = New System.Drawing.Size(16, 16)
        Me.vfdomiciliu.TabIndex = 172
        Me.vfdomiciliu.TabStop = False
        Me.vfdomiciliu.Tag = "Minim 4 caractere A-Z 0-9 - . , /"
        Me.vfdomiciliu.Visible = False
        '
        'regdata
        '
        Me.regdata.CustomFormat = "dd.MM.yyyy"
        Me.regdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.regdata.Location = New System.Drawing.Point(144, 204)
        Me.regdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.regdata.MinDate = New Date(2022, 1, 1, 0, 0, 0, 0)
        Me.regdata.Name = "regdata"
        Me.regdata.Size = New System.Drawing.Size(100, 20)
        Me.regdata.TabIndex = 12
        Me.regdata.Value = New Date(2022, 1, 1, 0, 0, 0, 0)
        '
        'regnr
        '
        Me.regnr.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.regnr.Location = New System.Drawing.Point(75, 204)
        Me.regnr.Name = "regnr"
        Me.regnr.Size = New System.Drawing.Size(50, 20)
        Me.regnr.TabIndex = 11
        Me.regnr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(4, 235)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(38, 13)
        Me.Label22.TabIndex = 30
        Me.Label22.Text = "Obține"
        '
        'bimputernicire
        '
        Me.bimputernicire.Location = New System.Drawing.Point(75, 230)
        Me.bimputernicire.Name = "bimputernicire"
        Me.bimputernicire.Size = New System.Drawing.Size(80, 23)
        Me.bimputernicire.TabIndex = 13
        Me.bimputernicire.Text = "Împuternicire"
        Me.bimputernicire.UseVisualStyleBackColor = True
        '
        'cspv
        '
        Me.cspv.AutoSize = True
        Me.cspv.Checked = True
        Me.cspv.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cspv.Location = New System.Drawing.Point(75, 185)
        Me.cspv.Name = "cspv"
        Me.cspv.Size = New System.Drawing.Size(90, 17)
        Me.cspv.TabIndex = 10
        Me.cspv.Text = "acces la SPV"
        Me.cspv.UseVisualStyleBackColor = True
        '
        'cdepunere
        '
        Me.cdepunere.AutoSize = True
        Me.cdepunere.Checked = True
        Me.cdepunere.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cdepunere.Location = New System.Drawing.Point(75, 167)
        Me.cdepunere.Name = "cdepunere"
        Me.cdepunere.Size = New System.Drawing.Size(116, 17)
        Me.cdepunere.TabIndex = 9
        Me.cdepunere.Text = "depunere declarații"
        Me.cdepunere.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(4, 168)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(38, 13)
        Me.Label21.TabIndex = 27
        Me.Label21.Text = "Pentru"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(4, 148)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(29, 13)
        Me.Label20.TabIndex = 26
        Me.Label20.Text = "CNP"
        '
        'fcnp
        '
        Me.fcnp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fcnp.Location = New System.Drawing.Point(75, 145)
        Me.fcnp.Name = "fcnp"
        Me.fcnp.ReadOnly = True
        Me.fcnp.Size = New System.Drawing.Size(100, 20)
        Me.fcnp.TabIndex = 8
        '
        'fdata
        '
        Me.fdata.CustomFormat = "dd.MM.yyyy"
        Me.fdata.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.fdata.Location = New System.Drawing.Point(75, 124)
        Me.fdata.MaxDate = New Date(2117, 12, 31, 0, 0, 0, 0)
        Me.fdata.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.fdata.Name = "fdata"
        Me.fdata.Size = New System.Drawing.Size(100, 20)
        Me.fdata.TabIndex = 7
        Me.fdata.Value = New Date(2019, 1, 1, 0, 0, 0, 0)
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(4, 127)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(65, 13)
        Me.Label19.TabIndex = 24
        Me.Label19.Text = "Data emiterii"
        '
        'femitent
        '
        Me.femitent.Location = New System.Drawing.Point(75, 103)
        Me.femitent.Name = "femitent"
        Me.femitent.Size = New System.Drawing.Size(200, 20)
        Me.femitent.TabIndex = 6
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(4, 106)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(44, 13)
        Me.Label18.TabIndex = 22
        Me.Label18.Text = "Emis de"
        '
        'fnr
        '
        Me.fnr.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fnr.Location = New System.Drawing.Point(124, 82)
        Me.fnr.Name = "fnr"
        Me.fnr.Size = New System.Drawing.Size(50, 20)
        Me.fnr.TabIndex = 5
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(105, 85)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(16, 13)
        Me.Label17.TabIndex = 20
        Me.Label17.Text = "nr"
        '
        'fseria
        '
        Me.fseria.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fseria.Location = New System.Drawing.Point(75, 82)
        Me.fseria.Name = "fseria"
        Me.fseria.Size = New System.Drawing.Size(30, 20)
        Me.fseria.TabIndex = 4
        '
        'fact
        '
        Me.fact.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fact.DropDownWidth = 160
        Me.fact.FormattingEnabled = True
        Me.fact.Items.AddRange(New Object() {"Carte de identitate", "Buletin de identitate", "Carte de rezidență permanentă", "Permis de ședere temporară", "Certificat de înregistrare", "Pașaport", "Act de identitate nerezident"})
        Me.fact.Location = New System.Drawing.Point(75, 60)
        Me.fact.Name = "fact"
        Me.fact.Size = New System.Drawing.Size(200, 21)
        Me.fact.TabIndex = 3
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(4, 63)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(69, 13)
        Me.Label16.TabIndex = 18
        Me.Label16.Text = "Act identitate"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(49, 85)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(29, 13)
        Me.Label15.TabIndex = 16
        Me.Label15.Text = "seria"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(4, 42)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(49, 13)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "Domiciliu"
        '
        'fdomiciliu
        '
        Me.fdomiciliu.Location = New System.Drawing.Point(75, 39)
        Me.fdomiciliu.Name = "fdomiciliu"
        Me.fdomiciliu.Size = New System.Drawing.Size(200, 20)
        Me.fdomiciliu.TabIndex = 2
        '
        'fimputernicit
        '
        Me.fimputernicit.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.fimputernicit.Location = New System.Drawing.Point(75, 18)
        Me.fimputernicit.Name = "fimputernicit"
        Me.fimputernicit.ReadOnly = True
        Me.fimputernicit.Size = New System.Drawing.Size(200, 20)
        Me.fimputernicit.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(4, 21)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(75, 13)
        Me.Label14.TabIndex = 13
        Me.Label14.Text = "Nume complet"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(125, 207)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(21, 13)
        Me.Label29.TabIndex = 31
        Me.Label29.Text = "din"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(4, 207)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(74, 13)
        Me.Label30.TabIndex = 32
        Me.Label30.Text = "Nr înregistrare"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'Dialog4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(638, 461)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.loading)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog4"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "IxveBex - Înregistrare firmă / reprezentant la ANAF"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.vconf_notafter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.vfadresa, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vflocalitate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfjudet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfcif, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.loading, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.vrcnp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vremitent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vrnr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vrseria, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vrdomiciliu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vffunctie, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfreprezentant, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.vfemitent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfnr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfseria, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.vfdomiciliu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents setdoc As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents fcif As TextBox
    Friend WithEvents fnume As TextBox
    Friend WithEvents fjudet As ComboBox
    Friend WithEvents fadresa As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents flocalitate As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents f150button As Button
    Friend WithEvents loading As PictureBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents ffunctie As TextBox
    Friend WithEvents freprezentant As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label10 As Label
    Friend WithEvents delconf As Button
    Friend WithEvents confbutton As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents conf_data As TextBox
    Friend WithEvents conf_notafter As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents fmycf As CheckBox
    Friend WithEvents conf_nume As ComboBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Label18 As Label
    Friend WithEvents femitent As TextBox
    Friend WithEvents fnr As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents fseria As TextBox
    Friend WithEvents fact As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents fdomiciliu As TextBox
    Friend WithEvents fimputernicit As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents fcnp As TextBox
    Friend WithEvents fdata As DateTimePicker
    Friend WithEvents Label19 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents bimputernicire As Button
    Friend WithEvents cspv As CheckBox
    Friend WithEvents cdepunere As CheckBox
    Friend WithEvents Label21 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents rcnp As TextBox
    Friend WithEvents rdata As DateTimePicker
    Friend WithEvents Label27 As Label
    Friend WithEvents remitent As TextBox
    Friend WithEvents Label28 As Label
    Friend WithEvents Label25 As Label
    Friend WithEvents rdomiciliu As TextBox
    Friend WithEvents rnr As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents rseria As TextBox
    Friend WithEvents ract As ComboBox
    Friend WithEvents Label23 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents confexp As Label
    Friend WithEvents regdata As DateTimePicker
    Friend WithEvents regnr As TextBox
    Friend WithEvents Label29 As Label
    Friend WithEvents Label30 As Label
    Friend WithEvents vfcif As PictureBox
    Friend WithEvents vfnume As PictureBox
    Friend WithEvents vfjudet As PictureBox
    Friend WithEvents vflocalitate As PictureBox
    Friend WithEvents vfadresa As PictureBox
    Friend WithEvents vfreprezentant As PictureBox
    Friend WithEvents vffunctie As PictureBox
    Friend WithEvents vrdomiciliu As PictureBox
    Friend WithEvents vrseria As PictureBox
    Friend WithEvents vrnr As PictureBox
    Friend WithEvents vremitent As PictureBox
    Friend WithEvents vrcnp As PictureBox
    Friend WithEvents vfemitent As PictureBox
    Friend WithEvents vfnr As PictureBox
    Friend WithEvents vfseria As PictureBox
    Friend WithEvents vfdomiciliu As PictureBox
    Friend WithEvents vconf_notafter As PictureBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Label31 As Label
End Class
