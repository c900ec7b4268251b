Imports System.Reflection
Imports System.Xml
Imports MongoDB.Driver
Imports Xunit

''' <summary>
''' The e-Transport jobs of the background worker (proces.TransportUpload and TransportSync) against the tax authority's
''' stand-in, on a declaration composed in Dialog27.
''' </summary>
Public Class EtransportJobs
    Const Declarant As Long = 12345674, Partner As Long = 44556670, Other As Long = 33112205

    Private Shared Function Tr(s As Setup) As IMongoCollection(Of proces.oTr)
        Return s.pr.db.GetCollection(Of proces.oTr)("tr")
    End Function

    ''' <summary>A national transport (TTN) of one line.</summary>
    Private Shared Function Notificare(declarant As Long, partner As Long, vehicul As String) As String
        Return "<eTransport xmlns=""mfp:anaf:dgti:eTransport:declaratie:v2"" codDeclarant=""" & declarant & """ refDeclarant=""T1"">
  <notificare codTipOperatiune=""30"">
    <bunuriTransportate codTarifar=""44011100"" denumireMarfa=""Lemne de foc"" codScopOperatiune=""101"" cantitate=""10"" codUnitateMasura=""MTQ"" greutateNeta=""5000"" greutateBruta=""5200"" valoareLeiFaraTva=""3000"" />
    <partenerComercial codTara=""RO"" cod=""" & partner & """ denumire=""BETA TRANSPORT SRL"" />
    <dateTransport nrVehicul=""" & vehicul & """ codTaraOrgTransport=""RO"" codOrgTransport=""" & declarant & """ denumireOrgTransport=""ALFA CONSTRUCT SRL"" dataTransport=""" & Date.Today.ToString("yyyy-MM-dd") & """ />
    <locStartTraseuRutier><locatie codJudet=""40"" denumireLocalitate=""Sector 1"" denumireStrada=""Str. Artarilor 12"" /></locStartTraseuRutier>
    <locFinalTraseuRutier><locatie codJudet=""12"" denumireLocalitate=""Cluj-Napoca"" denumireStrada=""Str. Memorandumului 28"" /></locFinalTraseuRutier>
    <documenteTransport tipDocument=""30"" numarDocument=""A1"" dataDocument=""" & Date.Today.ToString("yyyy-MM-dd") & """ />
  </notificare>
</eTransport>"
    End Function

    ''' <summary>
    ''' A declaration composed in Dialog27: the fields are filled through the dialog's own XML
    ''' import (btnImportXML), checked (recalcul) and saved to the database as the closing
    ''' "Salvează modificările? Da" does.
    ''' </summary>
    Private Shared Function Compose(s As Setup, vehicul As String) As proces.oTr
        Dim x As New XmlDocument
        x.LoadXml(Notificare(Declarant, Partner, vehicul))
        Dim d As New Dialog27
        d.Show()
        EfacturaJobs.Run(d, "loadfromXML", x)
        Assert.True(GetType(Dialog27).GetMethod("recalcul", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(d, Nothing), d.Controls.Find("VerifyRez", True)(0).Text)
        EfacturaJobs.Run(d, "savexml", "")
        d.Hide()
        Return Tr(s).Find(Builders(Of proces.oTr).Filter.Eq("vehicul", vehicul)).Single
    End Function

    <Fact>
    Public Sub ComposedTransportGetsUitAndListBringsInPartnersDeclaration()
        Using s As New Setup
            EfacturaJobs.Active(s, Declarant)
            Dim t = Compose(s, "B" & New Random().Next(100, 999) & "ABC")
            Assert.Equal(1, t.stare_tip)
            ' "Aprobă transmiterea" (Form1's TrIgnoraVerificarea) sends it to verification.
            Tr(s).UpdateOne(Builders(Of proces.oTr).Filter.Eq("_id", t._id), Builders(Of proces.oTr).Update.Set("stare_tip", 2).Set("stare_text", "Așteaptă verificarea"))
            EfacturaJobs.Run(s.pr, "bgt_trverificare")
            EfacturaJobs.Run(s.pr, "bgt_trtransmite")
            t = Tr(s).Find(Builders(Of proces.oTr).Filter.Eq("_id", t._id)).Single
            Assert.Equal(4, t.stare_tip)
            Assert.Matches("^[\dA-Z]{14}\d{2}$", t.recip_uit)
            ' The state is asked a minute later.
            Tr(s).UpdateOne(Builders(Of proces.oTr).Filter.Eq("_id", t._id), Builders(Of proces.oTr).Update.Set("time_start", Date.UtcNow.AddSeconds(-1)))
            EfacturaJobs.Run(s.pr, "bgt_trstare")
            Assert.Equal(20, Tr(s).Find(Builders(Of proces.oTr).Filter.Eq("_id", t._id)).Single.stare_tip)
            ' The list job brings in what another company declared naming this one as partner,
            ' with the declarant's name from the VAT registry and the XML rebuilt from the list.
            Dim w As New Net.WebClient
            w.Headers(Net.HttpRequestHeader.ContentType) = "application/xml"
            Dim ans = w.UploadString(Environment.GetEnvironmentVariable("BELRILIX_TEST_HOSTS").TrimEnd("/"c) & "/webserviceapl.anaf.ro/prod/ETRANSPORT/ws/v1/upload/ETRANSP/" & Other & "/2", Notificare(Other, Declarant, "CJ01XYZ"))
            Dim uit = Text.RegularExpressions.Regex.Match(ans, """UIT"":""(\w+)""").Groups(1).Value
            s.pr.db.GetCollection(Of proces.oUp)("up").InsertMany({New proces.oUp With {._id = "tr"}, New proces.oUp With {._id = "tv"}})
            EfacturaJobs.Run(s.pr, "bgt_trupdate")
            Dim p = Tr(s).Find(Builders(Of proces.oTr).Filter.Eq("recip_uit", uit)).Single
            Assert.Equal(20, p.stare_tip)
            Assert.Equal(Other, p.cui)
            Assert.Equal("GAMA SERVICII SA", p.firma)
            Assert.NotEqual(s.pr.Object0, p.file_XML)
            Assert.Equal(1, Tr(s).CountDocuments(Builders(Of proces.oTr).Filter.Eq("recip_uit", t.recip_uit)))
        End Using
    End Sub

    ''' <summary>
    ''' "Transmite email" for all listed transports (Dialog21's worker) groups a declaration with its
    ''' XML and PDF for its company's address, also when that company is no longer active.
    ''' </summary>
    <Fact>
    Public Sub TransportOfAnInactiveCompanyIsGroupedForMail()
        Using s As New Setup
            EfacturaJobs.Active(s, Declarant)
            Dim t = Compose(s, "B" & New Random().Next(100, 999) & "XYZ")
            s.pr.db.GetCollection(Of proces.oCf)("cf").UpdateOne(Builders(Of proces.oCf).Filter.Eq("_id", Declarant),
                Builders(Of proces.oCf).Update.Set("activa", False).Set("email", "client@belrilix.test"))
            Dim d As New Dialog21
            d.trs.Add(t._id.ToString, t)
            d.sels.Add(t._id.ToString)
            Dim bw As New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}
            GetType(Dialog21).GetField("bgw", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(d, bw)
            EfacturaJobs.Run(d, "emails_bw", bw, New ComponentModel.DoWorkEventArgs(s.pr))
            Dim dr As Dialog22.oDr = CType(GetType(Dialog21).GetField("drs", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d), List(Of Dialog22.oDr)).Single
            Assert.Equal("client@belrilix.test", dr.dest)
            Assert.Equal(2, dr.ats.Count)
        End Using
    End Sub
End Class
