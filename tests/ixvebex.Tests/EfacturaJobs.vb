Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' The e-Factura jobs of the background worker (proces.InvoiceUpload, InvoiceAnswer and InvoiceSync) against the tax authority's
''' stand-in (BELRILIX_TEST_HOSTS), through the program's own import and job routines.
''' </summary>
Public Class EfacturaJobs
    Const Seller As Long = 12345674, Buyer As Long = 44556670, Other As Long = 33112205

    ''' <summary>Runs one of proces's private routines (the bgt_* jobs, upload through bg_drag).</summary>
    Friend Shared Sub Run(o As Object, name As String, ParamArray args As Object())
        o.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Sub

    ''' <summary>
    ''' What the active mode starts from, as the program reaches it: the settings read from the
    ''' database (start2's set_load_db, which also sets the service roots), the certificate that the
    ''' licence check let through (initc makes an oCert, checkupdate keeps it in myCerts by its
    ''' subject), the calls per minute the update server allows (apim) and the background worker,
    ''' and the companies (Dialog7) that use the certificate with the SPV services.
    ''' </summary>
    Friend Shared Function Active(s As Setup, ParamArray cuis As Long()) As String
        Dim pr = s.pr
        pr.set_load_db()
        pr.limoauth = 10
        pr.bgt = New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        Dim c = TestCert.Cert()
        Dim t = GetType(proces)
        Dim oc = Activator.CreateInstance(t.GetNestedType("oCert", BindingFlags.Public Or BindingFlags.NonPublic))
        Dim su = TestCert.Su
        Dim setf = Sub(n As String, v As Object) oc.GetType().GetField(n).SetValue(oc, v)
        setf("sn", c.SerialNumber) : setf("su", su) : setf("ex", c.NotAfter) : setf("cert", c) : setf("pk", c.HasPrivateKey)
        setf("ii", c.GetNameInfo(X509NameType.SimpleName, True))
        setf("va", True) : setf("ca", True)
        t.GetField("myCerts", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)(su) = oc
        t.GetField("myCurrentCert", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, su)
        For Each cui In cuis
            pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(New proces.oCf With {._id = cui, .firma = "FIRMA " & cui, .cert = su, .spv = True})
        Next
        Return su
    End Function

    ''' <summary>A UBL invoice (CIUS-RO) of one line.</summary>
    Friend Shared Function Invoice(id As String, seller As Long, buyer As Long) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>
<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">
  <cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:efactura.mfinante.ro:CIUS-RO:1.0.1</cbc:CustomizationID>
  <cbc:ID>" & id & "</cbc:ID>
  <cbc:IssueDate>" & Date.Today.ToString("yyyy-MM-dd") & "</cbc:IssueDate>
  <cbc:InvoiceTypeCode>380</cbc:InvoiceTypeCode>
  <cbc:DocumentCurrencyCode>RON</cbc:DocumentCurrencyCode>
  <cac:AccountingSupplierParty><cac:Party>
    <cac:PostalAddress><cbc:StreetName>Str. Artarilor 12</cbc:StreetName><cbc:CityName>SECTOR1</cbc:CityName><cbc:CountrySubentity>RO-B</cbc:CountrySubentity><cac:Country><cbc:IdentificationCode>RO</cbc:IdentificationCode></cac:Country></cac:PostalAddress>
    <cac:PartyTaxScheme><cbc:CompanyID>RO" & seller & "</cbc:CompanyID><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:PartyTaxScheme>
    <cac:PartyLegalEntity><cbc:RegistrationName>FURNIZOR " & seller & " SRL</cbc:RegistrationName></cac:PartyLegalEntity>
  </cac:Party></cac:AccountingSupplierParty>
  <cac:AccountingCustomerParty><cac:Party>
    <cac:PostalAddress><cbc:StreetName>Str. Memorandumului 28</cbc:StreetName><cbc:CityName>Cluj-Napoca</cbc:CityName><cbc:CountrySubentity>RO-CJ</cbc:CountrySubentity><cac:Country><cbc:IdentificationCode>RO</cbc:IdentificationCode></cac:Country></cac:PostalAddress>
    <cac:PartyTaxScheme><cbc:CompanyID>RO" & buyer & "</cbc:CompanyID><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:PartyTaxScheme>
    <cac:PartyLegalEntity><cbc:RegistrationName>CLIENT " & buyer & " SRL</cbc:RegistrationName></cac:PartyLegalEntity>
  </cac:Party></cac:AccountingCustomerParty>
  <cac:TaxTotal><cbc:TaxAmount currencyID=""RON"">19.00</cbc:TaxAmount>
    <cac:TaxSubtotal><cbc:TaxableAmount currencyID=""RON"">100.00</cbc:TaxableAmount><cbc:TaxAmount currencyID=""RON"">19.00</cbc:TaxAmount><cac:TaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>19</cbc:Percent><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:TaxCategory></cac:TaxSubtotal>
  </cac:TaxTotal>
  <cac:LegalMonetaryTotal><cbc:LineExtensionAmount currencyID=""RON"">100.00</cbc:LineExtensionAmount><cbc:TaxExclusiveAmount currencyID=""RON"">100.00</cbc:TaxExclusiveAmount><cbc:TaxInclusiveAmount currencyID=""RON"">119.00</cbc:TaxInclusiveAmount><cbc:PayableAmount currencyID=""RON"">119.00</cbc:PayableAmount></cac:LegalMonetaryTotal>
  <cac:InvoiceLine><cbc:ID>1</cbc:ID><cbc:InvoicedQuantity unitCode=""H87"">1</cbc:InvoicedQuantity><cbc:LineExtensionAmount currencyID=""RON"">100.00</cbc:LineExtensionAmount>
    <cac:Item><cbc:Name>Servicii</cbc:Name><cac:ClassifiedTaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>19</cbc:Percent><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:ClassifiedTaxCategory></cac:Item>
    <cac:Price><cbc:PriceAmount currencyID=""RON"">100.00</cbc:PriceAmount></cac:Price>
  </cac:InvoiceLine>
</Invoice>"
    End Function

    Private Shared Function Fa(s As Setup) As IMongoCollection(Of proces.oFa)
        Return s.pr.db.GetCollection(Of proces.oFa)("fa")
    End Function

    ''' <summary>The state polls and answers come a minute after an upload (time_start); the test does not wait for it.</summary>
    Private Shared Sub Due(s As Setup)
        Fa(s).UpdateMany(Builders(Of proces.oFa).Filter.Empty, Builders(Of proces.oFa).Update.Set("time_start", Date.UtcNow.AddSeconds(-1)))
    End Sub

    <Fact>
    Public Sub ImportedInvoiceIsValidatedUploadedAndAnswered()
        Using s As New Setup
            Active(s, Seller)
            Dim f = Path.Combine(s.dir, "F" & Guid.NewGuid.ToString("N").Substring(0, 8) & ".xml")
            File.WriteAllText(f, Invoice(Path.GetFileNameWithoutExtension(f), Seller, Buyer))
            ' The menu e-Factura > Adaugă fișiere hands the files to bg_drag (upload_files, "fa").
            Dim e As New DoWorkEventArgs({New List(Of String) From {f}, False, "fa"})
            s.pr.bg_drag(Nothing, e)
            Assert.Equal("", e.Result)
            Run(s.pr, "bgt_analysenew")
            Assert.Equal(2, Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single.stare_tip)
            Run(s.pr, "bgt_faverificare")
            Dim doc = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal(3, doc.stare_tip)
            Run(s.pr, "bgt_fatransmite")
            doc = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal(4, doc.stare_tip)
            Assert.True(doc.recip_id > 0, doc.stare_text)
            Due(s)
            Run(s.pr, "bgt_fastare")
            doc = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal("Așteaptă răspuns ok", doc.stare_text)
            Run(s.pr, "bgt_faraspuns")
            doc = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal(20, doc.stare_tip)
            Assert.Equal(Buyer, doc.cui_c)
            ' The answer ZIP kept in GridFS: the invoice as the service holds it and its signature.
            Using z As New ZipArchive(New MemoryStream(New GridFSBucket(s.pr.db).DownloadAsBytes(doc.file_ZIP)))
                Assert.Equal({doc.recip_id & ".xml", "semnatura_" & doc.recip_id & ".xml"}, z.Entries.Select(Function(x) x.Name).ToArray)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RejectedInvoiceFailsVerificationAndUploadAnswersErrors()
        Using s As New Setup
            Active(s, Seller)
            ' Without an invoice line and a total the validation service answers nok: failed (12).
            Dim x = Invoice("FX1", Seller, Buyer)
            x = x.Substring(0, x.IndexOf("  <cac:LegalMonetaryTotal>")) & "</Invoice>"
            Dim f = Path.Combine(s.dir, "FX1.xml")
            File.WriteAllText(f, x)
            s.pr.bg_drag(Nothing, New DoWorkEventArgs({New List(Of String) From {f}, False, "fa"}))
            Run(s.pr, "bgt_analysenew")
            Run(s.pr, "bgt_faverificare")
            Dim doc = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal(12, doc.stare_tip)
            Assert.Contains("BR-16", doc.stare_text)
            ' Sent anyway ("Continuă transmiterea"), the upload is refused when the state is asked
            ' and the answer holds the errors (22).
            Fa(s).UpdateOne(Builders(Of proces.oFa).Filter.Empty, Builders(Of proces.oFa).Update.Set("stare_tip", 3))
            Run(s.pr, "bgt_fatransmite")
            Due(s)
            Run(s.pr, "bgt_fastare")
            Assert.Equal("Așteaptă răspuns nok", Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single.stare_text)
            Run(s.pr, "bgt_faraspuns")
            doc = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal(22, doc.stare_tip)
            Assert.Contains("BR-12", doc.stare_text)
        End Using
    End Sub

    <Fact>
    Public Sub ListBringsInReceivedInvoiceAndBuyerAnswersIt()
        Using s As New Setup
            Active(s, Buyer)
            ' Another company uploads an invoice for the buyer.
            Dim hosts = Environment.GetEnvironmentVariable("BELRILIX_TEST_HOSTS").TrimEnd("/"c)
            Dim w As New WebClient
            w.Headers(HttpRequestHeader.ContentType) = "application/xml"
            Dim ans = w.UploadString(hosts & "/webserviceapl.anaf.ro/prod/FCTEL/rest/upload?standard=UBL&cif=" & Other, Invoice("P" & Guid.NewGuid.ToString("N").Substring(0, 8), Other, Buyer))
            Dim idx = Long.Parse(Text.RegularExpressions.Regex.Match(ans, "index_incarcare=""(\d+)""").Groups(1).Value)
            s.pr.db.GetCollection(Of proces.oUp)("up").InsertMany({New proces.oUp With {._id = "fa"}, New proces.oUp With {._id = "fv"}})
            ' The list asks up to a minute back from now, less the clock difference the update
            ' server reports: here the service's clock runs 90 seconds ahead of the PC's.
            s.pr.myTimeAdjust = -90
            Run(s.pr, "bgt_faupdate")
            Dim got = Fa(s).Find(Builders(Of proces.oFa).Filter.Eq("recip_id", idx)).Single
            Assert.Equal("P", got.tip)
            Assert.Equal(Buyer, got.cui)
            Assert.Equal(5, got.stare_tip)
            Fa(s).DeleteMany(Builders(Of proces.oFa).Filter.Ne("recip_id", idx))
            Run(s.pr, "bgt_faraspuns")
            got = Fa(s).Find(Builders(Of proces.oFa).Filter.Empty).Single
            Assert.Equal(20, got.stare_tip)
            Assert.Equal(Other, got.cui_f)
            Assert.NotEqual(s.pr.Object0, got.file_XML)
            ' The buyer answers the invoice (Dialog19); the message goes through the same jobs.
            Dim d As New Dialog19 With {.myFa = got}
            d.Controls.Find("fmesaj", True)(0).Text = "Cantitatea livrata difera"
            Run(d, "btnrasp_Click", Nothing, EventArgs.Empty)
            For Each j In {"bgt_analysenew", "bgt_faverificare", "bgt_fatransmite"}
                Run(s.pr, j)
            Next
            Due(s)
            Run(s.pr, "bgt_fastare")
            Run(s.pr, "bgt_faraspuns")
            Dim msg = Fa(s).Find(Builders(Of proces.oFa).Filter.Eq("standard", "RASP")).Single
            Assert.Equal(21, msg.stare_tip)
            Assert.Equal(idx, msg.rasp_id)
        End Using
    End Sub
    ''' <summary>
    ''' A company added in Dialog7 (e-Factura on by default) has no efa_ult: its first list asks for
    ''' 60 days, moved back by 60 s and the clock difference the update check found (myTimeAdjust,
    ''' at most 350 s). One worker pass lists it and sets efa_ult. A start older than the service
    ''' takes (as a PC clock some minutes behind it asks; here through myTimeAdjust) gives the
    ''' program's clock message in the e-Factura status, and efa_ult stays unset.
    ''' </summary>
    <Theory>
    <InlineData(350, "")>
    <InlineData(900, "Ceasul PC-ului este decalat cu ")>
    Public Sub NewCompanysFirstListAsksForSixtyDays(adjust As Integer, status As String)
        Using s As New Setup
            Dim su = Active(s)
            s.pr.ces.Add(su, TestCert.Cert.SerialNumber)
            Using d As New Dialog7, a As New Answers(d)
                d.Show()
                CType(Fld(d, "fcui"), Control).Text = CStr(Buyer)
                CType(Fld(d, "fnume"), Control).Text = "BETA TRANSPORT SRL"
                CType(Fld(d, "fspv"), CheckBox).Checked = True
                CType(Fld(d, "fcert"), ComboBox).SelectedItem = su
                d.Close()
                Assert.True(d.IsDisposed, String.Join("; ", a.Seen))
            End Using
            s.pr.db.GetCollection(Of proces.oUp)("up").InsertMany({New proces.oUp With {._id = "fa"}, New proces.oUp With {._id = "fv"}})
            s.pr.myTimeAdjust = adjust
            Run(s.pr, "bgt_faupdate")
            Dim cf = s.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", Buyer)).Single
            Dim up = s.pr.db.GetCollection(Of proces.oUp)("up").Find(Builders(Of proces.oUp).Filter.Eq("_id", "fa")).Single
            If status = "" Then Assert.Equal("", up.stare_text) Else Assert.StartsWith(status, up.stare_text)
            Assert.Equal(status = "", cf.efa_ult > Date.Now.AddMinutes(-1))
        End Using
    End Sub
    <Fact>
    Public Sub CompanyIsFilledFromVatRegistryByCif()
        Using s As New Setup
            ' Dialog7's code box: on leaving it the worker asks the registry (c2fa) and fills the form.
            Dim d As New Dialog7
            Dim e As New DoWorkEventArgs({s.pr, CStr(Buyer)})
            Run(d, "cuifirma_bw", Nothing, e)
            Run(d, "cuifirma_ready", Nothing, New RunWorkerCompletedEventArgs(e.Result, Nothing, False))
            Dim f = Function(n As String) d.Controls.Find(n, True)(0)
            Assert.Equal("BETA TRANSPORT SRL", f("fnume").Text)
            Assert.Equal("Cluj, Mun. Cluj-Napoca, Str. Memorandumului, Nr.28", f("fadresa").Text)
            Assert.Equal("400114", f("fcp").Text)
            Assert.Equal("J12/456/2018", f("fregcom").Text)
            Assert.Equal("0744555666", f("ftel").Text)
            Assert.Equal(1, DirectCast(f("ftiptva"), ComboBox).SelectedIndex)
        End Using
    End Sub
End Class
