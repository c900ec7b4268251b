Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' The dialogs' jobs through their own handlers, with fields set as a user sets them: SPV
''' requests (Dialog11), an invoice composed (Dialog26), message templates and users kept in the
''' settings (Dialog5), a folder of PDFs imported (Dialog5), contracts exported and imported
''' (Dialog7). Message boxes and file dialogs are answered by a timer (Answers).
''' </summary>
Public Class DialogJobs
    Private Shared Function Cf(s As Setup, id As Long, firma As String) As proces.oCf
        Dim c As New proces.oCf With {._id = id, .firma = firma, .activa = True, .spv = True, .cert = "Token lipsă", .adresa = "Jud. Brasov, Brasov, Str. Lunga nr. 5", .tiptva = 1}
        s.pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(c)
        Return c
    End Function

    <Fact>
    Public Sub Dialog11AddsRequestsThatTheSpvJobSends()
        Using s As New Setup
            Dim c = Cf(s, 1590082, "Furnizorul Test SRL")
            Dim sp = s.pr.db.GetCollection(Of proces.oSp)("sp")
            For k = 1 To 2
                Using d As New Dialog11 With {.myCf = c}, a As New Answers(d)
                    d.Show()
                    Dim ftip As ComboBox = Fld(d, "ftip"), fan As ComboBox = Fld(d, "fan")
                    ftip.SelectedIndex = 1 ' Fișă rol, for a year
                    fan.SelectedItem = "2024"
                    Inv(d, "OK_Button_Click", Nothing, EventArgs.Empty)
                End Using
            Next
            ' The second OK finds the same request waiting and adds none.
            Dim r = sp.Find(FilterDefinition(Of proces.oSp).Empty).Single
            Assert.Equal("tip=Fisa%20Rol&cui=1590082&an=2024", r.solicitare)
            Assert.Equal(3, r.stare_tip)
            ' bgt_spvtransmite takes it; without the company's token it is put off for later.
            Worker(s.pr)
            Inv(s.pr, "bgt_spvtransmite")
            r = sp.Find(FilterDefinition(Of proces.oSp).Empty).Single
            Assert.StartsWith("Transmitere amânată (Inexistent", r.stare_text)
            Assert.True(r.time_start > Date.UtcNow)
        End Using
    End Sub

    <Fact>
    Public Sub Dialog26ComposesAnInvoiceThatExmlReads()
        Using s As New Setup
            Cf(s, 1590082, "Furnizorul Test SRL")
            Using d As New Dialog26, a As New Answers(d)
                d.Show()
                Dim ffirma As ComboBox = Fld(d, "ffirma")
                ffirma.SelectedIndex = 0
                CType(Fld(d, "fnr"), TextBox).Text = "FV-7"
                CType(Fld(d, "fcui_c"), TextBox).Text = "18547290"
                CType(Fld(d, "fnume_c"), TextBox).Text = "Clientul Exemplu SA"
                CType(Fld(d, "fjud_c"), ComboBox).SelectedItem = "B"
                CType(Fld(d, "floc_c"), TextBox).Text = "Sector 3"
                CType(Fld(d, "fstr_c"), TextBox).Text = "Bd. Unirii 1"
                Dim g As DataGridView = Fld(d, "DataGridView1")
                Dim i = g.Rows.Add()
                g.Rows(i).Cells("col_nume").Value = "Scaun ergonomic"
                g.Rows(i).Cells("col_cant").Value = "3"
                g.Rows(i).Cells("col_um").Value = CType(Fld(d, "col_um"), DataGridViewComboBoxColumn).Items(0)
                g.Rows(i).Cells("col_pret").Value = "700"
                g.Rows(i).Cells("col_tva").Value = "19%"
                Inv(d, "OK_Button_Click", Nothing, EventArgs.Empty)
                Assert.Empty(a.Seen)
            End Using
            Dim fa = s.pr.db.GetCollection(Of proces.oFa)("fa").Find(FilterDefinition(Of proces.oFa).Empty).Single
            Assert.Equal("FV-7", fa.fact_id)
            Assert.Equal(18547290L, fa.cui_c)
            Assert.Equal(2499D, fa.fact_sum)
            Dim pdf = Path.Combine(s.dir, "fv7.pdf")
            Dim e As New exml(fa.file_XML, s.pr.db)
            e.buildFacturaPDF(pdf)
            Dim text = PdfText(pdf)
            Assert.Contains("Furnizorul Test SRL", text)
            Assert.Contains("Clientul Exemplu SA", text)
            Assert.Contains("2.499,00", text)
        End Using
    End Sub
    ''' <summary>Opens Dialog5 as the settings menu does and waits for its database check.</summary>
    Friend Shared Function Settings5(a As Answers) As Dialog5
        Dim d As New Dialog5
        d.Show()
        Dim connrez As Control = Fld(d, "connrez")
        Assert.True(Pump(Function() connrez.Text.StartsWith("OK")), connrez.Text)
        Return d
    End Function

    ''' <summary>Closes Dialog5 answering Yes to "Salvează modificările?" (savecf).</summary>
    Friend Shared Sub Save5(d As Dialog5)
        d.Close()
        Assert.True(d.IsDisposed)
    End Sub

    Private Shared Sub SaveTemplate(d As Dialog5, nume As String, subject As String)
        CType(Fld(d, "htmnume"), ComboBox).Text = nume
        CType(Fld(d, "htmsubject"), TextBox).Text = subject
        Inv(d, "btnhtmsave_Click", Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub Dialog5KeepsTemplatesAndUsersInTheSettings()
        Using s As New Setup
            ' The settings document (sy _id 0) as start2 leaves it once the program is open.
            s.pr.set_load_db()
            Dim id As String
            Using a As New Answers
                ' A template added, edited, copied; the first one then deleted (Yes).
                Dim d = Settings5(a)
                a.Keep(d)
                Inv(d, "btnhtmadd_Click", Nothing, EventArgs.Empty)
                CType(Fld(d, "htmcat"), ComboBox).Text = "Email facturi"
                SetFld(d, "hmessage", "<p>Factura {TIP} de la {FURNIZOR}: {SUM} lei</p>")
                SaveTemplate(d, "Factura lunară", "Factura {FIRMA}")
                Dim htm As Dictionary(Of String, proces.oHtm) = Fld(d, "htm")
                id = htm.Keys.Single
                SetFld(d, "myClickId", id)
                Inv(d, "HtmModifica_Click", Nothing, EventArgs.Empty)
                SaveTemplate(d, "Factura lunară", "Factura nouă {FIRMA}")
                Inv(d, "HtmCopiaza_Click", Nothing, EventArgs.Empty)
                SaveTemplate(d, "Copie factură", "Copie {FIRMA}")
                Assert.Equal(2, htm.Count)
                ' A user added; another added and deleted.
                For Each u In {"ana", "dan"}
                    Inv(d, "btnadduser_Click", Nothing, EventArgs.Empty)
                    CType(Fld(d, "fuserid"), TextBox).Text = u
                    CType(Fld(d, "femailnume"), TextBox).Text = u.ToUpper
                    CType(Fld(d, "femail"), TextBox).Text = u & "@exemplu.ro"
                    Inv(d, "btnsaveuser_Click", Nothing, EventArgs.Empty)
                Next
                SetFld(d, "myClickId", "dan")
                Inv(d, "UserSterge_Click", Nothing, EventArgs.Empty)
                Save5(d)
                Assert.Empty(a.Seen)
            End Using
            Using a As New Answers
                Dim d = Settings5(a)
                a.Keep(d)
                Dim htm As Dictionary(Of String, proces.oHtm) = Fld(d, "htm")
                Assert.Equal(2, htm.Count)
                Assert.Equal("Factura nouă {FIRMA}", htm(id).subject)
                Assert.Equal("<p>Factura {TIP} de la {FURNIZOR}: {SUM} lei</p>", htm(id).message)
                Assert.Equal("Copie {FIRMA}", htm.Values.Single(Function(h) h.nume = "Copie factură").subject)
                SetFld(d, "myClickId", id)
                Inv(d, "HtmSterge_Click", Nothing, EventArgs.Empty)
                Dim usi As Dictionary(Of String, proces.oUser) = Fld(d, "usi")
                Assert.Equal({"ana"}, usi.Keys.ToArray)
                Assert.Equal("ana@exemplu.ro", usi("ana").email)
                Save5(d)
            End Using
            Dim sy = s.pr.db.GetCollection(Of proces.oSy)("sy").Find(FilterDefinition(Of proces.oSy).Empty).Single
            Assert.Equal({"Copie factură"}, sy.htmsg.Values.Select(Function(h) h.nume).ToArray)
        End Using
    End Sub
    <Fact>
    Public Sub Dialog7ExportsAndImportsContracts()
        Using s As New Setup
            Dim c = Cf(s, 1590082, "Furnizorul Test SRL")
            Dim ctrs = {New proces.oCtr With {.tip = "T", .cui_p = 18547290, .ctr = "C-12/2024", .ord = "PO-7", .des = "Mentenanță", .email = "facturi@exemplu.ro"},
                        New proces.oCtr With {.tip = "P", .ctr = "RO49TREZ1234", .des = "Chirie", .email = "contabil@exemplu.ro"}}
            c.ctrs.AddRange(ctrs)
            Dim xlsx = Path.Combine(s.dir, "contracte.xlsx")
            Using d As New Dialog7 With {.myCf = c}, a As New Answers(d) With {.File = xlsx}
                d.Show()
                Try
                    Inv(d, "btnCtrExport_Click", Nothing, EventArgs.Empty)
                Catch ex As System.ComponentModel.Win32Exception When ex.StackTrace.Contains("Process.Start")
                    ' Opening the saved workbook is refused by Mono here (see the README).
                End Try
                Assert.True(File.Exists(xlsx))
                c.ctrs.Clear()
                Inv(d, "btnCtrImport_Click", Nothing, EventArgs.Empty)
                Assert.Empty(a.Seen)
                Assert.Equal(ctrs.Select(Function(x) x.ToJson).ToArray, c.ctrs.Select(Function(x) x.ToJson).ToArray)
                Assert.Equal("2", CType(Fld(d, "fctr"), Control).Text)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' The company editor (Dialog7, as Form1 opens it on a company) saves on closing with
    ''' "Salvează modificările?" Yes (savefirma); an invalid field keeps it open, nothing written.
    ''' </summary>
    <Fact>
    Public Sub Dialog7SavesTheCompanyOnClosing()
        Using s As New Setup
            Dim col = s.pr.db.GetCollection(Of proces.oCf)("cf")
            Dim firma = Function() col.Find(Builders(Of proces.oCf).Filter.Eq("_id", 1590082L)).Single
            Using d As New Dialog7 With {.myCf = Cf(s, 1590082, "Furnizorul Test SRL")}, a As New Answers(d)
                d.Show()
                CType(Fld(d, "fnume"), Control).Text = "AB"
                d.Close()
                Assert.False(d.IsDisposed)
                Assert.Contains("Completați corect și complet formularul!", a.Seen.Single)
                Assert.Equal("Furnizorul Test SRL", firma().firma)
                CType(Fld(d, "fnume"), Control).Text = "Furnizorul Nou SRL"
                CType(Fld(d, "femail"), Control).Text = "office@furnizor.ro"
                d.Close()
                Assert.True(d.IsDisposed)
            End Using
            Assert.Equal("Furnizorul Nou SRL", firma().firma)
            Assert.Equal("office@furnizor.ro", firma().email)
        End Using
    End Sub
    ''' <summary>
    ''' Dialog7's fiscal vector shows an obligation's month by name: a quarterly D100 due in April.
    ''' </summary>
    <Fact>
    Public Sub Dialog7ShowsTheMonthOfAnObligation()
        Using s As New Setup
            Dim c = Cf(s, 1590082, "Furnizorul Test SRL")
            c.vector.Add(New proces.oVect With {.cat = 1, .obe = "100", .per = 3, .ter = 4})
            Using d As New Dialog7 With {.myCf = c}, a As New Answers(d)
                d.Show()
                Assert.Equal("aprilie", CType(Fld(d, "DataGridView1"), DataGridView).Rows(0).Cells("ter").Value)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' A contract edited in Dialog7 (Modifică) to the number of another contract of the company is
    ''' refused; the contract edited stays, with its activities.
    ''' </summary>
    <Fact>
    Public Sub Dialog7KeepsAContractRenamedToATakenNumber()
        Using s As New Setup
            Cf(s, 18547290, "Clientul Exemplu SA")
            Dim c = Cf(s, 1590082, "Furnizorul Test SRL")
            c.abos.Add("C-1", New proces.oAbo With {.furnizor = 18547290, .nume = "Mentenanță", .acts = New List(Of proces.oAct) From {New proces.oAct With {.nume = "Ore suport"}}})
            c.abos.Add("C-2", New proces.oAbo With {.furnizor = 18547290, .nume = "Chirie"})
            Using d As New Dialog7 With {.myCf = c}, a As New Answers(d)
                d.Show()
                SetFld(d, "myClickAb", New KeyValuePair(Of String, proces.oAbo)("C-1", c.abos("C-1")))
                Inv(d, "AbModifica_Click", Nothing, EventArgs.Empty)
                CType(Fld(d, "bcontract"), Control).Text = "C-2"
                Inv(d, "btnSavAb_Click", Nothing, EventArgs.Empty)
                Assert.Contains("Există deja un contract cu acest număr!", a.Seen.Single)
                Assert.Equal({"C-1", "C-2"}, c.abos.Keys.ToArray)
                Assert.Equal("Ore suport", c.abos("C-1").acts.Single.nume)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' An activity edited in Dialog7 (Modifică) and moved to another contract of the company is
    ''' saved once, under the contract chosen.
    ''' </summary>
    <Fact>
    Public Sub Dialog7MovesAnEditedActivityToTheContractChosen()
        Using s As New Setup
            Cf(s, 18547290, "Clientul Exemplu SA")
            Dim c = Cf(s, 1590082, "Furnizorul Test SRL")
            Dim act As New proces.oAct With {.nume = "Ore suport", .val = 100}
            c.abos.Add("C-1", New proces.oAbo With {.furnizor = 18547290, .nume = "Mentenanță", .acts = New List(Of proces.oAct) From {act}})
            c.abos.Add("C-2", New proces.oAbo With {.furnizor = 18547290, .nume = "Chirie"})
            Using d As New Dialog7 With {.myCf = c}, a As New Answers(d)
                d.Show()
                SetFld(d, "myClickAb", New KeyValuePair(Of String, proces.oAbo)("C-1", c.abos("C-1")))
                SetFld(d, "myClickAc", act)
                Inv(d, "AcModifica_Click", Nothing, EventArgs.Empty)
                CType(Fld(d, "ccontract"), ComboBox).SelectedItem = "Chirie · C-2"
                Inv(d, "btnSavAc_Click", Nothing, EventArgs.Empty)
                Assert.Empty(a.Seen)
                Assert.Empty(c.abos("C-1").acts)
                Assert.Equal("Ore suport", c.abos("C-2").acts.Single.nume)
            End Using
        End Using
    End Sub
    <Fact>
    Public Sub Dialog5ImportsTheSpvMessagesOfAFolder()
        Using s As New Setup
            Cf(s, 1590082, "Furnizorul Test SRL")
            Dim dir = Path.Combine(s.dir, "import", "2025")
            Directory.CreateDirectory(dir)
            For Each m In {New With {.id = 5001L, .zi = "10.03.2025"}, New With {.id = 5002L, .zi = "14.04.2025"}}
                MakePdf(Path.Combine(dir, "mesaj" & m.id & ".pdf"), "Mesaj SPV " & m.id)
                File.WriteAllText(Path.Combine(dir, "mesaj" & m.id & ".spv"), "{""id"":""" & m.id & """,""data_creare"":""" & m.zi & " 10:00"",""cif"":""1590082"",""detalii"":""Notificare " & m.id & """,""tip"":""MESAJ""}")
            Next
            ' The same message a second time is not imported again.
            File.Copy(Path.Combine(dir, "mesaj5001.pdf"), Path.Combine(s.dir, "import", "copie.pdf"))
            File.Copy(Path.Combine(dir, "mesaj5001.spv"), Path.Combine(s.dir, "import", "copie.spv"))
            Using d As New Dialog5
                SetFld(d, "bgw", New BackgroundWorker With {.WorkerReportsProgress = True})
                Dim e As New DoWorkEventArgs(New Object() {s.pr, New proces.oSy With {.ie_folder = Path.Combine(s.dir, "import"), .ie_tip = 2, .ie_luna_start = "", .ie_luna_stop = "2025.03"}})
                Inv(d, "importPDF_bw", Nothing, e)
                Assert.Equal("", e.Result)
            End Using
            Dim sp = s.pr.db.GetCollection(Of proces.oSp)("sp").Find(FilterDefinition(Of proces.oSp).Empty).Single
            Assert.Equal(5001L, sp.anafId)
            Assert.Equal("Furnizorul Test SRL", sp.firma)
            Assert.Equal("Notificare 5001", sp.detalii)
            Dim back = New GridFSBucket(s.pr.db).DownloadAsBytes(sp.file_PDF)
            Assert.True(back.SequenceEqual(File.ReadAllBytes(Path.Combine(dir, "mesaj5001.pdf"))))
        End Using
    End Sub
    ''' <summary>
    ''' Dialog5's check of a local server that does not answer asks the service manager (sc) about
    ''' the service; where that cannot start, the check ends in the red failure text with the
    ''' verify button back.
    ''' </summary>
    <Fact>
    Public Sub Dialog5ReportsALocalServerThatDoesNotAnswer()
        Using s As New Setup, a As New Answers
            Dim d = Settings5(a)
            a.Keep(d)
            CType(Fld(d, "connstring"), Control).Text = "mongodb://localhost:1/belrilix"
            Inv(d, "dbconn")
            Assert.True(Pump(Function() CType(Fld(d, "btnconnverify"), Control).Enabled))
            Assert.Equal(Drawing.Color.Red, CType(Fld(d, "connrez"), Control).ForeColor)
        End Using
    End Sub
    ''' <summary>
    ''' Dialog5's Backup dumps the database with mongodump into a dated folder of the one picked;
    ''' Restaurare, given that folder, reads it back with mongorestore into the database, here lost
    ''' meanwhile (the tools as getmongopath finds them, see mono-env).
    ''' </summary>
    <Fact>
    Public Sub Dialog5BacksUpAndRestoresTheDatabase()
        Using s As New Setup
            s.pr.set_load_db()
            Cf(s, 1590082, "Furnizorul Test SRL")
            Dim bak = Path.Combine(s.dir, "backup")
            Directory.CreateDirectory(bak)
            Using a As New Answers
                Dim d = Settings5(a)
                a.Keep(d)
                Dim connrez As Control = Fld(d, "connrez")
                a.Folder = bak
                Inv(d, "btndbbackup_Click", Nothing, EventArgs.Empty)
                Dim dump = Directory.GetDirectories(bak).Single
                Assert.True(Pump(Function() connrez.Text.StartsWith("OK")), connrez.Text)
                Dim u As New MongoUrl(s.url)
                Call New MongoClient(u).DropDatabase(u.DatabaseName)
                a.Folder = dump
                Inv(d, "btndbrestaurare_Click", Nothing, EventArgs.Empty)
                Assert.True(Pump(Function() connrez.Text.StartsWith("OK")), connrez.Text)
                Assert.Empty(a.Seen)
            End Using
            Assert.Equal("Furnizorul Test SRL", s.pr.db.GetCollection(Of proces.oCf)("cf").Find(FilterDefinition(Of proces.oCf).Empty).Single.firma)
        End Using
    End Sub

    ''' <summary>
    ''' Dialog5's backup folder (Locație) picked through the folder picker shows its free space
    ''' (kernel32's GetDiskFreeSpaceExA, stubs/kernel32) as df counts it; saved with a daily backup
    ''' kept 30 days, the reopened dialog finds the folder and both settings, and the worker's
    ''' backup writes into it.
    ''' </summary>
    <Fact>
    Public Sub Dialog5ShowsTheBackupFolderFreeSpaceAndKeepsIt()
        Using s As New Setup
            s.pr.set_load_db()
            Dim bak = Path.Combine(s.dir, "backup")
            Directory.CreateDirectory(bak)
            Using a As New Answers
                Dim d = Settings5(a)
                a.Keep(d)
                a.Folder = bak
                Inv(d, "folddump_Click", Nothing, EventArgs.Empty)
                Assert.Equal(bak, CType(Fld(d, "folddump"), Control).Text)
                Dim shown = CType(Fld(d, "freesp"), Control).Text
                Dim p = Process.Start(New ProcessStartInfo("df", "-B1 --output=avail """ & bak & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim o = p.StandardOutput.ReadToEnd() : p.WaitForExit()
                Dim gb = CLng(o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)(1).Trim) / 1073741824D
                Assert.EndsWith(" GB Liber", shown)
                ' Other processes write to the same disk meanwhile.
                Assert.InRange(Decimal.Parse(shown.Replace(" GB Liber", "")), gb - 0.1D, gb + 0.1D)
                CType(Fld(d, "perddump"), ComboBox).SelectedItem = "Zilnic"
                CType(Fld(d, "daysdump"), ComboBox).SelectedIndex = 3
                Save5(d)
                Assert.Empty(a.Seen)
            End Using
            Using a As New Answers
                Dim d = Settings5(a)
                a.Keep(d)
                Assert.Equal(bak, CType(Fld(d, "folddump"), Control).Text)
                Assert.EndsWith(" GB Liber", CType(Fld(d, "freesp"), Control).Text)
                Assert.Equal("Zilnic", CType(Fld(d, "perddump"), ComboBox).SelectedItem)
                Assert.Equal(3, CType(Fld(d, "daysdump"), ComboBox).SelectedIndex)
                Save5(d)
            End Using
            Dim sy = s.pr.db.GetCollection(Of proces.oSy)("sy").Find(FilterDefinition(Of proces.oSy).Empty).Single
            Assert.Equal(bak, sy.folddump)
            Assert.Equal(30, sy.daysdump)
            ' The worker's backup (mongodump) then writes into a dated folder of it.
            s.pr.set_load_db()
            Worker(s.pr)
            Inv(s.pr, "bgt_backup")
            Assert.NotEmpty(Directory.GetFiles(Directory.GetDirectories(bak).Single, "*", SearchOption.AllDirectories))
        End Using
    End Sub

    ''' <summary>
    ''' The search history of the sent-mail list (Dialog17) keeps 15 searches: a new one takes the
    ''' place of the oldest.
    ''' </summary>
    <Fact>
    Public Sub SearchHistoryDropsTheOldest()
        Using s As New Setup
            Dim tx = s.pr.db.GetCollection(Of proces.oTx)("tx")
            For i = 1 To 15
                tx.InsertOne(New proces.oTx With {._id = ObjectId.GenerateNewId, .tip = "et", .text = "cautare " & i})
            Next
            Using d As New Dialog17
                d.Show()
                CType(Fld(d, "etfsearch"), Control).Text = "cautare noua"
                Inv(d, "etfss_Click", Fld(d, "etfss"), EventArgs.Empty)
            End Using
            Dim texts = tx.Find(FilterDefinition(Of proces.oTx).Empty).ToList.Select(Function(t) t.text).ToList
            Assert.Equal(15, texts.Count)
            Assert.DoesNotContain("cautare 1", texts)
            Assert.Contains("cautare 15", texts)
            Assert.Contains("cautare noua", texts)
        End Using
    End Sub

    ''' <summary>
    ''' Typing in the company list of the report dialog (Dialog13) scrolls to the first company
    ''' whose name starts with the typed text, not to a row whose check box reads "True".
    ''' </summary>
    <Fact>
    Public Sub TypeAheadFindsTheCompanyNotTheCheckBox()
        Using s As New Setup
            For i = 1 To 30
                Cf(s, 1000 + i, If(i <= 10, "Alfa ", If(i = 11, "Tudor ", "Zeta ")) & i.ToString("00"))
            Next
            Using d As New Dialog13 With {.tip = "R"}, a As New Answers(d)
                d.Show()
                Dim g As DataGridView = Fld(d, "DataGridView1")
                Inv(d, "Dialog_KeyUp", g, New KeyEventArgs(Keys.T))
                Assert.Equal("Tudor 11", g.Rows(g.FirstDisplayedScrollingRowIndex).Cells("firma").Value)
            End Using
        End Using
    End Sub
End Class

''' <summary>
''' Answers the program's modal windows while it waits on them: a file dialog gets File and its
''' Save/Open button, a folder picker Folder and OK, a question gets Yes, any other window (a
''' message) is closed. Seen keeps the messages' titles and texts.
''' </summary>
Friend Class Answers
    Implements IDisposable

    Private ReadOnly t As New System.Windows.Forms.Timer With {.Interval = 200}
    Private kept As Form()
    Public File As String = "", Folder As String = ""
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ParamArray keep As Form())
        kept = keep
        AddHandler t.Tick, AddressOf Tick
        t.Start()
    End Sub

    ''' <summary>Leaves f open too.</summary>
    Public Sub Keep(f As Form)
        kept = kept.Concat({f}).ToArray
    End Sub

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each frm In Application.OpenForms.Cast(Of Form)().ToList()
            If kept.Contains(frm) OrElse Not frm.Visible OrElse Not frm.Modal Then Continue For
            Dim buttons = All(frm).OfType(Of Button)().ToList
            Dim name = All(frm).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            Dim go = buttons.FirstOrDefault(Function(b) {"Save", "Open"}.Contains(b.Text.Replace("&", "")))
            Dim yes = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
            Dim tree = All(frm).OfType(Of TreeView).FirstOrDefault
            If name IsNot Nothing AndAlso go IsNot Nothing Then
                name.Text = File
                go.PerformClick()
            ElseIf tree IsNot Nothing AndAlso Folder <> "" Then ' Mono's folder picker
                CType(Fld(tree, "parentDialog"), FolderBrowserDialog).SelectedPath = Folder
                buttons.Single(Function(b) b.Text = "OK").PerformClick()
            ElseIf yes IsNot Nothing Then
                yes.PerformClick()
            Else
                Dim msg As Object = ""
                Try
                    msg = Fld(frm, "msgbox_text") ' Mono's MessageBoxForm draws its text itself
                Catch ex As MissingMemberException
                End Try
                Seen.Add(msg & " " & String.Join(" ", All(frm).Select(Function(c) c.Text)))
                frm.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        t.Dispose()
    End Sub
End Class
