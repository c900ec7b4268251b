Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports Xunit

''' <summary>
''' The jobs that reach the maker's hosts, the National Bank's exchange rates, the Trade Register
''' and the SMS gateways, through their stand-ins (BELRILIX_TEST_HOSTS).
''' </summary>
Public Class ServerJobs
    ''' <summary>Runs a job routine of the worker (bg_belrilix) with a worker that reports progress.</summary>
    Private Shared Sub Job(pr As proces, name As String)
        If pr.bgt Is Nothing Then pr.bgt = New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}
        GetType(proces).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pr, Nothing)
    End Sub

    ''' <summary>
    ''' The update check that checkupdate starts (autoupdate; its completion runs updatedocs), until
    ''' updatedocs_ready. Without Form1's message loop the workers complete on pool threads: Mono
    ''' posts every WinForms completion to the thread that made its first control, so the contexts
    ''' are not installed meanwhile. A clock off by more than 350 s would end the test run
    ''' (autoupdate_ready ends the program).
    ''' </summary>
    Friend Shared Sub UpdateCheck(pr As proces)
        WindowsFormsSynchronizationContext.AutoInstall = False
        Try
            Dim t As New Thread(Sub() pr.autoupdate())
            t.Start() : t.Join()
            Dim till = Date.Now.AddSeconds(90)
            While pr.updbg AndAlso Date.Now < till
                Thread.Sleep(100)
            End While
        Finally
            WindowsFormsSynchronizationContext.AutoInstall = True
        End Try
        Assert.False(pr.updbg, "the update check did not finish")
    End Sub

    ''' <summary>
    ''' What a passed licence check leaves behind (checkupdate, start2): the test certificate
    ''' licensed and current.
    ''' </summary>
    Private Shared Sub Authorised()
        Dim c = TestCert.Cert()
        Dim t = GetType(proces)
        Dim certs As SortedDictionary(Of String, proces.oCert) = t.GetField("myCerts", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        certs(TestCert.Su) = New proces.oCert With {.sn = c.SerialNumber, .su = TestCert.Su, .ii = "Test Belrilix", .ex = c.NotAfter, .cert = c, .pk = True, .va = True, .ca = True}
        t.GetField("myCurrentCert", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, TestCert.Su)
    End Sub

    <Fact>
    Public Sub LicenceCheckRefusesEveryCertificate()
        Using s As New Setup
            Dim c = TestCert.InStore()
            Dim sta = "", stare = "", nume = "", err As Exception = Nothing
            ' initc shows Dialog3 modally; once shown, its state is read and "Mod Pasiv" closes it.
            Dim t As New Thread(Sub()
                                    Try
                                        Dim d = Form1.Dialog3
                                        AddHandler d.Shown, Sub()
                                                                sta = d.Controls.Find("sta", True)(0).Text
                                                                Dim g As DataGridView = d.Controls.Find("DataGridView1", True)(0)
                                                                For Each r As DataGridViewRow In g.Rows
                                                                    If r.Cells("ser").Value = c.SerialNumber Then stare = r.Cells("stare").Value : nume = r.Cells("nume").Value
                                                                Next
                                                                DirectCast(d.Controls.Find("btnmodpasiv", True)(0), Button).PerformClick()
                                                            End Sub
                                        s.pr.initc()
                                    Catch ex As Exception
                                        err = ex
                                    End Try
                                End Sub)
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            Assert.True(t.Join(60000), "Dialog3 stayed open")
            Assert.Null(err)
            Assert.Equal("Nu aveți licență pentru niciun certificat.", sta)
            Assert.Equal("Fără licență BelriLix", stare)
            Assert.Equal(TestCert.Su, nume) ' the column "Nume (Email)"
            Assert.Equal(2, s.pr.modpasiv)
        End Using
    End Sub

    ''' <summary>
    ''' An access code typed in the licence dialog (Dialog3; made on the PC that holds the token):
    ''' six digits go to the OAuth relay (oa_usecode), whose stand-in refuses; the refusal is shown,
    ''' nothing is stored and the certificates are not checked again. Other text is not sent.
    ''' </summary>
    <Fact>
    Public Sub AccessCodeRefusedByTheRelay()
        Using s As New Setup, a As New Answers
            Dim d3 = DefaultForm("Dialog3")
            d3.Show()
            Dim codsh = d3.Controls.Find("codsh", True)(0)
            codsh.Text = "12345"
            Assert.Empty(a.Seen)
            codsh.Text = " 123456"
            Assert.StartsWith("Codul de acces nu a fost acceptat: Forbidden: releul OAuth nu este disponibil", a.Seen.Single)
            Assert.Equal(" 123456", codsh.Text)
            Assert.Empty(s.pr.mySet.tokens)
            Assert.Equal(0L, s.pr.db.GetCollection(Of proces.oSy)("sy").CountDocuments(Builders(Of proces.oSy).Filter.Empty))
            Assert.Equal("", Fld(s.pr, "nextoperation"))
            d3.Hide()
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheckLoadsReferenceFiles()
        Using s As New Setup
            UpdateCheck(s.pr)
            ' The program goes on: the clock agrees with the server's and no newer build is offered.
            Assert.InRange(s.pr.myTimeAdjust, -350, 350)
            Assert.True(s.pr.ver_belrilix <= s.pr.myExeDate)
            Assert.Equal(60, s.pr.INTERVAL_SPV)
            Assert.Contains("contabilitate", s.pr.caen_cdb("6920"))
            Assert.StartsWith("Decont de taxă", s.pr.decl_cdb("D300"))
            Assert.Equal("Transport pe teritoriul național", s.pr.tran_tipop(30))
            Assert.Equal("Dizolvare", s.pr.onrc_cod("1"))
            Assert.Equal("Banca Transilvania", s.pr.swift_id("BTRLRO22"))
            Assert.Equal("Sector 3", s.pr.trez_id("703").nume)
            Assert.True(s.pr.trez_cdb.ContainsKey("5502XXXXXX"))
        End Using
    End Sub

    ''' <summary>
    ''' The update check in a fresh AppData installs the validator from the tax authority's catalogue
    ''' (updatedocs: DUKIntegrator.jar, its configuration, each type's libraries into dist) and
    ''' writes dist\config\versiuniCurente.txt, from which Dialog16 finds a D100 signable.
    ''' </summary>
    <Fact>
    Public Sub UpdateInstallsTheValidatorFromTheCatalogue()
        Using s As New Setup
            UpdateCheck(s.pr)
            Dim v = System.IO.File.ReadAllLines(s.pr.AppData & "dist\config\versiuniCurente.txt")
            Assert.Equal("1.0.0", v(0))
            Assert.Contains("D100;1;1", v)
            Assert.Contains("S1002;1;1", v)
            Using d As New Dialog16
                d.Show()
                Assert.Equal("D100", CType(Fld(d, "formtip"), ComboBox).Text)
                Assert.Equal("", CType(Fld(d, "staduk"), Label).Text)
                Assert.Equal("Poate fi semnată automat sau în Adobe Reader", CType(Fld(d, "stasign"), Label).Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EurSubscriptionInvoicedAtTheDaysRate()
        Using s As New Setup
            UpdateCheck(s.pr)
            Dim eur = s.pr.cursvalutar("EUR")
            Assert.True(eur > 1)
            Dim cf = s.pr.db.GetCollection(Of proces.oCf)("cf")
            cf.InsertOne(New proces.oCf With {._id = 1590082, .firma = "FURNIZOR TEST SRL", .adresa = "Bucuresti, Sector 1, Str. Exemplu, Nr. 1"})
            Dim client As New proces.oCf With {._id = 14399840, .firma = "CLIENT TEST SRL", .adresa = "Cluj, Cluj-Napoca, Str. Exemplu, Nr. 2"}
            client.abos.Add("C1", New proces.oAbo With {.furnizor = 1590082, .nume = "Abonament", .val = 100, .mon = "EUR", .zi = 1, .ult_luna = Date.Today.AddMonths(-2).ToString("yyyy.MM")})
            cf.InsertOne(client)
            Job(s.pr, "bgt_facturare")
            Dim fa = s.pr.db.GetCollection(Of proces.oFa)("fa").Find(Builders(Of proces.oFa).Filter.Empty).ToList
            Assert.Single(fa)
            Assert.Equal(14399840, fa(0).cui_c)
            Assert.Equal(Math.Round(100 * eur, 2), fa(0).fact_sum)
        End Using
    End Sub

    <Fact>
    Public Sub RateQuotedPer100UnitsIsKeptPerUnit()
        Using s As New Setup
            UpdateCheck(s.pr)
            ' The stand-in's HUF rate, 1.3274 RON, is quoted for 100 forints.
            Assert.Equal(0.013274D, s.pr.cursvalutar("HUF"))
        End Using
    End Sub

    <Fact>
    Public Sub PaymentSmsSentThroughGateway()
        Using s As New Setup
            s.pr.mySet.users.Add("contabil", New proces.oUser With {.smsgw = "sendsms.ro", .smsuser = "firma", .smspass = "secret"})
            s.pr.mySet.users.Add("fara_parola", New proces.oUser With {.smsgw = "whosms.ro", .smsuser = "firma"})
            Dim et = s.pr.db.GetCollection(Of proces.oEt)("et")
            Dim sms = Function(expe As String) New proces.oEt With {._id = ObjectId.GenerateNewId, .tip = "SMS", .expe = expe, .dest = "0722123456", .cui = 1590082, .firma = "FIRMA TEST SRL", .mesaj = "Plati la ANAF pentru 1590082 = 1250 RON"}
            Dim ok = sms("contabil"), ko = sms("fara_parola")
            et.InsertMany({ok, ko})
            Job(s.pr, "bgt_emailtrimite")
            Dim r = et.Find(Builders(Of proces.oEt).Filter.Eq("_id", ok._id)).First
            Assert.Equal(20, r.stare_tip)
            Assert.Equal("sendsms.ro", r.expe)
            ' A gateway that refuses the account: the message is marked failed with its answer.
            r = et.Find(Builders(Of proces.oEt).Filter.Eq("_id", ko._id)).First
            Assert.Equal(13, r.stare_tip)
            Assert.Equal("Eroare transmitere: Autentificare eșuată", r.stare_text)
        End Using
    End Sub

    <Fact>
    Public Sub TradeRegisterNoticesSetSemnal()
        Using s As New Setup
            Authorised()
            s.pr.mySet.onrcuser = "contabil@example.ro"
            s.pr.mySet.onrcpass = "Parola-Test1"
            s.pr.db.GetCollection(Of proces.oUp)("up").InsertOne(New proces.oUp With {._id = "cf"})
            Dim cf = s.pr.db.GetCollection(Of proces.oCf)("cf")
            cf.InsertOne(New proces.oCf With {._id = 1590082, .firma = "FIRMA TEST SRL"})
            Dim before = Date.UtcNow.AddSeconds(-1)
            Job(s.pr, "bgt_onrc")
            Dim r = cf.Find(Builders(Of proces.oCf).Filter.Eq("_id", 1590082L)).First
            Assert.Equal("Dizolvare,Numire lichidator", r.onrcse)
            Assert.True(r.semnal.ToUniversalTime() >= before)
            Assert.Equal("", s.pr.db.GetCollection(Of proces.oUp)("up").Find(Builders(Of proces.oUp).Filter.Eq("_id", "cf")).First.stare_text)
        End Using
    End Sub

    ''' <summary>
    ''' Accesorii > "Optimizare Adobe" (ar_bw): the update server's arr.reg goes to regedit (its
    ''' stand-in imports it into Mono's registry) and its mfp.cer to the user's trusted roots.
    ''' </summary>
    <Fact>
    Public Sub AdobeOptimisationSetsTheReaderAndTrustsTheCertificate()
        Using s As New Setup
            UpdateCheck(s.pr)
            Const k = "Software\Adobe\Acrobat Reader\DC\Privileged"
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(k, False)
            Dim e As New ComponentModel.DoWorkEventArgs(Nothing)
            Inv(MainForm(), "ar_bw", Nothing, e)
            Assert.Equal("", e.Result)
            ' The program doesn't wait for regedit. Each look closes the key: Mono keeps an open key's
            ' values as first read, and regedit creates the key before it writes them.
            Dim v As Object = Nothing
            Pump(Function()
                     Using r = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(k)
                         v = r?.GetValue("bProtectedMode")
                     End Using
                     Return v IsNot Nothing
                 End Function, 20)
            Assert.Equal(0, v)
            Dim st As New X509Store(StoreName.Root, StoreLocation.CurrentUser)
            st.Open(OpenFlags.ReadOnly)
            Assert.Contains(st.Certificates.Cast(Of X509Certificate2), Function(c) c.Subject.Contains("Ministerul Finantelor Publice"))
            st.Close()
        End Using
    End Sub
End Class
