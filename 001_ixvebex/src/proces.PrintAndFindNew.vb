' Two background jobs run here, plus a token refresher, a folder importer and a file exporter. The
' print worker takes pending print jobs from the "pr" collection and prints their GridFS PDFs
' through the Adobe reader executable. The OAuth routine refreshes a token for each loaded
' certificate that has one by following a redirect chain by hand. The two import routines move or
' download supported files from local or FTP folders listed in mySet.sfolder into a temp folder
' and hand them to upload_files. They log failures to "lg", at most once per identical message per
' day. fileiosave writes a stored file to disk, either as-is or as a CMS-signed ".p7s".
Imports AlgorithmIdentifier = Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier
Imports IO = System.IO
Imports System.IO
Imports System.Net
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Ess
Imports Org.BouncyCastle.Asn1.X509
Partial Public Class proces

    ''' <summary>
    ''' User agent sent on every request of the OAuth redirect chain.
    ''' </summary>
    Private Const USAG As String = "Mozilla/5.0 (Windows NT 5.1; rv:5.0) Gecko/20100101 Firefox/4.0.1"
    ''' <summary>
    ''' When True, an instance that is not the printing one (is_print False) skips the print queue
    ''' entirely and only idles.
    ''' </summary>
    Public myPrintOnSrv As Boolean
    ''' <summary>
    ''' Printer name added after the file path on the reader's command line; when empty, only the
    ''' file path is passed.
    ''' </summary>
    Public myPrint As Object
    Private Sub bg_print(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim myAdobePath As String = getAdobePath()
        Dim bucket As New GridFSBucket(db)
        Dim coll_pr As IMongoCollection(Of oPr) = db.GetCollection(Of oPr)("pr")
        Dim coll_up As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        While Not bgt_pr.CancellationPending
            ' This instance prints server jobs only when NNUsername matches the local user and
            ' modpasiv is below 2.
            Dim is_print As Boolean = (NNUsername = myUsername) AndAlso (modpasiv < 2)
            Dim path As String = ""
            ' The queue is checked when this instance prints for the server, or when server
            ' printing is off and the user prints locally.
            If is_print Or Not myPrintOnSrv Then
                Dim fp As FilterDefinition(Of oPr) = Nothing
                If is_print Then
                    ' The printing instance takes its own user's jobs and every job flagged srv.
                    fp = Builders(Of oPr).Filter.Or(Builders(Of oPr).Filter.Eq("usn", myUsername), Builders(Of oPr).Filter.Eq("srv", True))
                Else
                    ' Any other instance takes only its own user's jobs that are not meant for the
                    ' server.
                    fp = Builders(Of oPr).Filter.And(Builders(Of oPr).Filter.Eq("usn", myUsername), Builders(Of oPr).Filter.Eq("srv", False))
                End If
                ' Only jobs with an empty stare_text are pending; a job that failed keeps its
                ' error text and so is never picked again.
                Dim it = coll_pr.Find(Builders(Of oPr).Filter.And(fp, Builders(Of oPr).Filter.Eq("stare_text", ""))).FirstOrDefault
                If Not IsNothing(it) Then
                    If (myAdobePath <> "") Then
                        ' The temp file is named after the job id, so concurrent jobs cannot
                        ' collide on disk.
                        path = AppData + "temp\" + it._id.ToString + "_print.pdf"
                        Try
                            'download temp file
                            Using fs As FileStream = New FileStream(path, FileMode.Create, FileAccess.Write)
                                bucket.DownloadToStream(it.file_PDF, fs)
                                fs.Close()
                            End Using
                            Using p As New Process
                            p.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                            p.StartInfo.FileName = myAdobePath
                            ' "/n /t" plus the quoted path makes the reader print the file; paths
                            ' with spaces stay one argument thanks to the quotes.
                            p.StartInfo.Arguments = "/n /t """ + path + """"
                            If myPrint <> "" Then
                                p.StartInfo.Arguments &= " """ & myPrint & """"
                            End If
                            p.StartInfo.UseShellExecute = True
                            p.Start()
                            ' Printing is watched for at most 120 seconds.
                            Dim mt As Date = Date.Now.AddSeconds(120)
                            ' compare counts consecutive 100 ms polls in which the reader used no
                            ' new CPU time. 80 idle polls, about 8 seconds, count as finished; any
                            ' CPU increase resets the count to 0.
                            Dim compare = 0
                            Dim lastcpu As New TimeSpan(0)
                            Do
                                ShowWindow(p.MainWindowHandle, 11)
                                Dim ct As TimeSpan = p.TotalProcessorTime
                                If ct.TotalMilliseconds > lastcpu.TotalMilliseconds Then
                                    lastcpu = ct
                                    compare = 0
                                Else
                                    compare += 1
                                End If
                                System.Threading.Thread.Sleep(100)
                            Loop Until (Date.Now > mt) Or (compare = 80) Or p.HasExited
                            ' The reader usually stays open after printing, so a still-running
                            ' process is killed once the deadline or idle limit is hit.
                            If Not p.HasExited Then
                                p.Kill()
                            End If
                            End Using
                            ' An empty stare_text marks success and leads to the job's removal
                            ' below.
                            it.stare_text = ""
                        Catch ex As Exception
                            ' The exception text becomes the job's status, which takes it out of
                            ' the pending filter.
                            it.stare_text = ex.Message
                        Finally
                            Try
                                ' The temp PDF is always removed, whether printing succeeded or
                                ' not; a failed delete is ignored.
                                IO.File.Delete(path)
                            Catch ex As Exception
                            End Try
                        End Try
                    Else
                        ' Without a reader path the job is marked failed instead of being retried
                        ' forever.
                        it.stare_text = "Adobe neinstalat"
                    End If
                    If it.stare_text = "" Then
                        ' A successful job is deleted, and its GridFS file too only when the job's
                        ' delete flag is set.
                        coll_pr.DeleteOne(Builders(Of oPr).Filter.Eq("_id", it._id))
                        Try
                            If it.delete Then
                                bucket.Delete(it.file_PDF)
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        ' A failed job is saved with its error text. Clearing path makes the loop
                        ' wait before polling again.
                        coll_pr.ReplaceOne(Builders(Of oPr).Filter.Eq("_id", it._id), it)
                        path = ""
                    End If
                End If
            End If
            ' path is non-empty only after a successful print, so back-to-back jobs are printed
            ' without pause. Otherwise the worker waits 5 seconds in 1-second steps so
            ' cancellation is noticed within a second.
            If path = "" Then
                Dim p As Integer = 0
                While (Not bgt_pr.CancellationPending) AndAlso (p < 5)
                    Threading.Thread.Sleep(1000)
                    p += 1
                End While
            End If
        End While
        ' Setting e.Cancel lets the completion handler see that the loop ended on request.
        If bgt_pr.CancellationPending Then
            e.Cancel = True
        End If
    End Sub
    Private Sub bg_print_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Dropping the worker reference lets a new print worker be created later.
        bgt_pr = Nothing
        If Not IsNothing(e.Error) Then
            MessageBox.Show("A apărut o eroare print: " & e.Error.Message, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Each certificate whose sn has an entry in myTokens is handled; certificates whose ii is
    ''' "OAuth" are token-only and cannot log in with a client certificate.
    ''' </summary>
    Private Sub bgt_oauth()
        bgt.ReportProgress(0, New Object() {0, "Autentificare OAuth"})
        For Each t As KeyValuePair(Of String, oCert) In myCerts
            Dim cui As String = t.Value.sn
            If myTokens.ContainsKey(cui) Then
                Dim certuser As Boolean = t.Value.ii <> "OAuth"
                ' A token is refreshed when it is empty or expires within 9 days, and only after
                ' its retry time. Example: an expiry 5 days ahead compares below now+9 days, so it
                ' is refreshed.
                If ((myTokens(cui).oa_access_token = "") Or (Date.Compare(myTokens(cui).oa_expira, Date.Now.AddDays(9)) < 0)) AndAlso (Date.Compare(myTokens(cui).oa_retry, Date.Now) < 0) Then
                    ' The retry time is moved 10 minutes ahead before trying, so a failing
                    ' certificate is not hammered on every pass.
                    myTokens(cui).oa_retry = Date.Now.AddMinutes(10)
                    myCurrentCert = myTokens(cui).subiect
                    ' The error is preset so that any path that does not reach a valid JSON token
                    ' ends up as a failure.
                    myTokens(cui).oa_err = "Logincert eșuat"
                    Dim resp As HttpWebResponse
                    Dim u As String = ""
                    Dim cookieJar As New CookieContainer
                    If myTokens(cui).oa_share_key = "" Then
                        If certuser Then
                            ' The authorize parameter is "date,cui" encrypted with the current
                            ' Eastern European date (dd.MM.yyyy) as key.
                            Dim def As String = TimeZoneInfo.ConvertTime(Date.Now, TimeZoneInfo.FindSystemTimeZoneById("E. Europe Standard Time")).ToString("dd.MM.yyyy")
                            Dim aes As New aesdc
                            u = "https://www.oauth-host.example/oauth?authorize=" + Web.HttpUtility.UrlEncode(aes.Encrypt(def + "," + cui, def))
                        Else
                            ' A token-only entry without a share key cannot log in again; u stays
                            ' empty and no request is sent.
                            myTokens(cui).oa_err = "Este necesară prezența token-ului pentru a reinițializa sesiunea"
                        End If
                    Else
                        ' An existing share key is used instead of a certificate login.
                        u = "https://www.oauth-host.example/oauth?share=" + myTokens(cui).oa_share_key
                    End If
                    If u <> "" Then
                        Try
                            Dim httpRequest As HttpWebRequest
                            ' Redirects are followed by hand so that cookies from every hop are
                            ' kept in cookieJar and the client certificate is attached to each
                            ' hop.
                            Do
                                httpRequest = WebRequest.Create(webhost(u))
                                If certuser Then httpRequest.ClientCertificates.Add(myCerts(myCurrentCert).cert)
                                httpRequest.CookieContainer = cookieJar
                                httpRequest.AllowAutoRedirect = False
                                httpRequest.KeepAlive = True
                                httpRequest.UserAgent = USAG
                                httpRequest.Timeout = 10000
                                resp = CType(httpRequest.GetResponse(), HttpWebResponse)
                                Dim location = resp.Headers.Get("Location")
                                Dim cookies = resp.Cookies
                                For Each cookie As Cookie In cookies
                                    ' The MRHSHint cookie is never carried to the next hop.
                                    If cookie.Name <> "MRHSHint" Then
                                        cookieJar.Add(cookie)
                                    End If
                                Next
                                If location <> "" Then
                                    ' Location may be relative, so it is resolved against the
                                    ' current URL.
                                    u = (New Uri(New Uri(u), location)).ToString
                                    resp.Close()
                                End If
                            Loop While (resp.StatusCode = HttpStatusCode.Found) OrElse (resp.StatusCode = HttpStatusCode.MovedPermanently)
                            Dim res As IO.Stream = resp.GetResponseStream
                            Dim sr As New StreamReader(res)
                            Dim rs As String = sr.ReadToEnd
                            sr.Close()
                            res.Close()
                            resp.Close()
                            rs = rs.Trim
                            ' Only a body wrapped in braces is parsed; a body without access_token
                            ' leaves the preset error in place.
                            If rs.StartsWith("{") And rs.EndsWith("}") Then
                                Dim json = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(rs)
                                If json.containskey("access_token") Then
                                    myTokens(cui).oa_access_token = json("access_token")
                                    myTokens(cui).oa_expira = json("access_expira")
                                    myTokens(cui).oa_share_key = json("share_key")
                                    myTokens(cui).oa_err = ""
                                    ' upSet flags that the token data changed.
                                    upSet = True
                                End If
                            Else
                                ' When the chain ended on a maintenance or hangup URL, the error
                                ' says the server is unavailable instead of quoting the body.
                                If u.Contains("mentenanta") Or u.Contains("hangup") Then
                                    myTokens(cui).oa_err = " Server indisponibil / mentenanță"
                                Else
                                    myTokens(cui).oa_err = " Răspunsul nu este în format JSON: " + rs
                                End If
                            End If
                        Catch wex As WebException
                            ' An HTTP error response body is kept as the error text, so checks
                            ' below can look for "Forbidden" or "access_denied" in it.
                            If Not IsNothing(wex.Response) Then
                                Using errorResponse As System.IO.Stream = wex.Response.GetResponseStream()
                                    Using reader As System.IO.StreamReader = New System.IO.StreamReader(errorResponse)
                                        myTokens(cui).oa_err = reader.ReadToEnd()
                                    End Using
                                End Using
                            Else
                                myTokens(cui).oa_err = wex.Message
                            End If
                        Catch ex As Exception
                            myTokens(cui).oa_err = ex.Message
                        Finally
                            If Not IsNothing(resp) Then
                                resp.Close()
                            End If
                        End Try
                    End If
                    ' Any error discards the access token, so the next pass retries once the retry
                    ' time has passed.
                    If myTokens(cui).oa_err <> "" Then
                        myTokens(cui).oa_access_token = ""
                        If myTokens(cui).oa_err.Contains("Forbidden") Then
                            If certuser Then
                                ' access_denied means the certificate is not registered with the
                                ' service, so the next try waits 60 minutes.
                                If myTokens(cui).oa_err.Contains("access_denied") Then
                                    myTokens(cui).oa_err &= " Este necesară înregistrarea certificatului în SPV la ANAF"
                                    myTokens(cui).oa_retry = Date.Now.AddMinutes(60)
                                Else
                                    ' A refused share key is dropped and retried after 15 seconds,
                                    ' so the next attempt goes through the certificate authorize
                                    ' URL.
                                    If myTokens(cui).oa_share_key <> "" Then
                                        myTokens(cui).oa_retry = Date.Now.AddSeconds(15)
                                        myTokens(cui).oa_share_key = ""
                                    End If
                                End If
                            Else
                                ' A token-only entry cannot recover without the physical token, so
                                ' it waits 60 minutes.
                                myTokens(cui).oa_err &= " Este necesară prezența token-ului pentru a reinițializa conexiunea"
                                myTokens(cui).oa_retry = Date.Now.AddMinutes(60)
                            End If
                        End If
                    Else
                        ' For certificate users, a 64-character token is discarded along with the
                        ' share key, and a fresh certificate login is tried after 15 seconds.
                        If myTokens(cui).oa_access_token.Length = 64 Then
                            If certuser Then
                                myTokens(cui).oa_share_key = ""
                                myTokens(cui).oa_access_token = ""
                                myTokens(cui).oa_err = "încearcă înlocuirea OPAQE"
                                myTokens(cui).oa_retry = Date.Now.AddSeconds(15)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    Private Sub bgt_findnew()
        Dim ss As String() = mySet.sfolder.Split({","}, StringSplitOptions.RemoveEmptyEntries)
        Dim i As Integer = 0
        Dim n As Integer = ss.Count(Function(x) (Not x.StartsWith("ftp://")) AndAlso Directory.Exists(x))
        For Each s In ss
            If (Not s.StartsWith("ftp://")) AndAlso Directory.Exists(s) Then
                If i = 0 Then
                    bgt.ReportProgress(0, New Object() {0, "Găsește fișiere noi"})
                End If
                Dim err As String = ""
                ' A folder holding more than 10000 files in all subfolders is skipped entirely.
                If Directory.GetFiles(s, "*.*", SearchOption.AllDirectories).Length <= 10000 Then
                    Dim t As String = ""
                    Dim fld As New List(Of String)
                    For Each dirs In New DirectoryInfo(s).GetDirectories("*", SearchOption.TopDirectoryOnly)
                        ' The temp folder gets a fresh ObjectId name and is created only when the
                        ' first item is found to move.
                        If t = "" Then
                            t = AppData & "temp\" & ObjectId.GenerateNewId.ToString & "\"
                            folder_clear(t, Nothing)
                        End If
                        Try
                            Dim tg As String = IO.Path.Combine(t, dirs.Name)
                            ' Every top-level subdirectory is moved whole, whatever it contains,
                            ' so the source folder is emptied of it.
                            My.Computer.FileSystem.MoveDirectory(dirs.FullName, tg)
                            fld.Add(tg)
                        Catch ex As Exception
                            err &= " " & ex.Message & "(" & dirs.FullName & ")"
                        End Try
                    Next
                    For Each fls In New DirectoryInfo(s).GetFiles("*.*", SearchOption.TopDirectoryOnly)
                        Dim ext As String = Path.GetExtension(fls.FullName).ToLower
                        ' Only archives, PDFs and XML files at the top level are taken; other
                        ' files stay in place.
                        If Array.IndexOf({".rar", ".zip", ".7z", ".pdf", ".xml"}, ext) >= 0 Then
                            If t = "" Then
                                t = AppData & "temp\" & ObjectId.GenerateNewId.ToString & "\"
                                folder_clear(t, Nothing)
                            End If
                            Try
                                Dim tg As String = IO.Path.Combine(t, fls.Name)
                                IO.File.Move(fls.FullName, tg)
                                fld.Add(tg)
                            Catch ex As Exception
                                err &= " " & ex.Message & "(" & fls.FullName & ")"
                            End Try
                        End If
                    Next
                    If fld.Count > 0 Then
                        ' Move errors and upload_files' returned text are joined into one message.
                        err = (err & " " & upload_files(fld, True, "de")).Trim
                    End If
                End If
                err = err.Trim
                If err <> "" Then
                    err = "Eroare preluare " & err
                    Dim coll As IMongoCollection(Of oLg) = db.GetCollection(Of oLg)("lg")
                    ' A message identical to one logged under FileSystem within the last day is
                    ' not logged again.
                    If coll.CountDocuments(Builders(Of oLg).Filter.And(Builders(Of oLg).Filter.Gte(Of Date)("data", Date.UtcNow.AddDays(-1)), Builders(Of oLg).Filter.Eq("cat", "FileSystem"), Builders(Of oLg).Filter.Eq("des", err))) = 0 Then
                        Dim lgs As New oLg With {._id = ObjectId.GenerateNewId, .data = Date.Now, .cat = "FileSystem", .des = err, .usn = myUsername}
                        coll.InsertOne(lgs)
                    End If
                End If
                i += 1
                ' i counts only processed folders, and n counts the local folders found at start.
                bgt.ReportProgress(CInt(i / n * 100), New Object() {0, "Găsește fișiere noi"})
                If bgt.CancellationPending Then Exit For
            End If
        Next
    End Sub
    Private Sub bgt_ftpfindnew()
        Dim ss As String() = mySet.sfolder.Split({","}, StringSplitOptions.RemoveEmptyEntries)
        Dim i As Integer = 0
        Dim n As Integer = ss.Count(Function(x) x.StartsWith("ftp://"))
        For Each sx In ss
            Dim s As String = sx
            If s.StartsWith("ftp://") Then
                If i = 0 Then
                    bgt.ReportProgress(0, New Object() {0, "Găsește fișiere noi prin FTP"})
                End If
                Dim stemp As String = ""
                Dim fld As New List(Of String)
                Dim err As String = ""
                Try
                    ' ListDirectory returns bare names one per line; only names with a supported
                    ' extension are kept.
                    Dim ftp As FtpWebRequest = WebRequest.Create(s)
                    ftp.Timeout = 20000
                    ftp.Method = WebRequestMethods.Ftp.ListDirectory
                    Dim rp As FtpWebResponse = ftp.GetResponse
                    Dim lrs As New StreamReader(rp.GetResponseStream)
                    Dim rs As New List(Of String)
                    Dim l As String = lrs.ReadLine
                    While Not IsNothing(l)
                        Dim ext As String = Path.GetExtension(l).ToLower
                        If Array.IndexOf({".rar", ".zip", ".7z", ".pdf", ".xml"}, ext) >= 0 Then
                            rs.Add(l)
                        End If
                        l = lrs.ReadLine
                    End While
                    lrs.Close()
                    For Each filename As String In rs
                        If stemp = "" Then
                            stemp = AppData & "temp\" & ObjectId.GenerateNewId.ToString & "\"
                            folder_clear(stemp, Nothing)
                        End If
                        ' The name from the server is resolved under the temp folder. A name that
                        ' escapes it, for example one containing "..\", is recorded in the error
                        ' and skipped.
                        Dim lf As String = Path.GetFullPath(stemp + filename)
                        If Not lf.StartsWith(Path.GetFullPath(stemp), StringComparison.OrdinalIgnoreCase) Then
                            err &= " " & filename
                            Continue For
                        End If
                        ' The folder URL and file name are joined by plain concatenation, so the
                        ' sfolder entry needs its trailing slash.
                        ftp = WebRequest.Create(s & filename)
                        ftp.Timeout = 20000
                        ftp.Method = WebRequestMethods.Ftp.DownloadFile
                        Using ro As Stream = ftp.GetResponse.GetResponseStream
                            Using fs As FileStream = IO.File.Create(lf)
                                ro.CopyTo(fs)
                            End Using
                        End Using
                        ' After download the server copy is deleted. The file is uploaded only if
                        ' the delete reply starts with 250, so a file that could not be removed is
                        ' not imported twice.
                        ftp = WebRequest.Create(s & filename)
                        ftp.Timeout = 20000
                        ftp.Method = WebRequestMethods.Ftp.DeleteFile
                        rp = ftp.GetResponse
                        Dim res As String = rp.StatusDescription
                        rp.Close()
                        If res.StartsWith("250") Then
                            fld.Add(lf)
                        Else
                            err &= " " & res
                        End If
                    Next
                Catch ex As Exception
                    ' An exception stops the remaining files of this folder, but files already
                    ' downloaded and deleted are still uploaded below.
                    err &= " " & ex.Message
                End Try
                If fld.Count > 0 Then
                    err = (err & " " & upload_files(fld, True, "de")).Trim
                End If
                If err <> "" Then
                    err = "Eroare preluare " & err
                    Dim coll As IMongoCollection(Of oLg) = db.GetCollection(Of oLg)("lg")
                    ' Same once-a-day deduplication as for local folders, under the FTP category.
                    If coll.CountDocuments(Builders(Of oLg).Filter.And(Builders(Of oLg).Filter.Gte(Of Date)("data", Date.UtcNow.AddDays(-1)), Builders(Of oLg).Filter.Eq("cat", "FTP"), Builders(Of oLg).Filter.Eq("des", err))) = 0 Then
                        Dim lgs As New oLg With {._id = ObjectId.GenerateNewId, .data = Date.Now, .cat = "FTP", .des = err, .usn = myUsername}
                        coll.InsertOne(lgs)
                    End If
                End If
                i += 1
                bgt.ReportProgress(CInt(i / n * 100), New Object() {0, "Găsește fișiere noi prin FTP"})
                If bgt.CancellationPending Then Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Loads the GridFS file into memory and passes it to the stream overload; any download failure
    ''' returns False.
    ''' </summary>
    Public Function fileiosave(ByVal id As ObjectId, ByVal f As String, ByVal sign As Boolean, ByVal cui As Long)
        Dim bucket As New GridFSBucket(db)
        Dim r As Boolean = False
        Try
            Using ms As New IO.MemoryStream
                bucket.DownloadToStream(id, ms)
                r = fileiosave(ms, f, sign, cui)
                ms.Close()
            End Using
        Catch ex As Exception
        End Try
        Return r
    End Function
    ''' <summary>
    ''' Returns True only when a file was written: the raw bytes to f, or a CMS signature to f &amp;
    ''' ".p7s".
    ''' </summary>
    Public Function fileiosave(ByVal ms As IO.MemoryStream, ByVal f As String, ByVal sign As Boolean, ByVal cui As Long)
        Dim r As Boolean = False
        ' The stream may arrive positioned at its end after download, so it is rewound first.
        ms.Position = 0
        Try
            If sign Then
                ' SetCurrentCertByCUI selects myCurrentCert from the CUI; a token-only OAuth
                ' certificate cannot sign, so nothing is written and False is returned.
                SetCurrentCertByCUI(cui)
                If myCerts(myCurrentCert).ii <> "OAuth" Then
                    Dim z As New SHA256Managed
                    ' The ESS signing-certificate-v2 attribute holds the SHA-256 hash of the
                    ' signer certificate; the OID is SHA-256.
                    Dim essCertId As EssCertIDv2 = New EssCertIDv2(New AlgorithmIdentifier(New DerObjectIdentifier("2.16.840.1.101.3.4.2.1")), z.ComputeHash(myCerts(myCurrentCert).cert.RawData))
                    Dim scert As SigningCertificateV2 = New SigningCertificateV2(New EssCertIDv2() {essCertId})
                    Dim contentInfo As ContentInfo = New ContentInfo(ms.ToArray)
                    ' With detached False, the content is embedded in the signature, so the .p7s
                    ' holds the file itself.
                    Dim signedCms As New SignedCms(contentInfo, False)
                    Dim cmsSigner As New CmsSigner(SubjectIdentifierType.IssuerAndSerialNumber, myCerts(myCurrentCert).cert)
                    cmsSigner.DigestAlgorithm = New Oid("2.16.840.1.101.3.4.2.1")
                    cmsSigner.SignedAttributes.Add(New Pkcs9SigningTime())
                    ' The OID is id-aa-signingCertificateV2, which binds the signing certificate
                    ' into the signed attributes alongside the signing time.
                    cmsSigner.SignedAttributes.Add(New AsnEncodedData(New Oid("1.2.840.113549.1.9.16.2.47"), scert.GetEncoded))
                    signedCms.ComputeSignature(cmsSigner)
                    IO.File.WriteAllBytes(f & ".p7s", signedCms.Encode)
                    r = True
                End If
            Else
                IO.File.WriteAllBytes(f, ms.ToArray)
                r = True
            End If
        Catch ex As Exception
        End Try
        Return r
    End Function
End Class
