Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' What the web jobs start from, behind the licence check: the test certificate as initc and
''' checkupdate leave it (the licence answer would set va), the settings of start2 and the "up"
''' records of updatedocs; and a way to run a private job routine as bg_belrilix runs it.
''' </summary>
Public Class AnafJobs
    Private Const Ascuns As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static

    Public Shared Function Camp(pr As proces, nume As String) As Object
        Return GetType(proces).GetField(nume, Ascuns).GetValue(pr)
    End Function

    Public Shared Sub Run(pr As proces, job As String, ParamArray args As Object())
        If IsNothing(pr.bgt) Then pr.bgt = New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        GetType(proces).GetMethod(job, Ascuns).Invoke(pr, If(args.Length = 0, Nothing, args))
    End Sub

    ''' <summary>Returns the certificate's key in myCerts (its subject), made the current one.</summary>
    Public Shared Function Start(pr As proces) As String
        Dim c = TestCert.InStore()
        Dim cs As SortedDictionary(Of String, proces.oCert) = Camp(pr, "csCerts")
        Dim oc As New proces.oCert With {.sn = c.SerialNumber, .su = TestCert.Su,
            .ii = c.GetNameInfo(X509NameType.SimpleName, True), .ex = c.NotAfter, .cert = c, .pk = c.HasPrivateKey, .va = True}
        cs(oc.su & " " & oc.sn) = oc
        Dim mc As SortedDictionary(Of String, proces.oCert) = Camp(pr, "myCerts")
        For Each k In cs.Values
            If k.va Then mc(k.su) = k
        Next
        cs.Clear()
        GetType(proces).GetField("myCurrentCert", Ascuns).SetValue(Nothing, oc.su)
        pr.set_load_db()
        ' mspv and apim of the update server's su.xml
        pr.INTERVAL_SPV = 60 : pr.limoauth = 3
        For Each u In {"de", "sp", "sv"}
            pr.db.GetCollection(Of proces.oUp)("up").InsertOne(New proces.oUp With {._id = u})
        Next
        Return oc.su
    End Function

    Public Shared Function Firma(pr As proces, su As String) As proces.oCf
        Dim cf As New proces.oCf With {._id = 1590082, .firma = "TEST BELRILIX SRL", .spv = True, .cert = su}
        pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(cf)
        Return cf
    End Function

    ''' <summary>The SPV list is asked again only INTERVAL_SPV minutes after the last time.</summary>
    Public Shared Sub Asteapta(pr As proces)
        pr.db.GetCollection(Of proces.oCf)("cf").UpdateMany(Builders(Of proces.oCf).Filter.Empty, Builders(Of proces.oCf).Update.Set("spv_try", Date.Now.AddHours(-2)))
    End Sub

    Public Shared Function Sp(pr As proces, Optional id As ObjectId = Nothing) As proces.oSp
        Return pr.db.GetCollection(Of proces.oSp)("sp").Find(If(id = ObjectId.Empty, Builders(Of proces.oSp).Filter.Empty, Builders(Of proces.oSp).Filter.Eq("_id", id))).First
    End Function

    ''' <summary>Text of a PDF stored in GridFS.</summary>
    Public Shared Function Text(pr As proces, id As ObjectId) As String
        Dim r As New PdfReader(New GridFSBucket(pr.db).DownloadAsBytes(id))
        Return parser.PdfTextExtractor.GetTextFromPage(r, 1, New MyLocationTextExtractionStrategy)
    End Function
End Class

Public Class SpvJobs
    ''' <summary>A request as Dialog11's OK button stores it.</summary>
    Private Function Solicita(pr As proces, cf As proces.oCf, q As String) As ObjectId
        Solicita = ObjectId.GenerateNewId
        pr.db.GetCollection(Of proces.oSp)("sp").InsertOne(New proces.oSp With {._id = Solicita, .tip = "Solicitare Fisa Rol",
            .firma = cf.firma, .cui = cf._id, .solicitare = q, .stare_tip = 3, .stare_text = "Așteaptă transmiterea solicitării",
            .time_stop = Date.Now.AddDays(1), .solicitat = Date.Now, .usn = pr.myUsername})
    End Function

    <Fact>
    Public Sub RequestIsSentListedDownloadedAndShown()
        Using s As New Setup
            Dim cf = AnafJobs.Firma(s.pr, AnafJobs.Start(s.pr))
            Dim id = Solicita(s.pr, cf, "tip=Fisa%20Rol&cui=1590082&an=2024")
            AnafJobs.Run(s.pr, "bgt_spvtransmite")
            Dim r = AnafJobs.Sp(s.pr, id)
            Assert.Equal(21, r.stare_tip)
            Assert.Matches("^\d+$", r.solicitare)

            AnafJobs.Asteapta(s.pr)
            AnafJobs.Run(s.pr, "bgt_spvupdate")
            r = AnafJobs.Sp(s.pr, id)
            Assert.Equal(5, r.stare_tip)
            Assert.True(r.anafId > 0)

            AnafJobs.Run(s.pr, "bgt_spvdescarca")
            r = AnafJobs.Sp(s.pr, id)
            Assert.Equal("Mesaj OK", r.stare_text)
            Assert.Contains("Fisa Rol pentru CUI 1590082, an 2024", AnafJobs.Text(s.pr, r.file_PDF))

            ' The main window (My.Forms' Form1) refills its grids.
            Dim fm = GetType(Form1).Assembly.GetType("ixvebex.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing).Form1
            fm.showtabel(True)
            Dim grid As DataGridView = GetType(Form1).GetField("_DataGridView2", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(fm)
            Assert.Contains(grid.Rows.Cast(Of DataGridViewRow), Function(x) x.Cells("sp_id").Value = id.ToString AndAlso x.Cells("spanafId").Value = r.anafId)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedRequestAndMissingMessage()
        Using s As New Setup
            Dim cf = AnafJobs.Firma(s.pr, AnafJobs.Start(s.pr))
            ' Fisa Rol needs the year: the service answers "eroare", and the request ends failed.
            Solicita(s.pr, cf, "tip=Fisa%20Rol&cui=1590082")
            AnafJobs.Run(s.pr, "bgt_spvtransmite")
            Assert.Equal(14, AnafJobs.Sp(s.pr).stare_tip)
            Assert.Equal("Solicitare eșuată: Parametrul an lipseste", AnafJobs.Sp(s.pr).stare_text)

            ' A message the service does not have is deferred with its answer.
            s.pr.db.GetCollection(Of proces.oSp)("sp").UpdateOne(Builders(Of proces.oSp).Filter.Empty,
                Builders(Of proces.oSp).Update.Set("stare_tip", 5).Set("anafId", 1L).Set("time_start", Date.Now.AddMinutes(-1)))
            AnafJobs.Run(s.pr, "bgt_spvdescarca")
            Assert.Equal(5, AnafJobs.Sp(s.pr).stare_tip)
            Assert.StartsWith("Descărcare mesaj amânată (Server ANAF: Mesajul cu id=1 nu exista", AnafJobs.Sp(s.pr).stare_text)
        End Using
    End Sub
End Class
