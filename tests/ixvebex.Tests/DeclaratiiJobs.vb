Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

Public Class DeclaratiiJobs
    ''' <summary>A PDF with one line of text and, when given, an attached file.</summary>
    Private Function Pdf(text As String, Optional fn As String = "", Optional xml As String = "") As Byte()
        Dim ms As New MemoryStream
        Dim d As New Document
        Dim w = PdfWriter.GetInstance(d, ms)
        d.Open()
        d.Add(New Paragraph(text))
        If fn <> "" Then w.AddFileAttachment(PdfFileSpecification.FileEmbedded(w, fn, fn, Encoding.UTF8.GetBytes(xml)))
        d.Close()
        Return ms.ToArray
    End Function

    ''' <summary>A signed and checked D100 as bgt_verificare leaves it: due for bgt_transmite.</summary>
    Private Function Depune(pr As proces, pdf As Byte()) As ObjectId
        Dim de As New proces.oDe With {._id = ObjectId.GenerateNewId, .firma = "TEST BELRILIX SRL", .cui = 1590082, .luna = "2025.02", .tip = "D100",
            .stare_tip = 3, .stare_text = "Așteaptă transmiterea", .time_start = Date.Now, .usn = pr.myUsername}
        de.file_PDF = New GridFSBucket(pr.db).UploadFromBytes(de._id.ToString & ".pdf", pdf)
        pr.db.GetCollection(Of proces.oDe)("de").InsertOne(de)
        Return de._id
    End Function

    Private Function D100() As Byte()
        Return Pdf("D100 TEST BELRILIX SRL", "D100_1590082.xml", "<?xml version=""1.0""?><declaratie100 xmlns=""mfp:anaf:dgti:d100:declaratie:v2"" luna=""2"" an=""2025"" cui=""1590082"" den=""TEST BELRILIX SRL""/>")
    End Function

    Private Function De(pr As proces) As proces.oDe
        Return pr.db.GetCollection(Of proces.oDe)("de").Find(Builders(Of proces.oDe).Filter.Empty).First
    End Function

    ''' <summary>The next poll, once its time_start has come.</summary>
    Private Sub Scadent(pr As proces)
        pr.db.GetCollection(Of proces.oDe)("de").UpdateMany(Builders(Of proces.oDe).Filter.Empty, Builders(Of proces.oDe).Update.Set("time_start", Date.Now.AddMinutes(-1)))
    End Sub

    <Fact>
    Public Sub UploadStateAndReceipt()
        Using s As New Setup
            AnafJobs.Firma(s.pr, AnafJobs.Start(s.pr))
            Depune(s.pr, D100())
            AnafJobs.Run(s.pr, "bgt_transmite")
            Dim d = De(s.pr)
            Assert.Equal(4, d.stare_tip)
            Assert.True(d.recip_id > 0)

            Scadent(s.pr)
            AnafJobs.Run(s.pr, "bgt_stare")
            Assert.Equal("Așteaptă recipisa", De(s.pr).stare_text)

            AnafJobs.Run(s.pr, "bgt_recipisa")
            d = De(s.pr)
            Assert.Equal("Recipisa OK", d.stare_text)
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptFromSpvIsLinked()
        Using s As New Setup
            AnafJobs.Firma(s.pr, AnafJobs.Start(s.pr))
            Depune(s.pr, D100())
            AnafJobs.Run(s.pr, "bgt_transmite")
            AnafJobs.Asteapta(s.pr)
            AnafJobs.Run(s.pr, "bgt_spvupdate")
            AnafJobs.Run(s.pr, "bgt_spvdescarca")
            Dim d = De(s.pr)
            Assert.Equal("Recipisă descărcată din SPV", d.stare_text)
            ' The receipt message is removed once linked; bgt_recipisa only analyses it.
            Assert.Equal(0L, s.pr.db.GetCollection(Of proces.oSp)("sp").CountDocuments(Builders(Of proces.oSp).Filter.Eq("tip", "RECIPISA")))
            AnafJobs.Run(s.pr, "bgt_recipisa")
            Assert.Equal(20, De(s.pr).stare_tip)
        End Using
    End Sub

    <Fact>
    Public Sub UploadWithoutDeclarationIsRefused()
        Using s As New Setup
            AnafJobs.Firma(s.pr, AnafJobs.Start(s.pr))
            Depune(s.pr, Pdf("fara declaratie"))
            AnafJobs.Run(s.pr, "bgt_transmite")
            Assert.Equal(14, De(s.pr).stare_tip)
            Assert.Equal("Server ANAF: Fisierul nu contine o declaratie", De(s.pr).stare_text)
        End Using
    End Sub

    ''' <summary>The representative's confirmation as Dialog4 keeps it (XFA data with the five tags).</summary>
    Private Function Confirmare() As Byte()
        Return FormularJobs.Xfa("<form1><PRENUME2>Ion</PRENUME2><NUME2>Popescu</NUME2><CNP2>1800101221144</CNP2><DATA_CONFIRMARE>10/01/2025</DATA_CONFIRMARE><NR_CERTIF>AB 123</NR_CERTIF></form1>")
    End Function

    ''' <summary>
    ''' A signer model made in the settings (Dialog5 > Signer) from a sample PDF offers the fiscal
    ''' codes and amounts of its text (reo_acccif, reo_accsum). A PDF of that kind is then queued by
    ''' analyse_de for signing for the company whose code stands at the model's place, and the mass
    ''' e-mail dialog (Dialog14) attaches it to that company with the chosen amount as {SUM}.
    ''' </summary>
    <Fact>
    Public Sub SignerModelFindsTheCompanyAndTheSum()
        Using s As New Setup
            s.pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(New proces.oCf With {._id = 18547290, .firma = "Clientul Exemplu SA", .activa = True})
            s.pr.set_load_db()
            Dim model = Path.Combine(s.dir, "model.pdf"), doc = Path.Combine(s.dir, "decont.pdf")
            MakePdf(model, "DECONT SERVICII CONTABILE", "Client: CIF RO 1590082", "Abonament 1.234,56 lei, total de plata 1,469.13 lei")
            MakePdf(doc, "DECONT SERVICII CONTABILE", "Client: CIF RO 18547290", "Abonament 2.000,00 lei, total de plata 2,380.00 lei")
            Using a As New Answers
                Dim d = DialogJobs.Settings5(a)
                a.Keep(d)
                SetFld(d, "mdPDF", model)
                Inv(d, "acc_edit", "")
                Dim cifs As ComboBox = Fld(d, "acccifcrt"), sume As ComboBox = Fld(d, "accsumcrt")
                Assert.Equal({"", "1590082"}, cifs.Items.Cast(Of String))
                Assert.Equal({"", "1.234,56", "1,469.13"}, sume.Items.Cast(Of String))
                cifs.Text = "1590082" : sume.SelectedIndex = 2
                CType(Fld(d, "acctip"), ComboBox).Text = "DECONT SERVICII CONTABILE"
                CType(Fld(d, "accnume"), TextBox).Text = "Decont lunar"
                Inv(d, "btnsaveacc_Click", Nothing, EventArgs.Empty)
                DialogJobs.Save5(d)
                Assert.Empty(a.Seen)
            End Using
            s.pr.set_load_db() ' as start2 does once the settings are saved
            DocumentJobs.Upload(s.pr, "de", doc)
            Dim dc = De(s.pr)
            s.pr.analyse_de(dc)
            Assert.Equal(18547290L, dc.cui)
            Assert.Equal("SIGN", dc.tip)
            Using d As New Dialog14 With {.cuis = New List(Of Long) From {18547290}}
                d.Show()
                Dim e As New DoWorkEventArgs(New Object() {s.pr, New List(Of String) From {doc}})
                Inv(d, "addpdf_bw", Nothing, e)
                Assert.Equal("", e.Result)
                Assert.Equal(2380D, CType(Fld(d, "sums"), Dictionary(Of Long, Decimal))(18547290))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub F150RegistrationAndCompaniesPerCertificate()
        Using s As New Setup
            Dim su = AnafJobs.Start(s.pr)
            ' The F150 template (f150.pdf, a blank page) from the update server.
            ServerJobs.UpdateCheck(s.pr)
            Dim f As New proces.oF150 With {.confirmare = New GridFSBucket(s.pr.db).UploadFromBytes("Ion Popescu_conf.pdf", Confirmare()),
                .cif = "1590082", .nume = "TEST BELRILIX SRL", .adresa = "Cluj, Cluj-Napoca, Str. Memorandumului 28", .reprezentant = "Ion Popescu", .functie = "Administrator"}
            Dim e As New DoWorkEventArgs(f)
            AnafJobs.Run(s.pr, "f150_bw", Nothing, e)
            ' The answer carried the request number and the eight cells: the form is being filled.
            Assert.DoesNotContain("ANAF", f.msg)
            Assert.True(File.Exists(s.pr.AppData & "temp\F150-1590082.pdf"), f.msg)
            ' The template stamped with the registered data: request number, the answer's cells, the representative.
            Dim t = PdfText(s.pr.AppData & "temp\F150-1590082.pdf")
            Assert.Matches("^\s*15\d{7}\s", t) ' the request number, at the top
            Has(t, "TEST BELRILIX SRL", "1590082", "Ion Popescu", "1800101221144", "AB 123", "10/01/2025", "Cluj, Cluj-Napoca, Str. Memorandumului 28", "Administrator")

            AnafJobs.Run(s.pr, "bgt_certs")
            Dim cf = s.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", 1590082L)).FirstOrDefault
            Assert.NotNull(cf)
            Assert.True(cf.spv)
            Assert.Equal(su, cf.cert)
        End Using
    End Sub

    ''' <summary>Two certificates that both list a company not yet stored: bgt_certs adds it once.</summary>
    <Fact>
    Public Sub CompanyListedByTwoCertificatesIsAdded()
        Using s As New Setup
            Dim su = AnafJobs.Start(s.pr)
            ' A second certificate with rights on the same companies (the stand-in knows one).
            Dim mc As SortedDictionary(Of String, proces.oCert) = AnafJobs.Camp(s.pr, "myCerts")
            mc("Z " & su) = New proces.oCert With {.sn = mc(su).sn, .su = "Z " & su, .ii = mc(su).ii, .ex = mc(su).ex, .cert = mc(su).cert, .pk = True, .va = True}
            AnafJobs.Run(s.pr, "bgt_certs")
            Dim cf = s.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", 1590082L)).FirstOrDefault
            Assert.NotNull(cf)
            Assert.True(cf.spv)
        End Using
    End Sub
End Class
