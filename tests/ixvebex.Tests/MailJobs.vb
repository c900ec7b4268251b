Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports MimeKit
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' E-mail out (Dialog10 -> Dialog22 -> et -> bgt_emailtrimite), e-mail in (bgt_emailing), the
''' FTP import folder (bgt_ftpfindnew) and the mail check of Dialog5 (Dialog28's is StartJobs'), against the
''' servers that stubs/mail/start runs on mail.belrilix.test (127.0.0.1): SMTP 2525 and 465 (TLS),
''' IMAP 1143, FTP 2121, with the mailboxes of stubs/mail/users and the FTP account of
''' stubs/mail/ftpusers.
''' </summary>
Public Class MailJobs
    Const FtpRoot As String = "ftp://ixvftp:ixvftp123@mail.belrilix.test:2121/"

    ''' <summary>
    ''' The program's sender account, put in mySet the way Dialog5 saves it (mySy.users = usi),
    ''' and the background worker that the jobs report to.
    ''' </summary>
    Private Shared Function contabil(pr As proces, Optional pass As String = "contabil123") As String
        pr.mySet.users(pr.myUsername) = New proces.oUser With {.nume = "Contabil", .email = "contabil@belrilix.test", .emailpass = pass,
            .smtp = "mail.belrilix.test", .smtpport = "2525", .imap = "mail.belrilix.test", .imapport = "1143", .cuis = New List(Of Long)}
        pr.bgt = New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        Return pr.myUsername
    End Function

    Private Shared Function run(o As Object, name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    Private Shared Function field(o As Object, name As String) As Object
        Dim f = o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If f IsNot Nothing Then Return f.GetValue(o)
        Return o.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Private Shared Function imap(user As String, pass As String) As ImapClient
        Dim c As New ImapClient
        c.Connect("mail.belrilix.test", 1143, MailKit.Security.SecureSocketOptions.None)
        c.Authenticate(user, pass)
        Return c
    End Function

    Private Shared Function pdf() As Byte()
        Using ms As New MemoryStream
            Dim doc As New iTextSharp.text.Document
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, ms)
            doc.Open()
            doc.Add(New iTextSharp.text.Paragraph("D300"))
            doc.Close()
            Return ms.ToArray
        End Using
    End Function

    ''' <summary>A UBL invoice from supplier cui to a Romanian buyer.</summary>
    Private Shared Function factura(id As String, cui As Long) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">" &
            "<cbc:ID>" & id & "</cbc:ID><cbc:IssueDate>" & Date.Today.ToString("yyyy-MM-dd") & "</cbc:IssueDate><cbc:InvoiceTypeCode>380</cbc:InvoiceTypeCode><cbc:DocumentCurrencyCode>RON</cbc:DocumentCurrencyCode>" &
            "<cac:AccountingSupplierParty><cac:Party><cac:PartyTaxScheme><cbc:CompanyID>RO" & cui & "</cbc:CompanyID></cac:PartyTaxScheme><cac:PartyLegalEntity><cbc:RegistrationName>Furnizor SRL</cbc:RegistrationName></cac:PartyLegalEntity></cac:Party></cac:AccountingSupplierParty>" &
            "<cac:AccountingCustomerParty><cac:Party><cac:PostalAddress><cac:Country><cbc:IdentificationCode>RO</cbc:IdentificationCode></cac:Country></cac:PostalAddress><cac:PartyTaxScheme><cbc:CompanyID>1800101221144</cbc:CompanyID></cac:PartyTaxScheme><cac:PartyLegalEntity><cbc:RegistrationName>Client</cbc:RegistrationName></cac:PartyLegalEntity></cac:Party></cac:AccountingCustomerParty>" &
            "<cac:LegalMonetaryTotal><cbc:TaxInclusiveAmount currencyID=""RON"">119.00</cbc:TaxInclusiveAmount></cac:LegalMonetaryTotal></Invoice>"
    End Function

    <Fact>
    Public Sub DeclarationMailedFromDialog10ArrivesWithItsPdf()
        Using s As New Setup
            Dim user = contabil(s.pr)
            Dim firma = "Firma " & Guid.NewGuid().ToString("N").Substring(0, 8)
            s.pr.mySet.htmsg("m1") = New proces.oHtm With {.imp = True, .nume = "Declarații", .cat = "Email declarații", .subject = "Declarații {FIRMA} {LUNA}", .message = "<p>Atașat {TIP}</p>"}
            Dim cf As New proces.oCf With {._id = 1590082, .firma = firma, .email = "client@belrilix.test", .res = user}
            s.pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(cf)
            Dim de As New proces.oDe With {._id = ObjectId.GenerateNewId, .cui = cf._id, .firma = firma, .tip = "D300", .luna = "2026-11", .stare_tip = 20,
                .file_PDF = New GridFSBucket(s.pr.db).UploadFromBytes("decl.pdf", pdf())}
            s.pr.db.GetCollection(Of proces.oDe)("de").InsertOne(de)

            ' Dialog10 opened on the declaration: its worker groups the files per address.
            Dim d10 As New Dialog10 With {.myDe = de}
            run(d10, "Dialog10_Load", d10, EventArgs.Empty)
            Dim bw As New BackgroundWorker With {.WorkerReportsProgress = True}
            GetType(Dialog10).GetField("bgw", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(d10, bw)
            run(d10, "emails_bw", bw, New DoWorkEventArgs(s.pr))
            ' Dialog22 with the template of the category queues the message.
            Dim d22 As New Dialog22 With {.cat = "Email declarații", .drs = field(d10, "drs")}
            run(d22, "Form1_Load", d22, EventArgs.Empty)
            run(d22, "btntrimite_Click", d22, EventArgs.Empty)
            Dim et = s.pr.db.GetCollection(Of proces.oEt)("et").Find(FilterDefinition(Of proces.oEt).Empty).Single
            Assert.Equal(3, et.stare_tip)

            run(s.pr, "bgt_emailtrimite")

            et = s.pr.db.GetCollection(Of proces.oEt)("et").Find(FilterDefinition(Of proces.oEt).Empty).Single
            Assert.Equal("OK", et.stare_text)
            Assert.Equal(20, et.stare_tip)
            Assert.Equal(2, s.pr.db.GetCollection(Of proces.oDe)("de").Find(FilterDefinition(Of proces.oDe).Empty).Single.email_de_stare)
            Using c = imap("client@belrilix.test", "client123")
                c.Inbox.Open(FolderAccess.ReadOnly)
                Dim found As IList(Of UniqueId) = Nothing
                For i = 1 To 50
                    found = c.Inbox.Search(SearchQuery.SubjectContains(firma))
                    If found.Count > 0 Then Exit For
                    Threading.Thread.Sleep(200)
                    c.Inbox.Check()
                Next
                Dim msg = c.Inbox.GetMessage(found.Single)
                Assert.Equal("Declarații " & firma & " 2026-11", msg.Subject)
                Assert.Equal("contabil@belrilix.test", msg.From.Mailboxes.Single.Address)
                Dim att = CType(msg.Attachments.Single, MimePart)
                Assert.EndsWith(".pdf", att.FileName)
                Using ms As New MemoryStream
                    att.Content.DecodeTo(ms)
                    Assert.Equal(pdf().Length, ms.Length)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>A refused login keeps the message queued and retries it later.</summary>
    <Fact>
    Public Sub RefusedSmtpLoginDefersTheMessage()
        Using s As New Setup
            contabil(s.pr, "gresita")
            s.pr.db.GetCollection(Of proces.oEt)("et").InsertOne(New proces.oEt With {._id = ObjectId.GenerateNewId, .dest = "client@belrilix.test", .tip = "Test", .mesaj = "x"})
            run(s.pr, "bgt_emailtrimite")
            Dim et = s.pr.db.GetCollection(Of proces.oEt)("et").Find(FilterDefinition(Of proces.oEt).Empty).Single
            Assert.Equal(3, et.stare_tip)
            Assert.StartsWith("Transmitere amânată (", et.stare_text)
            Assert.True(et.time_start > Date.UtcNow.AddMinutes(20))
        End Using
    End Sub

    ''' <summary>
    ''' A message that failed (13) under the sender's address, retried from the sent-mail list
    ''' (Dialog17), is queued again under the user key that bgt_emailtrimite sends it with.
    ''' </summary>
    <Fact>
    Public Sub RetriedMessageKeepsItsSender()
        Using s As New Setup
            Dim user = contabil(s.pr)
            Dim et As New proces.oEt With {._id = ObjectId.GenerateNewId, .expe = "contabil@belrilix.test", .dest = "client@belrilix.test", .tip = "Test", .mesaj = "x", .stare_tip = 13}
            s.pr.db.GetCollection(Of proces.oEt)("et").InsertOne(et)
            Using d As New Dialog17
                d.et_retry(et)
            End Using
            et = s.pr.db.GetCollection(Of proces.oEt)("et").Find(FilterDefinition(Of proces.oEt).Empty).Single
            Assert.Equal(3, et.stare_tip)
            Assert.Equal(user, et.expe)
        End Using
    End Sub

    <Fact>
    Public Sub InvoiceMailedToTheMailboxIsImported()
        Using s As New Setup
            contabil(s.pr)
            Dim factid = "F" & Guid.NewGuid().ToString("N").Substring(0, 8)
            s.pr.db.GetCollection(Of proces.oCf)("cf").InsertOne(New proces.oCf With {._id = 1590082, .firma = "Furnizor SRL", .email = "furnizor@belrilix.test"})
            Using c = imap("contabil@belrilix.test", "contabil123")
                ' The mailbox holds only this message, so earlier runs' mails are not read again.
                c.Inbox.Open(FolderAccess.ReadWrite)
                If c.Inbox.Count > 0 Then
                    c.Inbox.AddFlags(c.Inbox.Search(SearchQuery.All), MessageFlags.Deleted, True)
                    c.Inbox.Expunge()
                End If
                Dim msg As New MimeMessage
                msg.From.Add(New MailboxAddress("Furnizor", "furnizor@belrilix.test"))
                msg.To.Add(New MailboxAddress("Contabil", "contabil@belrilix.test"))
                msg.Subject = "Factura " & factid
                Dim b As New BodyBuilder With {.TextBody = "Factura atașată"}
                b.Attachments.Add(factid & ".xml", System.Text.Encoding.UTF8.GetBytes(factura(factid, 1590082)))
                msg.Body = b.ToMessageBody
                c.Inbox.Append(msg)
            End Using

            run(s.pr, "bgt_emailing")

            Dim em = s.pr.db.GetCollection(Of proces.oEm)("em").Find(FilterDefinition(Of proces.oEm).Empty).ToList
            Assert.Equal("contabil@belrilix.test", em.Single.dest)
            Assert.Equal("furnizor@belrilix.test", em.Single.expe)
            Dim fa = s.pr.db.GetCollection(Of proces.oFa)("fa").Find(FilterDefinition(Of proces.oFa).Empty).Single
            Assert.Equal(factid, fa.fact_id)
            Assert.Equal(1590082, fa.cui)
            Assert.Equal(119D, fa.fact_sum)
        End Using
    End Sub

    <Fact>
    Public Sub FileOnTheFtpFolderIsImported()
        Using s As New Setup
            s.pr.bgt = New BackgroundWorker With {.WorkerReportsProgress = True}
            Dim factid = "F" & Guid.NewGuid().ToString("N").Substring(0, 8)
            Dim up As FtpWebRequest = WebRequest.Create(FtpRoot & factid & ".xml")
            up.Method = WebRequestMethods.Ftp.UploadFile
            Dim b = System.Text.Encoding.UTF8.GetBytes(factura(factid, 1590082))
            Using st = up.GetRequestStream
                st.Write(b, 0, b.Length)
            End Using
            up.GetResponse.Close()
            ' a Dialog5 "Preia din" entry
            s.pr.mySet.sfolder = FtpRoot

            run(s.pr, "bgt_ftpfindnew")

            ' no FTP error logged, only the import's own count
            Assert.Equal("Preluate 1 fișiere", s.pr.db.GetCollection(Of proces.oLg)("lg").Find(FilterDefinition(Of proces.oLg).Empty).Single.des)
            ' queued for analysis as the import folder's files are
            Dim de = s.pr.db.GetCollection(Of proces.oDe)("de").Find(FilterDefinition(Of proces.oDe).Empty).Single
            Assert.Equal(factid, de.filename)
            Assert.Equal("Așteaptă analiza " & factid & ".xml", de.stare_text)
            Using ms As New MemoryStream
                Call New GridFSBucket(s.pr.db).DownloadToStream(de.file_XML, ms)
                Assert.Equal(b, ms.ToArray)
            End Using
            ' taken: deleted from the server
            Dim ls As FtpWebRequest = WebRequest.Create(FtpRoot)
            ls.Method = WebRequestMethods.Ftp.ListDirectory
            Using r As New StreamReader(ls.GetResponse.GetResponseStream)
                Assert.DoesNotContain(factid, r.ReadToEnd)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A sender without SMTP: Dialog22 hands each message to the mail client through MAPI
    ''' (xdg-email here; its hook script records the mailto: URL it would open) and queues nothing.
    ''' </summary>
    <Fact>
    Public Sub SenderWithoutSmtpHandsTheMessageToTheMailClient()
        Using s As New Setup
            Dim user = contabil(s.pr)
            s.pr.mySet.users(user).smtp = ""
            s.pr.mySet.htmsg("m1") = New proces.oHtm With {.imp = True, .nume = "Declarații", .cat = "Email declarații", .subject = "Declarații {FIRMA}", .message = "<p>Atașat {TIP}</p>"}
            Dim hook = Path.Combine(s.dir, "bin")
            Directory.CreateDirectory(hook)
            File.WriteAllText(Path.Combine(hook, "xdg-email-hook.sh"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > """ & hook & "/mailto.tmp"" && mv """ & hook & "/mailto.tmp"" """ & hook & "/mailto""" & vbLf)
            Diagnostics.Process.Start("chmod", "+x " & hook & "/xdg-email-hook.sh").WaitForExit()
            Dim oldpath = Environment.GetEnvironmentVariable("PATH")
            Environment.SetEnvironmentVariable("PATH", hook & ":" & oldpath)
            Try
                Dim cf As New proces.oCf With {._id = 1590082, .firma = "Firma Test", .email = "client@belrilix.test", .res = user}
                Dim dr As New Dialog22.oDr With {.cf = cf, .dest = cf.email}
                dr.ats.Add(New proces.oAtt With {._id = New GridFSBucket(s.pr.db).UploadFromBytes("decl.pdf", pdf()), .file = "D300_2026-11.pdf"})
                dr.vars.Add("TIP", "D300")
                Dim d22 As New Dialog22 With {.cat = "Email declarații", .drs = New List(Of Dialog22.oDr) From {dr}}
                run(d22, "Form1_Load", d22, EventArgs.Empty)
                run(d22, "btntrimite_Click", d22, EventArgs.Empty)
                For i = 1 To 100
                    If File.Exists(Path.Combine(hook, "mailto")) Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Dim url = File.ReadAllText(Path.Combine(hook, "mailto"))
                Assert.StartsWith("mailto:client@belrilix.test?", url)
                Assert.Contains("subject=Declara%C8%9Bii%20Firma%20Test", url)
                Dim att = Uri.UnescapeDataString(url.Substring(url.IndexOf("attach=") + 7).Split("&"c)(0))
                Assert.Equal(pdf().Length, New FileInfo(att).Length)
                Assert.Equal(0, s.pr.db.GetCollection(Of proces.oEt)("et").CountDocuments(FilterDefinition(Of proces.oEt).Empty))
            Finally
                Environment.SetEnvironmentVariable("PATH", oldpath)
            End Try
        End Using
    End Sub

    ''' <summary>Dialog5's check of a user's mail settings: both servers, then a wrong password.</summary>
    <Fact>
    Public Sub Dialog5MailCheckConnectsAndReportsRefusals()
        Using s As New Setup
            Dim d5 As New Dialog5
            ' as loaded for a user with auth on
            field(d5, "fauth").Checked = True
            Dim e As New DoWorkEventArgs(New String() {"contabil@belrilix.test", "contabil123", "mail.belrilix.test", "2525", "mail.belrilix.test", "1143"})
            run(d5, "emailsend_bw", d5, e)
            Assert.True(e.Result(0), e.Result(2))
            e = New DoWorkEventArgs(New String() {"contabil@belrilix.test", "gresita", "mail.belrilix.test", "2525", "mail.belrilix.test", "1143"})
            run(d5, "emailsend_bw", d5, e)
            Assert.False(e.Result(0))
            Assert.Contains("Eroare SMTP", e.Result(2))
            Assert.Contains("Eroare IMAP", e.Result(2))
        End Using
    End Sub
End Class
