Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' The document jobs of part 001 through the program's own routines: files loaded into the
''' database (upload_files, as a drop on the main window runs it) and got back (export_fa /
''' export_tr), the e-invoice and e-transport PDFs that exml renders, and a receipt PDF read by
''' analyse_de. PDF text is read with pdftotext (poppler-utils).
''' </summary>
Public Class DocumentJobs
    Friend Const Invoice As String =
        "<?xml version=""1.0"" encoding=""UTF-8""?>" &
        "<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">" &
        "<cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:efactura.mfinante.ro:CIUS-RO:1.0.1</cbc:CustomizationID>" &
        "<cbc:ID>FV-0042</cbc:ID><cbc:IssueDate>2025-03-14</cbc:IssueDate><cbc:DueDate>2025-04-13</cbc:DueDate>" &
        "<cbc:InvoiceTypeCode>380</cbc:InvoiceTypeCode><cbc:DocumentCurrencyCode>RON</cbc:DocumentCurrencyCode>" &
        "<cac:AccountingSupplierParty><cac:Party><cac:PostalAddress><cbc:StreetName>Str. Lunga 5</cbc:StreetName><cbc:CityName>Brasov</cbc:CityName><cbc:CountrySubentity>RO-BV</cbc:CountrySubentity><cac:Country><cbc:IdentificationCode>RO</cbc:IdentificationCode></cac:Country></cac:PostalAddress>" &
        "<cac:PartyTaxScheme><cbc:CompanyID>RO1590082</cbc:CompanyID><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:PartyTaxScheme>" &
        "<cac:PartyLegalEntity><cbc:RegistrationName>Furnizorul Test SRL</cbc:RegistrationName><cbc:CompanyID>J08/1/2000</cbc:CompanyID></cac:PartyLegalEntity></cac:Party></cac:AccountingSupplierParty>" &
        "<cac:AccountingCustomerParty><cac:Party><cac:PostalAddress><cbc:StreetName>Bd. Unirii 1</cbc:StreetName><cbc:CityName>Sector 3</cbc:CityName><cbc:CountrySubentity>RO-B</cbc:CountrySubentity><cac:Country><cbc:IdentificationCode>RO</cbc:IdentificationCode></cac:Country></cac:PostalAddress>" &
        "<cac:PartyLegalEntity><cbc:RegistrationName>Clientul Exemplu SA</cbc:RegistrationName><cbc:CompanyID>18547290</cbc:CompanyID></cac:PartyLegalEntity></cac:Party></cac:AccountingCustomerParty>" &
        "<cac:TaxTotal><cbc:TaxAmount currencyID=""RON"">399.00</cbc:TaxAmount><cac:TaxSubtotal><cbc:TaxableAmount currencyID=""RON"">2100.00</cbc:TaxableAmount><cbc:TaxAmount currencyID=""RON"">399.00</cbc:TaxAmount><cac:TaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>19</cbc:Percent><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:TaxCategory></cac:TaxSubtotal></cac:TaxTotal>" &
        "<cac:LegalMonetaryTotal><cbc:LineExtensionAmount currencyID=""RON"">2100.00</cbc:LineExtensionAmount><cbc:TaxExclusiveAmount currencyID=""RON"">2100.00</cbc:TaxExclusiveAmount><cbc:TaxInclusiveAmount currencyID=""RON"">2499.00</cbc:TaxInclusiveAmount><cbc:PayableAmount currencyID=""RON"">2499.00</cbc:PayableAmount></cac:LegalMonetaryTotal>" &
        "<cac:InvoiceLine><cbc:ID>1</cbc:ID><cbc:InvoicedQuantity unitCode=""H87"">3</cbc:InvoicedQuantity><cbc:LineExtensionAmount currencyID=""RON"">2100.00</cbc:LineExtensionAmount><cac:Item><cbc:Name>Scaun ergonomic</cbc:Name><cac:ClassifiedTaxCategory><cbc:ID>S</cbc:ID><cbc:Percent>19</cbc:Percent><cac:TaxScheme><cbc:ID>VAT</cbc:ID></cac:TaxScheme></cac:ClassifiedTaxCategory></cac:Item><cac:Price><cbc:PriceAmount currencyID=""RON"">700.00</cbc:PriceAmount></cac:Price></cac:InvoiceLine>" &
        "</Invoice>"

    Friend Const Transport As String =
        "<?xml version=""1.0"" encoding=""UTF-8""?>" &
        "<eTransport xmlns=""mfp:anaf:dgti:eTransport:declaratie:v2"" codDeclarant=""1590082"" refDeclarant=""T-77"">" &
        "<notificare codTipOperatiune=""30"">" &
        "<bunuriTransportate codScopOperatiune=""101"" codTarifar=""94013000"" denumireMarfa=""Scaune birou"" cantitate=""40"" codUnitateMasura=""H87"" greutateNeta=""320"" greutateBruta=""350"" valoareLeiFaraTva=""28000""/>" &
        "<partenerComercial codTara=""RO"" cod=""18547290"" denumire=""Clientul Exemplu SA""/>" &
        "<dateTransport nrVehicul=""BV01ABC"" codTaraOrgTransport=""RO"" codOrgTransport=""1590082"" denumireOrgTransport=""Furnizorul Test SRL"" dataTransport=""2025-03-15""/>" &
        "<locStartTraseuRutier><locatie codJudet=""8"" denumireLocalitate=""Brasov"" denumireStrada=""Str. Lunga""/></locStartTraseuRutier>" &
        "<locFinalTraseuRutier><locatie codJudet=""40"" denumireLocalitate=""Bucuresti"" denumireStrada=""Bd. Unirii""/></locFinalTraseuRutier>" &
        "<documenteTransport tipDocument=""30"" numarDocument=""AV-12"" dataDocument=""2025-03-15""/>" &
        "</notificare></eTransport>"

    ''' <summary>Loads the files as a drop on the main window does (bg_drag) into collection tip.</summary>
    Friend Shared Function Upload(pr As proces, tip As String, ParamArray files As String()) As String
        Dim e As New DoWorkEventArgs(New Object() {files.ToList, False, tip})
        pr.bg_drag(Nothing, e)
        Return e.Result
    End Function

    ''' <summary>Writes xml as file name in the test's folder and loads it into collection tip; its path.</summary>
    Private Shared Function Loaded(s As Setup, tip As String, name As String, xml As String) As String
        Dim f = Path.Combine(s.dir, name)
        File.WriteAllText(f, xml)
        Assert.Equal("", Upload(s.pr, tip, f))
        Return f
    End Function

    ''' <summary>The export settings: into folder, the XML files, or with pdf the PDFs instead.</summary>
    Friend Shared Function Settings(folder As String, Optional pdf As Boolean = False) As proces.oSy
        Return New proces.oSy With {.ie_folder = folder, .formfa = "{DEC}", .formtr = "{DEC}", .extxmls = Not pdf, .extzips = False, .extpdfs = pdf}
    End Function

    <Fact>
    Public Sub UploadedFilesComeBackIdentical()
        Using s As New Setup
            Dim fa = Loaded(s, "fa", "factura.xml", Invoice), tr = Loaded(s, "tr", "transport.xml", Transport)
            Dim f = Only(Of proces.oFa)(s.pr, "fa"), t = Only(Of proces.oTr)(s.pr, "tr")
            Assert.Equal("factura", f.filename)
            Dim out = Path.Combine(s.dir, "out")
            Dim rf = s.pr.export_fa(f, Settings(out), out)
            Dim rt = s.pr.export_tr(t, Settings(out), out)
            Assert.Equal("ok", rf(8))
            Assert.Equal(File.ReadAllBytes(fa), File.ReadAllBytes(rf(5)))
            Assert.Equal(File.ReadAllBytes(tr), File.ReadAllBytes(rt(5)))
        End Using
    End Sub

    <Fact>
    Public Sub InvoicePdfShowsPartiesAndTotal()
        Using s As New Setup
            Loaded(s, "fa", "factura.xml", Invoice)
            Dim text = PdfText(s.pr.export_fa(Only(Of proces.oFa)(s.pr, "fa"), Settings(s.dir, True), s.dir)(7))
            Has(text, "FACTURĂ", "FV-0042", "Furnizorul Test SRL", "Clientul Exemplu SA", "Scaun ergonomic", "2.499,00")
            Assert.DoesNotContain("nu a putut fi afișat", text)
        End Using
    End Sub

    <Fact>
    Public Sub TransportPdfShowsPartnerGoodsAndVehicle()
        Using s As New Setup
            Loaded(s, "tr", "transport.xml", Transport)
            Has(PdfText(s.pr.export_tr(Only(Of proces.oTr)(s.pr, "tr"), Settings(s.dir, True), s.dir)(7)),
                "Clientul Exemplu SA", "Scaune birou", "BV01ABC", "28.000,00", "Brașov")
        End Using
    End Sub

    ''' <summary>An ANAF receipt as text in a PDF: analyse_de reads index, date, form, period, CUI.</summary>
    <Fact>
    Public Sub ReceiptPdfIsReadByAnalyse()
        Using s As New Setup
            Dim pdf = Path.Combine(s.dir, "recipisa.pdf")
            MakePdf(pdf, "RECIPISA", "Index incarcare: 4821937 din 25.02.2025", "Ati depus D300 Decont de taxa pe valoarea adaugata",
                    "Perioada de raportare: 1/2025", "Cod de identificare fiscala: 1590082")
            Assert.Equal("", Upload(s.pr, "de", pdf))
            Dim de = Only(Of proces.oDe)(s.pr, "de")
            s.pr.analyse_de(de)
            Assert.Equal(4821937L, de.recip_id)
            Assert.Equal("D300", de.tip)
            Assert.Equal("2025.01", de.luna)
            Assert.Equal(1590082L, de.cui)
            Assert.Equal(New Date(2025, 2, 25), de.recip_data.toRomanianTime.Date)
        End Using
    End Sub
    ''' <summary>A PDF moved in (a drop with Move) whose SPV companion can't be read is stored nowhere, so it stays.</summary>
    <Fact>
    Public Sub MovedPdfWithAnUnreadableSpvStays()
        Using s As New Setup
            Dim pdf = Path.Combine(s.dir, "mesaj.pdf")
            MakePdf(pdf, "Mesaj SPV")
            File.WriteAllText(Path.Combine(s.dir, "mesaj.spv"), "")
            Dim e As New DoWorkEventArgs(New Object() {New List(Of String) From {pdf}, True, "de"})
            s.pr.bg_drag(Nothing, e)
            Assert.Contains("mesaj.pdf", CStr(e.Result))
            Assert.True(File.Exists(pdf))
        End Using
    End Sub
    ''' <summary>A request in the I/O folder for the latest invoice (ULTIM) is answered with it (bgt_folderio).</summary>
    <Fact>
    Public Sub IoFolderRequestForTheLatestInvoiceGetsIt()
        Using s As New Setup
            For Each id In {"FV-0041", "FV-0042"}
                s.pr.db.GetCollection(Of proces.oFa)("fa").InsertOne(New proces.oFa With {._id = ObjectId.GenerateNewId, .cui = 1590082, .fact_id = id, .stare_tip = 20})
            Next
            s.pr.mySet.iofolder = s.dir
            File.WriteAllText(Path.Combine(s.dir, "in_1.txt"), "F;1590082;;;;ULTIM;N" & Environment.NewLine)
            Worker(s.pr)
            Inv(s.pr, "bgt_folderio")
            Dim reply = File.ReadAllText(Path.Combine(s.dir, "out_1.txt"))
            Assert.Contains(";FV-0042;", reply)
            Assert.DoesNotContain("FV-0041", reply)
        End Using
    End Sub
    ''' <summary>
    ''' A monthly subscription from last month: bgt_facturare bills that month (fxml.genxml), with
    ''' the contract's pending activity of half an hour.
    ''' </summary>
    <Fact>
    Public Sub SubscriptionBecomesAnInvoice()
        Using s As New Setup
            Dim luna = Date.Today.AddMonths(-1).ToString("yyyy.MM")
            Dim client As New proces.oCf With {._id = 18547290, .firma = "Clientul Exemplu SA", .activa = True, .tiptva = 1, .adresa = "Municipiul Bucuresti, Sector 3, Bd. Unirii 1"}
            client.abos.Add("C-12", New proces.oAbo With {.furnizor = 1590082, .nume = "Abonament contabilitate", .val = 500D, .avans = False, .per = 1, .zi = 1, .luna_start = luna})
            s.pr.db.GetCollection(Of proces.oCf)("cf").InsertMany({client,
                New proces.oCf With {._id = 1590082, .firma = "Furnizorul Test SRL", .activa = True, .tiptva = 1, .adresa = "Jud. Brasov, Brasov, Str. Lunga nr. 5", .regcom = "J08/1/2000"}})
            s.pr.db.GetCollection(Of proces.oUp)("up").InsertOne(New proces.oUp With {._id = "gf", .stare_tip = 2})
            s.pr.db.GetCollection(Of proces.oAc)("ac").InsertOne(New proces.oAc With {.furnizor = 1590082, .cui = 18547290, .contract = "C-12", .activitate = "Consultanta", .um = "oră", .cant = 0.5D, .tarif = 100D, .stare_tip = 21})
            s.pr.cursvalutar("RON") = 1D ' as the exchange-rate job leaves it
            Worker(s.pr)
            Inv(s.pr, "bgt_facturare")
            Dim fa = Only(Of proces.oFa)(s.pr, "fa")
            Assert.Equal("C-12", fa.fact_ctr)
            Assert.Equal(654.5D, fa.fact_sum) ' (500 + 0.5 h x 100) + 19% VAT
            Assert.Equal(luna, s.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", 18547290L)).Single.abos("C-12").ult_luna)
            Dim pdf = Path.Combine(s.dir, "abonament.pdf")
            Call New exml(fa.file_XML, s.pr.db).buildFacturaPDF(pdf)
            Has(PdfText(pdf), "Furnizorul Test SRL", "Clientul Exemplu SA", "Abonament contabilitate", "654,50", "Brașov")
        End Using
    End Sub
    ''' <summary>
    ''' A one-off act dated later waits for its day, also when another act of the same company
    ''' gives an activity now: bgt_activitati creates it once its day has come.
    ''' </summary>
    <Fact>
    Public Sub OneOffActWaitsForItsDay()
        Using s As New Setup
            Dim client As New proces.oCf With {._id = 18547290, .firma = "Clientul Exemplu SA", .activa = True}
            Dim abo As New proces.oAbo With {.furnizor = 1590082, .nume = "Contabilitate"}
            abo.acts.Add(New proces.oAct With {.nume = "Bilant", .per = 1, .zi = 1})
            abo.acts.Add(New proces.oAct With {.nume = "Inventar", .per = -1, .data = Date.Today.AddDays(10)})
            client.abos.Add("C-12", abo)
            Dim cfc = s.pr.db.GetCollection(Of proces.oCf)("cf")
            cfc.InsertOne(client)
            s.pr.db.GetCollection(Of proces.oUp)("up").InsertOne(New proces.oUp With {._id = "gf", .stare_tip = 2})
            Worker(s.pr)
            Inv(s.pr, "bgt_activitati")
            Dim ac = s.pr.db.GetCollection(Of proces.oAc)("ac")
            Assert.Equal("Bilant", ac.Find(FilterDefinition(Of proces.oAc).Empty).Single.activitate)
            ' Its day comes.
            client = cfc.Find(Builders(Of proces.oCf).Filter.Eq("_id", 18547290L)).Single
            client.abos("C-12").acts(1).data = Date.Today
            cfc.ReplaceOne(Builders(Of proces.oCf).Filter.Eq("_id", 18547290L), client)
            Inv(s.pr, "bgt_activitati")
            Assert.Equal(1L, ac.CountDocuments(Builders(Of proces.oAc).Filter.Eq("activitate", "Inventar")))
        End Using
    End Sub
    ''' <summary>
    ''' A PDF queued for signing (tip SIGN) is signed by bgt_semnare with the company's certificate
    ''' (the test certificate, its token opened by tksetpin); pdfsig checks the signature.
    ''' </summary>
    <Fact>
    Public Sub SigningJobSignsAQueuedPdf()
        Using s As New Setup
            Dim cert = TestCert.Cert()
            Dim su = TestCert.Su
            ' The certificate as checkupdate keeps it once the user's store was read.
            CType(Fld(s.pr, "myCerts"), SortedDictionary(Of String, proces.oCert))(su) = New proces.oCert With {.sn = cert.SerialNumber, .su = su, .cert = cert, .pk = True, .va = True, .ex = cert.NotAfter}
            s.pr.tksetpin(su, "", True)
            s.pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(New proces.oCf With {._id = 1590082, .firma = "Alfa Test SRL", .cert = su})
            s.pr.mySet.tfolder = s.dir
            Dim pdf = Path.Combine(s.dir, "contract.pdf")
            MakePdf(pdf, "Contract de prestari servicii nr. 12")
            s.pr.db.GetCollection(Of proces.oDe)("de").InsertOne(New proces.oDe With {._id = ObjectId.GenerateNewId, .cui = 1590082, .tip = "SIGN", .luna = "2025.03", .filename = "contract", .soft = "1,100,100,300,150", .stare_tip = 1, .time_start = Date.UtcNow.AddMinutes(-1), .file_PDF = InGridFs(s.pr, pdf)})
            Worker(s.pr)
            Inv(s.pr, "bgt_semnare")
            Dim signed = Path.Combine(s.dir, "contract-semnat.pdf")
            Assert.True(File.Exists(signed), String.Join(" ", s.pr.db.GetCollection(Of proces.oDe)("de").Find(FilterDefinition(Of proces.oDe).Empty).ToList.Select(Function(x) x.stare_text)))
            Assert.Equal(0L, s.pr.db.GetCollection(Of proces.oDe)("de").CountDocuments(FilterDefinition(Of proces.oDe).Empty))
            Dim p = Process.Start(New ProcessStartInfo("pdfsig", """" & signed & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim o = p.StandardOutput.ReadToEnd() : p.WaitForExit()
            Assert.Contains("Signer Certificate Common Name: Test Belrilix", o)
            Assert.Contains("Signature Validation: Signature is Valid.", o)
            Assert.Contains("Contract de prestari servicii nr. 12", PdfText(signed))
        End Using
    End Sub
    ''' <summary>
    ''' The D394 check (Verificare D394): its partners are asked of the VAT registry (the web
    ''' stand-in's shipped companies) at the month's end and the report lists those with problems.
    ''' </summary>
    <Fact>
    Public Sub D394PartnersAreCheckedInTheVatRegistry()
        Using s As New Setup
            Assert.False(Environment.GetEnvironmentVariable("BELRILIX_TEST_HOSTS") Is Nothing, "needs the web stand-in (BELRILIX_TEST_HOSTS)")
            Dim xml = Path.Combine(s.dir, "d394.xml")
            File.WriteAllText(xml, "<?xml version=""1.0""?><declaratie394 xmlns=""mfp:anaf:dgti:d394:declaratie:v4"" luna=""3"" an=""2024"" cui=""1590082"" den=""TEST BELRILIX SRL"">" &
                "<op1 tip=""L"" tip_partener=""1"" cota=""19"" cuiP=""12345674"" denP=""ALFA CONSTRUCT"" nrFact=""2"" baza=""1000"" tva=""190""/>" &
                "<op1 tip=""L"" tip_partener=""1"" cota=""19"" cuiP=""27182818"" denP=""DELTA COMERT"" nrFact=""1"" baza=""500"" tva=""95""/>" &
                "<op1 tip=""A"" tip_partener=""1"" cota=""19"" cuiP=""31415920"" denP=""EPSILON SOFT"" nrFact=""1"" baza=""200"" tva=""38""/>" &
                "</declaratie394>")
            Dim e As New DoWorkEventArgs(xml)
            Try
                Inv(s.pr, "verificaretva_bw", Nothing, e)
            Catch ex As Win32Exception When ex.StackTrace.Contains("Process.Start")
                ' The written report is then opened, which Mono refuses here (see the README).
            End Try
            Dim text = PdfText(Path.Combine(s.dir, "d394.vtva.pdf"))
            Has(text, "1 12345674 ALFA CONSTRUCT L 19 1.000 190", "ACTIVĂ, TVA: DA", "INACTIVĂ din 2022-05-01, TVA: NU, inactiv;", "RADIATĂ, TVA: NU, TVA la încasare: radiat;")
            Assert.Matches("Neconcordan\w* g\w*site: 2", text)
        End Using
    End Sub
    ''' <summary>
    ''' The declarations list's search box (tbfilters) builds the filter with the project's
    ''' Extensions (Eq/Ne/Gte/Lte/In by field name); "Ascunde lista" hides what it lists
    ''' (Filter.In on _id, Update.Set "hide").
    ''' </summary>
    <Fact>
    Public Sub SearchFilterPicksTheDeclarationsThatAreHidden()
        Using s As New Setup
            Dim de = Function(cui As Long, tip As String, luna As String) New proces.oDe With {._id = ObjectId.GenerateNewId, .cui = cui, .tip = tip, .luna = luna, .stare_tip = 20, .firma = "F" & cui}
            Dim a = de(1590082, "D300", "2024.02"), b = de(1590082, "D300", "2024.03")
            Dim col = s.pr.db.GetCollection(Of proces.oDe)("de")
            col.InsertMany({a, b, de(1590082, "D300", "2024.05"), de(1590082, "D112", "2024.02"), de(18547290, "D300", "2024.02")})
            Dim search As New Form1.tbfilters(New RichTextBox With {.Name = "defsearch", .Text = "RO1590082 D300 2024.01-2024.03"})
            Using New Answers
                Dim main = MainForm()
                Inv(main, "AscundeLista_Click", Fld(main, "AscundeLista"), EventArgs.Empty)
            End Using
            Dim hidden = col.Find(Builders(Of proces.oDe).Filter.Eq("hide", True)).ToList.Select(Function(x) x._id).OrderBy(Function(x) x).ToArray
            Assert.Equal({a._id, b._id}.OrderBy(Function(x) x).ToArray, hidden)
        End Using
    End Sub
End Class

''' <summary>What the job tests share: private members by reflection, PDFs made and read.</summary>
Friend Module JobKit
    Private Const All As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>A field or property of any visibility (WithEvents controls are properties).</summary>
    Function Fld(o As Object, name As String) As Object
        Dim t = o.GetType
        While t IsNot Nothing
            Dim p = t.GetProperty(name, All Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(o)
            Dim f = t.GetField(name, All Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        End While
        Throw New MissingMemberException(o.GetType.Name, name)
    End Function

    Sub SetFld(o As Object, name As String, v As Object)
        Dim t = o.GetType
        While t IsNot Nothing
            Dim p = t.GetProperty(name, All Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(o, v) : Return
            Dim f = t.GetField(name, All Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then f.SetValue(o, v) : Return
            t = t.BaseType
        End While
        Throw New MissingMemberException(o.GetType.Name, name)
    End Sub

    ''' <summary>Calls a method of any visibility; exceptions come out unwrapped.</summary>
    Function Inv(o As Object, name As String, ParamArray args As Object()) As Object
        Dim m = o.GetType.GetMethods(All).First(Function(x) x.Name = name AndAlso x.GetParameters.Length = args.Length)
        Try
            Return m.Invoke(o, args)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    '''<summary>
    ''' Stops pr's job sequencer (Setup does, after init): the licence check that init queued would otherwise run in the
    ''' message loop of a later modal window (and end the process); the tests stay behind it.
    '''</summary>
    Sub Quiet(pr As proces)
        If pr Is Nothing Then Exit Sub
        CType(Fld(pr, "tm"), Windows.Forms.Timer).Enabled = False
        SetFld(pr, "nextoperation", "")
    End Sub

    '''<summary>
    ''' Disarms every WinForms timer still pending from earlier tests (Mono's X11 driver keeps
    ''' them): each Setup's init queues the licence check on its proces's sequencer timer, which
    ''' would fire in the first message loop of a later test, show Dialog3 and end the process.
    '''</summary>
    Sub Isolate()
        Dim drv = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUI").GetField("driver", All).GetValue(Nothing)
        If drv Is Nothing Then Exit Sub
        Dim lists As New List(Of ArrayList)
        Dim un = drv.GetType.GetField("unattached_timer_list", All)
        If un IsNot Nothing Then lists.Add(un.GetValue(drv))
        Dim mq = drv.GetType.GetField("MessageQueues", All)
        If mq IsNot Nothing Then lists.AddRange(CType(mq.GetValue(drv), Hashtable).Values.Cast(Of Object).Select(Function(q) CType(Fld(q, "timer_list"), ArrayList)))
        For Each t In lists.Where(Function(l) l IsNot Nothing).SelectMany(Function(l) l.ToArray).OfType(Of Windows.Forms.Timer).ToList
            t.Enabled = False
        Next
    End Sub

    ''' <summary>The program's main window (its default instance, My.Forms.Form1).</summary>
    Function MainForm() As Form1
        Return DefaultForm("Form1")
    End Function

    ''' <summary>A form's default instance (My.Forms), as the program reaches its dialogs.</summary>
    Function DefaultForm(name As String) As Form
        Return Fld(DefaultForms(), name)
    End Function

    ''' <summary>My.Forms, the program's default instances (one set per thread).</summary>
    Function DefaultForms() As Object
        Return GetType(Form1).Assembly.GetType("ixvebex.My.MyProject").GetProperty("Forms", All).GetValue(Nothing)
    End Function

    ''' <summary>A worker of the main loop, as the job sequencer starts it.</summary>
    Sub Worker(pr As proces)
        SetFld(pr, "bgt", New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True})
    End Sub

    ''' <summary>Lets the message loop run until done() or the time is out.</summary>
    Function Pump(done As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until = Date.Now.AddSeconds(seconds)
        While Not done() AndAlso Date.Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return done()
    End Function

    Sub MakePdf(path As String, ParamArray lines As String())
        Dim doc As New iTextSharp.text.Document
        Using fs As New FileStream(path, FileMode.Create)
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, fs)
            doc.Open()
            For Each l In lines
                doc.Add(New iTextSharp.text.Paragraph(l))
            Next
            doc.Close()
        End Using
    End Sub

    ''' <summary>A file put in the database's GridFS, as the program keeps its documents' PDFs; its id.</summary>
    Function InGridFs(pr As proces, path As String) As ObjectId
        Using fs = File.OpenRead(path)
            Return New GridFSBucket(pr.db).UploadFromStream(System.IO.Path.GetFileName(path), fs)
        End Using
    End Function

    ''' <summary>The one document of collection name.</summary>
    Function Only(Of T)(pr As proces, name As String) As T
        Return pr.db.GetCollection(Of T)(name).Find(FilterDefinition(Of T).Empty).Single
    End Function

    ''' <summary>Asserts that text contains each of parts.</summary>
    Sub Has(text As String, ParamArray parts As String())
        For Each p In parts
            Assert.Contains(p, text, StringComparison.Ordinal) ' Mono's culture comparison skips ș and ț
        Next
    End Sub

    ''' <summary>The text of a PDF as pdftotext (poppler-utils) gives it, spaces collapsed.</summary>
    Function PdfText(path As String) As String
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & path.Replace("\", "/") & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim t = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Assert.True(p.ExitCode = 0, "pdftotext failed on " & path & ": " & p.StandardError.ReadToEnd())
        Return Text.RegularExpressions.Regex.Replace(t, "[ \t]+", " ")
    End Function
End Module
