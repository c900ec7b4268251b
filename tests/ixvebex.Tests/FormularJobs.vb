Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' The jobs that fill or stamp a PDF: an editable ANAF form (XFA) filled from the company's data or
''' from a stored declaration, the F4109 form made from an SPV message, and the company's name
''' stamped on a declaration and a receipt before they are printed. Each result is opened again.
''' </summary>
Public Class FormularJobs
    ''' <summary>An editable form as ANAF publishes it: a PDF whose AcroForm holds the XFA, data given.</summary>
    Friend Shared Function Xfa(data As String) As Byte()
        Dim xdp = "<xdp:xdp xmlns:xdp=""http://ns.adobe.com/xdp/""><xfa:datasets xmlns:xfa=""http://www.xfa.org/schema/xfa-data/1.0/""><xfa:data>" &
            data & "</xfa:data></xfa:datasets></xdp:xdp>"
        Dim ms As New MemoryStream
        Dim d As New Document
        Dim w = PdfWriter.GetInstance(d, ms)
        d.Open()
        d.Add(New Paragraph("Formular"))
        Dim af As New PdfDictionary
        af.Put(PdfName.FIELDS, New PdfArray)
        af.Put(PdfName.XFA, w.AddToBody(New PdfStream(Encoding.UTF8.GetBytes(xdp))).IndirectReference)
        w.ExtraCatalog.Put(PdfName.ACROFORM, af)
        d.Close()
        Return ms.ToArray
    End Function

    ''' <summary>The XFA data of a PDF, read back.</summary>
    Private Function XfaData(pdf As String) As XmlDocument
        Dim r As New PdfReader(pdf)
        XfaData = r.AcroFields.Xfa.DomDocument
        r.Close()
    End Function

    Private Function Val(x As XmlDocument, tag As String) As String
        Return String.Join("|", x.GetElementsByTagName(tag).Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Function

    Private Function Firma(pr As proces) As proces.oCf
        Dim cf As New proces.oCf With {._id = 1590082, .firma = "TEST BELRILIX SRL", .rep = "Popescu Ion", .repfun = "Administrator", .tel = "0264123456,0740000000",
            .adresa = "Cluj, Mun. Cluj-Napoca, Str. Memorandumului, Nr.28, Bl. A, Sc. 1, Et. 2, Ap. 5", .caen = 692, .tiptva = 1}
        cf.vector.Add(New proces.oVect With {.cat = 0, .obe = "1234567890", .nue = "Magazin Centru", .luna_start = "2024.01"})
        pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(cf)
        Return cf
    End Function

    ''' <summary>
    ''' formular_bw as Dialog16 and the declarations' menu start it, on the D100 of the update
    ''' server's forms.txt: its template from the forms' page, its XML model from the update server.
    ''' </summary>
    <Fact>
    Public Sub FormFilledFromCompanyOrCopiedFromDeclaration()
        Using s As New Setup
            ServerJobs.UpdateCheck(s.pr)
            Firma(s.pr)
            Dim fo = s.pr.formulare.First(Function(o) o.tip = "D100")

            ' From the company's data.
            Dim f As New proces.oFormular With {.formId = fo, .cui = 1590082, .luna = "2025.02", .out = Path.Combine(s.dir, "d100.pdf")}
            AnafJobs.Run(s.pr, "formular_bw", Nothing, New DoWorkEventArgs(f))
            Assert.True(f.ok, f.msg)
            ' Filled in append mode: the template's bytes come first, unchanged.
            Dim model = File.ReadAllBytes(s.pr.AppData & "formulare\" & fo.file)
            Assert.Equal(model, File.ReadAllBytes(f.out).Take(model.Length).ToArray)
            Dim x = XfaData(f.out)
            Assert.Equal({"RO1590082", "TEST BELRILIX SRL", "Cluj", "Mun. Cluj-Napoca", "Memorandumului", "28", "5", "0264123456", "0692", "Popescu", "Ion", "2025", "02"},
                         {"cif", "den", "judet", "loc", "str", "nr", "ap", "tel", "caen", "nume", "prenume", "an", "luna"}.Select(Function(t) Val(x, t)).ToArray)

            ' From a stored declaration of the same form version: its XFA data.
            Dim bucket As New GridFSBucket(s.pr.db)
            Dim de As New proces.oDe With {.firma = "TEST BELRILIX SRL", .cui = 1590082, .luna = "2025.01", .tip = "D100", .soft = "D100_A1.0.5",
                .file_XFA = bucket.UploadFromBytes("d100.xml", Encoding.UTF8.GetBytes("<form1><cif>1590082</cif><suma>1234</suma></form1>"))}
            f = New proces.oFormular With {.formId = fo, .copyDe = de, .out = Path.Combine(s.dir, "copie.pdf")}
            AnafJobs.Run(s.pr, "formular_bw", Nothing, New DoWorkEventArgs(f))
            Assert.True(f.ok, f.msg)
            Assert.Equal("1234", Val(XfaData(f.out), "suma"))

            ' A declaration of another form version is not copied.
            de.soft = "D100_A2.0.0"
            f = New proces.oFormular With {.formId = fo, .copyDe = de, .out = Path.Combine(s.dir, "veche.pdf")}
            AnafJobs.Run(s.pr, "formular_bw", Nothing, New DoWorkEventArgs(f))
            Assert.False(f.ok)
            Assert.EndsWith("(2), față de ultima versiune disponibilă (1)", f.msg)
            Assert.False(File.Exists(f.out))
        End Using
    End Sub

    ''' <summary>
    ''' SPV's "Generează F4109" (a4109dinspv): the AMEF's NUI and month read from the message's PDF
    ''' fill the latest F4109 form of forms.txt, written to the output folder.
    ''' </summary>
    <Fact>
    Public Sub F4109FromSpvMessage()
        Using s As New Setup
            Firma(s.pr)
            ServerJobs.UpdateCheck(s.pr)
            s.pr.mySet.tfolder = s.dir
            Dim msg = Path.Combine(s.dir, "notificare.pdf")
            MakePdf(msg, "Notificare privind AMEF neutilizate", "NUI: 1234567890", "Perioada: ianuarie 2025")
            Dim sp As New proces.oSp With {.cui = 1590082, .file_PDF = New GridFSBucket(s.pr.db).UploadFromBytes("notificare.pdf", File.ReadAllBytes(msg))}
            Using a As New Answers
                Try
                    s.pr.a4109dinspv(sp)
                Catch ex As Win32Exception When ex.StackTrace.Contains("Process.Start")
                    ' The written form is then opened, which Mono refuses here (see the README).
                End Try
                Assert.Empty(a.Seen)
            End Using
            Dim x = XfaData(Path.Combine(s.dir, "F4109_1590082_2025.01.pdf"))
            Assert.Equal({"1590082", "TEST BELRILIX SRL", "2025", "1", "1", "1234567890", "Popescu Ion|TEST BELRILIX SRL"},
                         {"cif", "denDS", "an_r", "luna_r", "totalPlata_A", "nrAmef", "denAdmin"}.Select(Function(t) Val(x, t)).ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' "Generează" in Dialog9 ("Document de plată") as tip, for a D112 of the company with these
    ''' obligations: the files written.
    ''' </summary>
    Private Function Dialog9Files(s As Setup, tip As String, ParamArray plati As proces.oPlata()) As List(Of String)
        ServerJobs.UpdateCheck(s.pr)
        Dim cf = Firma(s.pr)
        cf.trez = "703" : cf.activa = True : cf.iban.Add("RO65TREZ7035069XXX001234")
        s.pr.db.GetCollection(Of proces.oCf)("cf").ReplaceOne(Builders(Of proces.oCf).Filter.Eq("_id", cf._id), cf)
        Dim de As New proces.oDe With {._id = ObjectId.GenerateNewId, .cui = 1590082, .firma = cf.firma, .tip = "D112", .luna = "2024.05", .stare_tip = 20}
        de.plati.AddRange(plati)
        s.pr.db.GetCollection(Of proces.oDe)("de").InsertOne(de)
        Using d As New Dialog9 With {.myDe = de}, a As New Answers(d)
            d.Show()
            CType(Fld(d, "ftip"), ComboBox).SelectedValue = tip
            Try
                Inv(d, "genereaza", Fld(d, "btngenPDF"), EventArgs.Empty)
            Catch ex As Win32Exception When ex.StackTrace.Contains("Process.Start")
                ' The written order is then opened, which Mono refuses here (see the README).
            End Try
            Assert.Empty(a.Seen)
            Return CType(Fld(d, "opfv"), opfvls).fls
        End Using
    End Function

    ''' <summary>
    ''' A D112's "Document de plată" (Dialog9) as an electronic multiple order: the latest F1129 of
    ''' forms.txt filled from the company's treasury account to the account that trez_obl names for
    ''' the obligations, in the company's treasury.
    ''' </summary>
    <Fact>
    Public Sub Dialog9FillsTheF1129ForADeclaration()
        Using s As New Setup
            Dim fls = Dialog9Files(s, "OPME",
                New proces.oPlata With {.cui = 1590082, .buget = "5503XXXXXX", .oblig = "602", .val = 1000},
                New proces.oPlata With {.cui = 1590082, .buget = "5503XXXXXX", .oblig = "480", .val = 225})
            Dim x = XfaData(fls.Single)
            Assert.Equal({"1590082", "TEST BELRILIX SRL", "F1129_A1.0.0", "1225.00"}, {"cif", "DenPlatitor", "universalCode", "Suma_opm"}.Select(Function(t) Val(x, t)))
            ' The template's empty row first, then the obligations summed per account (the company's default).
            Assert.Equal({"|RO65TREZ7035069XXX001234", "|RO97TREZ7035502XXXXXXXXX", "|Trezorerie Sector 3", "|1225.00", "|Cont unic pentru plata impozitelor taxelor i contribu ii"},
                         {"IbanPlatitor", "IbanBeneficiar", "DenBancaTrez", "SumaOp", "Explicatii"}.Select(Function(t) Val(x, t)))
        End Using
    End Sub

    ''' <summary>
    ''' The same "Document de plată" as a payment order (OP): the sum with its cents and in words.
    ''' </summary>
    <Fact>
    Public Sub Dialog9WritesThePaymentOrderSumInWords()
        Using s As New Setup
            Dim text = PdfText(Dialog9Files(s, "OP", New proces.oPlata With {.cui = 1590082, .buget = "5503XXXXXX", .oblig = "602", .val = 1001.5D}).Single)
            Assert.Contains("1001,50", text)
            Assert.Contains("unamieunulei,50bani", text)
        End Using
    End Sub

    ''' <summary>
    ''' print_decl and print_recip as the print menu and bgt_recipisa queue them: with firecip (the
    ''' default) an A4200's PDF and receipt get the company and the cash register's name stamped at
    ''' the top; with thepr the receipt is redrawn for the thermal printer's paper.
    ''' </summary>
    <Fact>
    Public Sub DeclarationAndReceiptStampedForPrinting()
        Using s As New Setup
            Firma(s.pr)
            Dim bucket As New GridFSBucket(s.pr.db)
            Dim d = Path.Combine(s.dir, "d.pdf"), r = Path.Combine(s.dir, "r.pdf")
            MakePdf(d, "Declaratie A4200")
            MakePdf(r, " ", " ", " ", "Recipisa A4200") ' the stamp goes above the text
            Dim de As New proces.oDe With {._id = ObjectId.GenerateNewId, .firma = "TEST BELRILIX SRL", .cui = 1590082, .tip = "A4200", .amef = "1234567890",
                .file_PDF = bucket.UploadFromBytes("d.pdf", File.ReadAllBytes(d)), .file_recip = bucket.UploadFromBytes("r.pdf", File.ReadAllBytes(r))}
            Dim q = s.pr.db.GetCollection(Of oPr)("pr")
            Dim Tiparit = Function(nume As String) As String
                              Dim job = q.Find(Builders(Of oPr).Filter.Empty).SortByDescending(Function(j) j._id).First
                              Assert.True(job.delete)
                              Dim f = Path.Combine(s.dir, nume)
                              File.WriteAllBytes(f, bucket.DownloadAsBytes(job.file_PDF))
                              Return f
                          End Function

            s.pr.print_decl(de)
            Dim text = PdfText(Tiparit("decl.pdf"))
            Assert.Contains("TEST BELRILIX SRL - Magazin Centru", text)
            Assert.Contains("Declaratie A4200", text)

            s.pr.print_recip(de)
            text = PdfText(Tiparit("recip.pdf"))
            Assert.Contains("TEST BELRILIX SRL - Magazin Centru", text)
            Assert.Contains("Recipisa A4200", text)

            s.pr.mySet.thepr = True
            s.pr.print_recip(de)
            Dim t = Tiparit("termic.pdf")
            text = PdfText(t)
            Assert.Contains("TEST BELRILIX SRL - Magazin Centru", text)
            Assert.Contains("Recipisa A4200", text)
            Dim rd As New PdfReader(t)
            Assert.Equal(136, CInt(rd.GetPageSize(1).Height)) ' 48 mm of paper
            rd.Close()
        End Using
    End Sub
End Class
