' Starts the application session and keeps signing credentials in sync with the stored settings.
' start2 runs the sequence: set_load_db loads the settings document (or saves it when upSet is
' set) and applies per-user permissions; then each certificate's token is prepared through tksetoa
' or tksetpin; pinstatus draws the key icons; the two background workers start once; and the grids
' are rebuilt. myCerts (keyed by certificate subject) and myTokens (keyed by serial) are shared
' state, and mySet.tokens is their persisted mirror. Tokens mutated in tksetpin are written back
' to the "sy" collection, with secrets encrypted per serial by aesdc.
Imports System.Threading
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports MongoDB.Driver
Imports Org.BouncyCastle.X509
Imports iTextSharp.text.pdf.security

Partial Public Class proces
    Const updateserver As String = "https://www.update-server.example/"
    ''' <summary>
    ''' Service roots chosen in set_load_db from mySet.efatest; they stay unset until a load pass of
    ''' set_load_db has run.
    ''' </summary>
    Public efroot, etroot As String
    ''' <summary>
    ''' Rebuilt in start2 as a map from certificate subject to that certificate's serial.
    ''' </summary>
    Public ces As SortedList(Of String, String)
    ''' <summary>
    ''' Keyed by certificate subject; the value's sn is the serial used as the key in myTokens and
    ''' mySet.tokens.
    ''' </summary>
    Private Shared myCerts As SortedDictionary(Of String, oCert)
    Private Shared myCurrentCert As String
    ''' <summary>
    ''' In-memory tokens keyed by certificate serial; unlike mySet.tokens, these hold the decrypted
    ''' PIN and OAuth share key.
    ''' </summary>
    Public Shared myTokens As Dictionary(Of String, oTkn)
    ''' <summary>
    ''' Selects the mode of set_load_db: True saves mySet and resets to False, False reloads it.
    ''' </summary>
    Public upSet As Boolean
    Public updbg As Boolean
    ''' <summary>
    ''' After a load for a listed user, holds 0 followed by that user's cuis; cleared on every load.
    ''' </summary>
    Public myFilterCui As List(Of Long)
    Public myExclD112 As Boolean
    ''' <summary>
    ''' Created once each in start2; the IsNothing guards keep repeated start2 calls from adding
    ''' handlers twice.
    ''' </summary>
    Public bgt, bgt_pr As BackgroundWorker

    ''' <summary>
    ''' Downloads url into folder &amp; file and returns "" on success, "empty" when the response
    ''' has no bytes, the exception message on a write failure, or authpage.err when the request
    ''' fails. folder is concatenated directly, so it needs a trailing separator. With no file
    ''' given, the name is the last segment of the URL path; for example ".../docs/a.pdf" is saved
    ''' as "a.pdf".
    ''' </summary>
    Private Function dukupdate_doc(url As String, folder As String, Optional file As String = "") As String
        Dim authpage As New accesswebpage With {
            .metoda = "GET",
            .url = url
        }
        If authpage.go Then
            If Not IsNothing(authpage.bytearray) Then
                Try
                    If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                    If file = "" Then file = Path.GetFileName(New Uri(url).LocalPath)
                    Dim someByte As Byte() = authpage.bytearray
                    Dim fs = New FileStream(folder & file, FileMode.Create, FileAccess.Write)
                    Dim bw = New BinaryWriter(fs)
                    bw.Write(someByte)
                    bw.Close()
                    fs.Close()
                Catch ex As Exception
                    Return ex.Message
                End Try
            Else
                Return "empty"
            End If
        Else
            Return authpage.err
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Completion handler that clears updbg, marking the update work as finished.
    ''' </summary>
    Private Sub updatedocs_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        updbg = False
    End Sub
    ''' <summary>
    ''' Fetches doc from the update server into dest unless the local copy is already current, then
    ''' stamps the file with timedt(dt) so the next call can compare against dt. Returns the request
    ''' error, or "" when the file was skipped or written. Write exceptions are swallowed and also
    ''' give "".
    ''' </summary>
    Private Function srvupdate_doc(doc As String, dest As String, dt As String)
        Dim err As String = ""
        Dim gu As Boolean = True
        Dim fldr As String = New FileInfo(dest).DirectoryName
        ' Schema names are requested as "dl/" followed by the Base64 of their ASCII bytes rather
        ' than by plain path.
        If doc.EndsWith(".xsd") Then
            doc = "dl/" & Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(doc))
        End If
        If Not Directory.Exists(fldr) Then Directory.CreateDirectory(fldr)
        If File.Exists(dest) Then
            Dim fi = New FileInfo(dest)
            ' The check compares strings: timest of the file's UTC write time against dt, so both
            ' need the same sortable format. An equal or later value skips the download.
            If timest(fi.LastWriteTimeUtc) >= dt Then gu = False
        End If
        If gu Then
            Dim authpage As New accesswebpage With {
            .metoda = "GET",
            .url = updateserver & doc,
            .asbytearray = True
        }
            If authpage.go Then
                Try
                    Dim someByte As Byte() = authpage.bytearray
                    Dim fs = New FileStream(dest, FileMode.Create, FileAccess.Write)
                    Dim bw = New BinaryWriter(fs)
                    bw.Write(someByte)
                    bw.Close()
                    fs.Close()
                    File.SetLastWriteTime(dest, timedt(dt))
                    Thread.Sleep(500)
                Catch ex As Exception

                End Try
            Else
                err = authpage.err
            End If
        End If

        Return err
    End Function

    ''' <summary>
    ''' Session startup. set_load_db must run first because mySet, modpasiv-dependent permissions
    ''' and mySet.tokens are read by every later step.
    ''' </summary>
    Sub start2()
        set_load_db()
        ' Token setup runs only for modpasiv below 2; otherwise only the import button is toggled.
        If modpasiv < 2 Then
            SSProgress("Pin token")
            ces.Clear()
            For Each c In myCerts
                ' Kept current so code reached from tksetoa/tksetpin can tell which subject is
                ' being processed.
                myCurrentCert = c.Key
                ' OAuth certificates only restore their stored share key; the others go through
                ' the silent PIN path, which reuses the stored encrypted PIN.
                If c.Value.ii = "OAuth" Then
                    tksetoa(c.Key)
                Else
                    tksetpin(c.Key, "", True)
                End If
                ces.Add(c.Key, c.Value.sn)
            Next
            ' Dialog28 is shown when the "up" collection has no document with _id "db".
            If IsNothing(db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "db")).FirstOrDefault()) Then
                Dim ch As New Dialog28
                ch.ShowDialog()
            End If
        Else
            Form1.FiImport.Enabled = Not mySet.pasvcui
        End If
        ' Refreshed here because the silent tksetpin calls above skip pinstatus.
        pinstatus()
        If IsNothing(bgt) Then
            bgt = New BackgroundWorker()
            AddHandler bgt.DoWork, AddressOf bg_belrilix
            AddHandler bgt.RunWorkerCompleted, AddressOf bg_ready
            AddHandler bgt.ProgressChanged, AddressOf bgt_ProgressChanged
            bgt.WorkerReportsProgress = True
            bgt.WorkerSupportsCancellation = True
            bgt.RunWorkerAsync()
        End If
        If IsNothing(bgt_pr) Then
            bgt_pr = New BackgroundWorker()
            AddHandler bgt_pr.DoWork, AddressOf bg_print
            AddHandler bgt_pr.RunWorkerCompleted, AddressOf bg_print_ready
            bgt_pr.WorkerSupportsCancellation = True
            bgt_pr.RunWorkerAsync()
        End If
        SSProgress("Liste")
        Form1.DataGridView1.Rows.Clear()
        Form1.DataGridView2.Rows.Clear()
        Form1.DataGridView3.Rows.Clear()
        Form1.DataGridView4.Rows.Clear()
        Form1.DataGridView5.Rows.Clear()
        Form1.DataGridView6.Rows.Clear()
        ' Each tab key ("de", "fa", "tr", "sp", "ac", "fi") restores its saved sort and non-empty
        ' search text. "em", "et" and "lg" restore only the search text, into the dialogs' boxes.
        If Form1.myfsort.ContainsKey("de") Then Form1.tbsort_Change(Form1.myfsort("de").col, Form1.myfsort("de").ord)
        If Form1.myfsearch.ContainsKey("de") Then If Form1.myfsearch("de") <> "" Then Form1.defsearch.Text = Form1.myfsearch("de")
        If Form1.myfsort.ContainsKey("fa") Then Form1.tbsort_Change(Form1.myfsort("fa").col, Form1.myfsort("fa").ord)
        If Form1.myfsearch.ContainsKey("fa") Then If Form1.myfsearch("fa") <> "" Then Form1.fafsearch.Text = Form1.myfsearch("fa")
        If Form1.myfsort.ContainsKey("tr") Then Form1.tbsort_Change(Form1.myfsort("tr").col, Form1.myfsort("tr").ord)
        If Form1.myfsearch.ContainsKey("tr") Then If Form1.myfsearch("tr") <> "" Then Form1.trfsearch.Text = Form1.myfsearch("tr")
        If Form1.myfsort.ContainsKey("sp") Then Form1.tbsort_Change(Form1.myfsort("sp").col, Form1.myfsort("sp").ord)
        If Form1.myfsearch.ContainsKey("sp") Then If Form1.myfsearch("sp") <> "" Then Form1.spfsearch.Text = Form1.myfsearch("sp")
        If Form1.myfsort.ContainsKey("ac") Then Form1.tbsort_Change(Form1.myfsort("ac").col, Form1.myfsort("ac").ord)
        If Form1.myfsearch.ContainsKey("ac") Then If Form1.myfsearch("ac") <> "" Then Form1.acfsearch.Text = Form1.myfsearch("ac")
        If Form1.myfsort.ContainsKey("fi") Then Form1.tbsort_Change(Form1.myfsort("fi").col, Form1.myfsort("fi").ord)
        If Form1.myfsearch.ContainsKey("fi") Then If Form1.myfsearch("fi") <> "" Then Form1.fifsearch.Text = Form1.myfsearch("fi")
        If Form1.myfsearch.ContainsKey("em") Then If Form1.myfsearch("em") <> "" Then Dialog15.emfsearch.Text = Form1.myfsearch("em")
        If Form1.myfsearch.ContainsKey("et") Then If Form1.myfsearch("et") <> "" Then Dialog17.etfsearch.Text = Form1.myfsearch("et")
        If Form1.myfsearch.ContainsKey("lg") Then If Form1.myfsearch("lg") <> "" Then Dialog29.lgfsearch.Text = Form1.myfsearch("lg")
        ' Wraps each of the nine search boxes, including the three in dialogs, in a tbfilters.
        Dim tbde As New Form1.tbfilters(Form1.defsearch)
        Dim tbfa As New Form1.tbfilters(Form1.fafsearch)
        Dim tbtr As New Form1.tbfilters(Form1.trfsearch)
        Dim tbsp As New Form1.tbfilters(Form1.spfsearch)
        Dim tbac As New Form1.tbfilters(Form1.acfsearch)
        Dim tbfi As New Form1.tbfilters(Form1.fifsearch)
        Dim tbem As New Form1.tbfilters(Dialog15.emfsearch)
        Dim tbet As New Form1.tbfilters(Dialog17.etfsearch)
        Dim tblg As New Form1.tbfilters(Dialog29.lgfsearch)
        Form1.showtabel(True)
        SSProgress("Gata!")
        Form1.Visible = True
        gui_belrilix()
    End Sub
    ''' <summary>
    ''' In save mode, each in-memory OAuth share key is re-encrypted with the token serial as key
    ''' before replacing the document with _id 0; an empty key is stored as "". In load mode, mySet
    ''' is read, or a new oSy is inserted when the collection is empty. Permissions are then applied
    ''' and the ANAF service roots are chosen.
    ''' </summary>
    Sub set_load_db()
        Dim setcoll = db.GetCollection(Of oSy)("sy")
        If upSet Then
            Dim ok2 As New aesdc
            For Each ok1 In myTokens
                If mySet.tokens.ContainsKey(ok1.Key) Then
                    If ok1.Value.oa_share_key <> "" Then
                        mySet.tokens(ok1.Key).oa_share_key = ok2.Encrypt(ok1.Value.oa_share_key, ok1.Key)
                    Else
                        mySet.tokens(ok1.Key).oa_share_key = ""
                    End If
                End If
            Next
            setcoll.ReplaceOne(Builders(Of oSy).Filter.Eq("_id", 0), mySet)
            upSet = False
        Else
            mySet = setcoll.Find(Builders(Of oSy).Filter.Empty).FirstOrDefault()
            If IsNothing(mySet) Then
                mySet = New oSy
                setcoll.InsertOne(mySet)
            End If
            myFilterCui.Clear()
            Dim ok = False
            ' igf stays True, with full access, unless per-user restriction is on and modpasiv is
            ' above 0.
            Dim igf = True
            If mySet.pasvcui AndAlso modpasiv > 0 Then
                igf = False
                ' Only the first user entry matching myUsername is applied; each control follows
                ' its own flag, and the 0 added before the user's cuis keeps that value in the
                ' filter.
                For Each ok1 In mySet.users
                    If ok1.Key = myUsername Then
                        ok = True
                        Form1.tabde.Enabled = ok1.Value.vde
                        Form1.tabfa.Enabled = ok1.Value.vfa
                        Form1.tabtr.Enabled = ok1.Value.vtr
                        Form1.tabsp.Enabled = ok1.Value.vsp
                        Form1.tabac.Enabled = ok1.Value.vac
                        Form1.tabcf.Enabled = ok1.Value.vcf
                        Form1.AdaugaSolicitareSPVFirma.Enabled = ok1.Value.vsp
                        Form1.AdaugaSolicitareActivitati.Enabled = ok1.Value.vac
                        Form1.ActualizareDateFirme.Enabled = ok1.Value.vmf
                        Form1.Button_Inbox.Enabled = ok1.Value.vem
                        Form1.Button_Outbox.Enabled = ok1.Value.vet
                        Form1.Button_InregistrareFirma.Enabled = ok1.Value.vcf
                        Form1.AdaugaFisiere.Enabled = ok1.Value.vup
                        Form1.FaAdaugaFisiere.Enabled = ok1.Value.vup
                        Form1.TrAdaugaFisiere.Enabled = ok1.Value.vup
                        Form1.depp.Enabled = ok1.Value.vup
                        Form1.fvpp.Enabled = ok1.Value.vup
                        Form1.tvpp.Enabled = ok1.Value.vup
                        myFilterCui.Add(0)
                        For Each ok2 In ok1.Value.cuis
                            myFilterCui.Add(ok2)
                        Next
                        myExclD112 = Not ok1.Value.vdh
                        Exit For
                    End If
                Next
            End If
            ' Reached with igf True when restrictions are off, which enables everything. Reached
            ' with igf False when the current user is not listed, which disables everything and
            ' sets myExclD112.
            If Not ok Then
                Form1.tabde.Enabled = igf
                Form1.tabfa.Enabled = igf
                Form1.tabtr.Enabled = igf
                Form1.tabsp.Enabled = igf
                Form1.tabac.Enabled = igf
                Form1.tabcf.Enabled = igf
                Form1.Button_Inbox.Enabled = igf
                Form1.Button_Outbox.Enabled = igf
                Form1.Button_InregistrareFirma.Enabled = igf
                Form1.AdaugaFisiere.Enabled = igf
                Form1.FaAdaugaFisiere.Enabled = igf
                Form1.TrAdaugaFisiere.Enabled = igf
                Form1.depp.Enabled = igf
                Form1.fvpp.Enabled = igf
                Form1.tvpp.Enabled = igf
                myExclD112 = Not igf
            End If
            ' Company administration and import/export depend only on igf, not on the user's own
            ' flags.
            Form1.AdaugaFirma.Enabled = igf
            Form1.ModificaFirmaImplicit.Enabled = igf
            Form1.FiImport.Enabled = igf
            Form1.FiExport.Enabled = igf
            If mySet.efatest Then
                efroot = "https://webserviceapl.anaf.ro/test/FCTEL/rest/"
                etroot = "https://webserviceapl.anaf.ro/test/ETRANSPORT/ws/v1/"
            Else
                efroot = "https://webserviceapl.anaf.ro/prod/FCTEL/rest/"
                etroot = "https://webserviceapl.anaf.ro/prod/ETRANSPORT/ws/v1/"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Restores an OAuth token from settings, decrypting its share key with the serial. It does
    ''' nothing when the subject is unknown, nothing is stored, or the token is already in memory.
    ''' </summary>
    Private Sub tksetoa(ByVal subiect As String)
        If myCerts.ContainsKey(subiect) Then
            Dim sn As String = myCerts(subiect).sn
            Dim aes As New aesdc
            If mySet.tokens.ContainsKey(sn) AndAlso Not myTokens.ContainsKey(sn) Then
                Dim ct As New oTkn With {
                    .subiect = mySet.tokens(sn).subiect,
                    .oa_share_key = aes.Decrypt(mySet.tokens(sn).oa_share_key, sn)
                }
                myTokens.Add(sn, ct)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prepares the signing token for a certificate and returns "" on success or an error message.
    ''' With silent set, p is replaced by the stored decrypted PIN. An already loaded token object
    ''' is reused and modified in place. Any error removes the token from memory and settings. A
    ''' change, including a PIN cleared by the user, rewrites the settings document.
    ''' </summary>
    Public Function tksetpin(ByVal subiect As String, ByVal p As String, Optional silent As Boolean = False) As String
        If Not myCerts.ContainsKey(subiect) Then Return False
        Dim eDap As String = ""
        Dim xchg = False
        Dim ct As New oTkn With {.subiect = subiect}
        Dim aes As New aesdc
        Dim sn As String = myCerts(subiect).sn
        If mySet.tokens.ContainsKey(sn) Then
            If silent Then p = aes.Decrypt(mySet.tokens(sn).pn, sn)
            If myTokens.ContainsKey(sn) Then
                ct = myTokens(sn)
            Else
                ct.oa_share_key = aes.Decrypt(mySet.tokens(sn).oa_share_key, sn)
            End If
        End If
        ' A non-empty PIN must unlock the private key through either CNG or the legacy CSP path;
        ' if neither yields a key, the call fails.
        If p <> "" Then
            ct.pin = p
            ct.pn = aes.Encrypt(p, sn)
            Dim gpk = False
            Dim rsa As RSACng = Nothing
            Try
                rsa = myCerts(subiect).cert.GetRSAPrivateKey
            Catch ex As Exception
            End Try
            If Not IsNothing(rsa) Then
                ' The array has GetByteCount+3 elements, and only the UTF-16 PIN bytes are
                ' written, so the trailing bytes stay zero and terminate the string. For example,
                ' "1234" gives 8 PIN bytes and an 11-byte array.
                Dim aPin As Byte() = New Byte(Encoding.Unicode.GetByteCount(ct.pin) + 2) {}
                Encoding.Unicode.GetBytes(ct.pin, 0, ct.pin.Length, aPin, 0)
                ' Persisting SmartCardPin on the key lets later signing operations use the card
                ' without a PIN prompt.
                Dim cp As New CngProperty("SmartCardPin", aPin, CngPropertyOptions.Persist)
                Try
                    rsa.Key.SetProperty(cp)
                    gpk = True
                Catch ex As Exception
                    eDap = ex.Message
                End Try
            Else
                ' Fallback for keys that CNG cannot give: the PIN goes in as KeyPassword of
                ' CspParameters naming the same container and provider.
                Dim rp As RSACryptoServiceProvider = Nothing
                Try
                    rp = myCerts(subiect).cert.PrivateKey
                Catch ex As Exception
                End Try
                If Not IsNothing(rp) Then
                    Dim ss As New SecureString
                    For Each ch In ct.pin.ToCharArray
                        ss.AppendChar(ch)
                    Next
                    ct.cspp = New CspParameters With {.KeyContainerName = rp.CspKeyContainerInfo.KeyContainerName, .ProviderName = rp.CspKeyContainerInfo.ProviderName, .ProviderType = rp.CspKeyContainerInfo.ProviderType, .KeyPassword = ss}
                    rp.PersistKeyInCsp = True
                    Dim cli2 = New RSACryptoServiceProvider(ct.cspp)
                    gpk = True
                End If
            End If
            Try
                ' The BouncyCastle chain and the SHA-1 X509Certificate2Signature are what
                ' iTextSharp signing needs from the token.
                ct.chain = {New X509CertificateParser().ReadCertificate(myCerts(subiect).cert.RawData)}
                ct.externalSignature = New X509Certificate2Signature(myCerts(subiect).cert, "SHA-1")
            Catch ex As Exception
                eDap = ex.Message
            End Try
            If Not gpk Then eDap = "Imposibilă accesarea cheii private a certificatului"
        Else
            ct.pin = ""
            ct.pn = ""
            Try
                ct.chain = {New X509CertificateParser().ReadCertificate(myCerts(subiect).cert.RawData)}
                ct.externalSignature = New X509Certificate2Signature(myCerts(subiect).cert, "SHA-1")
            Catch ex As Exception
            End Try
            ' An interactive call with an empty PIN is a deliberate clear, so settings are saved.
            ' A silent call with nothing stored changes nothing here.
            If Not silent Then xchg = True
        End If
        If eDap = "" Then
            If Not myTokens.ContainsKey(sn) Then
                myTokens.Add(sn, ct)
            Else
                myTokens(sn) = ct
            End If
            ' A new settings entry is the same ct object that is placed in myTokens.
            If Not mySet.tokens.ContainsKey(sn) Then mySet.tokens.Add(sn, ct) : xchg = True
            ' Expiry and subject are refreshed from the certificate. The encrypted PIN is copied
            ' only when it switches between empty and non-empty.
            If mySet.tokens(sn).expira <> myCerts(subiect).cert.NotAfter.ToUniversalTime Then mySet.tokens(sn).expira = myCerts(subiect).cert.NotAfter : xchg = True
            If mySet.tokens(sn).subiect <> ct.subiect Then mySet.tokens(sn).subiect = ct.subiect : xchg = True
            If (mySet.tokens(sn).pn = "" AndAlso ct.pn <> "") Or (mySet.tokens(sn).pn <> "" AndAlso ct.pn = "") Then mySet.tokens(sn).pn = ct.pn : xchg = True
        Else
            If myTokens.ContainsKey(sn) Then myTokens.Remove(sn)
            If mySet.tokens.ContainsKey(sn) Then mySet.tokens.Remove(sn)
            xchg = True
        End If
        If xchg Then db.GetCollection(Of oSy)("sy").ReplaceOne(Builders(Of oSy).Filter.Eq("_id", 0), mySet)
        If Not silent Then pinstatus()
        Return eDap
    End Function
    ''' <summary>
    ''' Removes every status item whose name starts with "pin", advancing the index only when
    ''' nothing was removed because RemoveAt shifts the items. It then inserts one label per
    ''' certificate at position 0, so the last certificate in myCerts order ends up leftmost.
    ''' </summary>
    Sub pinstatus()
        Dim i As Integer = 0
        Do While i < Form1.StatusStrip1.Items.Count
            If Form1.StatusStrip1.Items(i).Name.StartsWith("pin") Then
                Form1.StatusStrip1.Items.RemoveAt(i)
            Else
                i += 1
            End If
        Loop
        For Each cert In myCerts
            Dim bSeted As Boolean
            If myTokens.ContainsKey(cert.Value.sn) Then bSeted = myTokens(cert.Value.sn).pin <> "" Else bSeted = False
            Dim sslb As New ToolStripStatusLabel With {
                .Name = "pin_" & cert.Value.sn,
                .Width = 16,
                .Height = 16
            }
            AddHandler sslb.Click, AddressOf Form1.Button_SeteazaPinToken_Click
            AddHandler sslb.MouseHover, AddressOf Form1.pin_MouseHover
            ' Icon rule: key when a PIN is held in memory, key_blu for OAuth certificates without
            ' one, key_off otherwise.
            If myTokens.ContainsKey(cert.Value.sn) AndAlso myTokens(cert.Value.sn).pin <> "" Then
                sslb.Image = My.Resources.key
            ElseIf cert.Value.ii = "OAuth" Then
                sslb.Image = My.Resources.key_blu
            Else
                sslb.Image = My.Resources.key_off
            End If
            Form1.StatusStrip1.Items.Insert(0, sslb)
        Next
    End Sub
End Class
