Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports System.Security.Cryptography.X509Certificates
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text.pdf
Imports Xunit

''' <summary>
''' What the tests of the token, signing, printing and start jobs share besides JobKit: starting
''' behind the licence check with the test certificate, and the stand-ins' folder.
''' </summary>
Friend Module Behind
    ''' <summary>
    ''' Behind the licence check: the test certificate in the user's store, taken from there as
    ''' initc lists it (initc itself ends in the licence dialog, whose server's stand-in refuses),
    ''' granted as a licence would grant it (va) and kept as checkupdate keeps it, with the
    ''' settings that start2 loads first. Returns the certificate's key in myCerts (its subject).
    ''' </summary>
    Public Function Licensed(pr As proces) As String
        Dim t = TestCert.InStore()
        Dim my As IDictionary = Fld(pr, "myCerts")
        my.Clear()
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        If store.Certificates.Find(X509FindType.FindByThumbprint, t.Thumbprint, False).Count = 0 Then
            ' Mono keeps the user's store (and keys) where this process first opened it, under the
            ' XDG_CONFIG_HOME of an earlier test: the certificate and its key go there.
            Dim root = Path.GetFullPath(Path.Combine(Fld(Fld(store, "store"), "_storePath"), "..", "..", ".."))
            For Each a In {"-add -c My cert.cer", "-importKey -c -p " & TestCert.Password & " My test.pfx"}
                Dim i As New ProcessStartInfo("certmgr", a) With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(TestCert.Pfx), .RedirectStandardOutput = True}
                i.EnvironmentVariables("XDG_CONFIG_HOME") = root
                Dim p = Process.Start(i)
                p.StandardOutput.ReadToEnd()
                p.WaitForExit()
            Next
            store.Close()
            store.Open(OpenFlags.ReadOnly)
        End If
        Dim c = store.Certificates.Find(X509FindType.FindByThumbprint, t.Thumbprint, False)(0)
        store.Close()
        Dim su = TestCert.Su
        my.Add(su, New oCert With {.sn = c.SerialNumber, .su = su, .ii = c.GetNameInfo(X509NameType.SimpleName, True), .ex = c.NotAfter, .cert = c, .pk = c.HasPrivateKey, .ca = True, .va = True})
        pr.set_load_db()
        Return su
    End Function

    ''' <summary>The repository, where the stand-ins are.</summary>
    Public Function Repo() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(d, "stubs", "print"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function
End Module

''' <summary>The signing jobs: a dropped declaration validated, turned into PDF, signed, queued and uploaded; the PIN.</summary>
Public Class SemnareJobs
    Private Const decl As String = "<?xml version=""1.0"" encoding=""UTF-8""?><declaratie100 xmlns=""mfp:anaf:dgti:d100:declaratie:v3"" luna=""3"" an=""2025"" cui=""1590082"" den=""Firma Test""><obligatie cod_oblig=""102"" cod_bugetar=""20470101XX"" suma_plata=""100""/></declaratie100>"
    ''' <summary>A D112: its namespace names the form declaratie_unica, which the program calls D112.</summary>
    Private Const d112 As String = "<?xml version=""1.0"" encoding=""UTF-8""?><declaratieUnica xmlns=""mfp:anaf:dgti:declaratie_unica:declaratie:v9"" luna_r=""03"" an_r=""2025""><angajator cif=""1590082"" den=""Firma Test""><angajatorA A_codOblig=""602"" A_codBugetar=""5503XXXXXX"" A_plata=""100""/></angajator></declaratieUnica>"
    ''' <summary>A balance sheet (S1002), a type the BIL report looks for among the uploads.</summary>
    Private Const s1002 As String = "<?xml version=""1.0"" encoding=""UTF-8""?><s1002 xmlns=""mfp:anaf:dgti:s1002:declaratie:v1"" an=""2024"" luna=""12"" cui=""1590082"" den=""Firma Test""/>"

    ''' <summary>The company of the declaration, signing with the given certificate.</summary>
    Private Sub Firma(s As Setup, key As String)
        s.pr.db.GetCollection(Of oCf)("cf").InsertOne(New oCf With {._id = 1590082, .firma = "Firma Test", .cert = key})
    End Sub

    ''' <summary>
    ''' A declaration dropped in the import folder, with the validator that the update check
    ''' installed from the tax authority's catalogue: validated, turned into PDF, signed, checked
    ''' and uploaded.
    ''' </summary>
    <Theory>
    <InlineData("D100", decl)>
    <InlineData("D112", d112)>
    <InlineData("S1002", s1002)>
    Public Sub DroppedXmlIsValidatedSignedAndUploaded(tip As String, xml As String)
        Using s As New Setup
            ServerJobs.UpdateCheck(s.pr)
            Dim key = Licensed(s.pr)
            Assert.Equal("", s.pr.tksetpin(key, "1234"))
            Firma(s, key)
            Dim import = Path.Combine(s.dir, "import")
            Directory.CreateDirectory(import)
            File.WriteAllText(Path.Combine(import, tip & ".xml"), xml)
            s.pr.mySet.sfolder = import
            Worker(s.pr)
            Inv(s.pr, "bgt_findnew")
            Inv(s.pr, "bgt_analysenew")
            Dim de = s.pr.db.GetCollection(Of oDe)("de")
            Assert.Equal("Așteaptă semnarea", de.Find(Function(x) True).First.stare_text)
            Inv(s.pr, "bgt_semnare")
            Assert.Equal("Așteaptă verificarea", de.Find(Function(x) True).First.stare_text)
            Inv(s.pr, "bgt_verificare")
            Dim d = de.Find(Function(x) True).First
            Assert.Equal("Așteaptă transmiterea", d.stare_text)
            Assert.Equal(3, d.stare_tip)
            ' The signed PDF: the validator's page with the declaration attached, and a signature
            ' by the test certificate that verifies.
            Dim r As New PdfReader(New GridFSBucket(s.pr.db).DownloadAsBytes(d.file_PDF))
            Dim names = r.AcroFields.GetSignatureNames
            Assert.Equal(1, names.Count)
            Dim sig = r.AcroFields.VerifySignature(names(0))
            Assert.True(sig.Verify())
            Assert.Equal(TestCert.Cert.SerialNumber.TrimStart("0"c), sig.SigningCertificate.SerialNumber.ToString(16).ToUpper)
            Assert.Equal(xml, s.pr.extract_xml(r))
            ' The upload stand-in reads the declaration attached to the PDF and answers its index.
            Inv(s.pr, "bgt_transmite")
            d = de.Find(Function(x) True).First
            Assert.Equal(4, d.stare_tip)
            Assert.True(d.recip_id > 0)
        End Using
    End Sub

    <Fact>
    Public Sub PinSetInDialog1IsSavedAndUsed()
        Using s As New Setup
            Dim key = Licensed(s.pr), sn = TestCert.Cert.SerialNumber
            Dim d1 = DefaultForm("Dialog1")
            Dim fcert As ComboBox = Fld(d1, "fcert"), fpin As TextBox = Fld(d1, "fpin")
            fcert.Items.Add(key)
            fcert.SelectedItem = key
            fpin.Text = "1234"
            Inv(d1, "btnpin_Click", Fld(d1, "btnpin"), EventArgs.Empty)
            ' Saved in the database's settings, encrypted with the certificate's serial number.
            Dim sy = s.pr.db.GetCollection(Of oSy)("sy").Find(Function(x) True).First
            Assert.Equal("1234", New aesdc().Decrypt(sy.tokens(sn).pn, sn))
            ' At the next start, start2's silent tksetpin takes it from there for the token, which
            ' hands it to the key and signs.
            proces.myTokens.Clear()
            s.pr.set_load_db()
            Assert.Equal("", s.pr.tksetpin(key, "", True))
            Dim tk = proces.myTokens(sn)
            Assert.Equal("1234", tk.pin)
            Assert.Equal(4, tk.cspp.KeyPassword.Length)
            Dim data = Text.Encoding.UTF8.GetBytes(decl)
            Assert.True(DirectCast(TestCert.Cert.PublicKey.Key, System.Security.Cryptography.RSACryptoServiceProvider).VerifyData(data, "SHA1", tk.externalSignature.Sign(data)))
        End Using
    End Sub

    <Fact>
    Public Sub FileIoSavesACmsSignedCopy()
        Using s As New Setup
            Dim key = Licensed(s.pr)
            s.pr.tksetpin(key, "1234")
            Firma(s, key)
            Dim f = Path.Combine(s.dir, "D_1.xml")
            Assert.True(s.pr.fileiosave(New MemoryStream(Text.Encoding.UTF8.GetBytes(decl)), f, True, 1590082))
            ' The CMS file: signed by the test certificate's key, carrying the file.
            Dim cms As New Org.BouncyCastle.Cms.CmsSignedData(File.ReadAllBytes(f & ".p7s"))
            Dim signer = cms.GetSignerInfos.GetSigners.Single
            Assert.True(signer.Verify(New Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(TestCert.Cert.RawData)))
            Dim ms As New MemoryStream
            cms.SignedContent.Write(ms)
            Assert.Equal(decl, Text.Encoding.UTF8.GetString(ms.ToArray))
        End Using
    End Sub

    <Fact>
    Public Sub SigningFailsWithoutValidatorOrToken()
        Using s As New Setup
            Dim key = Licensed(s.pr)
            s.pr.tksetpin(key, "1234")
            Firma(s, key)
            s.pr.db.GetCollection(Of oCf)("cf").InsertOne(New oCf With {._id = 14399840, .firma = "Alta", .cert = "Token Absent"})
            Dim x = New GridFSBucket(s.pr.db).UploadFromBytes("d.xml", Text.Encoding.UTF8.GetBytes(decl))
            Dim de = s.pr.db.GetCollection(Of oDe)("de")
            For Each cui In {1590082L, 14399840L}
                de.InsertOne(New oDe With {.cui = cui, .tip = "D100", .luna = "2025.03", .file_XML = x, .stare_tip = 1, .time_start = Date.Now.AddMinutes(-1)})
            Next
            Worker(s.pr)
            ' No D100 library in AppData\dist\lib: the validator does not know the type.
            Inv(s.pr, "bgt_semnare")
            Dim r = de.Find(Function(d) True).ToList.ToDictionary(Function(d) d.cui)
            Assert.Equal(11, r(1590082).stare_tip)
            Assert.Equal("Semnarea a eșuat: Semnați manual în Adobe Reader! DUKIntegrator inexistent pentru acest tip de declarație", r(1590082).stare_text)
            Assert.Equal(11, r(14399840).stare_tip)
            Assert.StartsWith("Semnarea a eșuat: Inexistent: Token-ul aferent certificatului «Token Absent» nu este introdus în PC. Există doar: " & key, r(14399840).stare_text)
        End Using
    End Sub
End Class
