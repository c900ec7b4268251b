' Uploads pending tax declarations as PDF files to the ANAF portals and then polls the status
' pages until each one has a receipt, a final error or a retry time. bgt_transmite takes up to 100
' due records in stare_tip 3, makes sure the current certificate has a working portal session,
' posts the PDF stored in GridFS, and hands the response page to bg_getindex. bg_getindex either
' stores the registration index (moving the record to stare_tip 4) or sets an error or retry
' state. bgt_stare later takes due records in stare_tip 4, reads their status table and moves them
' on. Both loops write each record back by _id before checking for cancellation.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Partial Public Class proces


    ''' <summary>
    ''' Root page of the e-guvernare upload site, used both to probe an existing session and to
    ''' start a new login.
    ''' </summary>
    Const agovroot As String = "https://decl.anaf.mfinante.gov.ro"
    ''' <summary>
    ''' Prefix for the receipt download URL in bgt_stare; it is assigned outside this code.
    ''' </summary>
    Public stareroot As String
    ''' <summary>
    ''' Stays empty until an e-guvernare login has succeeded; while it is non-empty, bgt_transmite
    ''' first tries the cheaper probe of the existing session before logging in again.
    ''' </summary>
    Dim agsyroot As String
    ''' <summary>
    ''' User agent sent only on uploads that go to the SPV path; other uploads use USAG.
    ''' </summary>
    Private Const USAG_AN As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 6.2; WOW64; Trident/7.0; .NET4.0C; .NET4.0E)"
    ''' <summary>
    ''' Applied to a rejection page in bg_getindex, where every match is removed before the page
    ''' text is stored in stare_text.
    ''' </summary>
    Public html_strip As Regex


    ''' <summary>
    ''' Runs one upload pass: for each due declaration it authenticates on the portal that matches
    ''' its type, posts the PDF and sets the next state, and it persists every record it handles
    ''' unless the pass stops early.
    ''' </summary>
    Private Sub bgt_transmite()

        bgt.ReportProgress(0, New Object() {0, "Transmitere declarații"})

        Dim c_up As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        Dim c_de As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")

        ' Picks records in stare_tip 3 whose time_start is already due. The cutoff is taken in UTC
        ' because the MongoDB driver stores DateTime values as UTC; at most 100 records are
        ' handled per pass.
        Dim lde As List(Of oDe) = c_de.Find(Builders(Of oDe).Filter.And(
            Builders(Of oDe).Filter.Lte(Of DateTime)("time_start", DateTime.Now.ToUniversalTime()),
            Builders(Of oDe).Filter.Eq(Of Integer)("stare_tip", 3))).Limit(100).ToList

        For Each de As oDe In lde

            ' Checked again before each record so that a stare_tip of 21 on the "de" entry of the
            ' "up" collection ends the pass at once, leaving the current record unwritten.
            Dim doc_up As oUp = c_up.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "de")).FirstOrDefault
            If Not IsNothing(doc_up) AndAlso doc_up.stare_tip = 21 Then Exit Sub

            ' An empty result lets the upload go ahead with myCerts(myCurrentCert); any other text
            ' is taken as the failure reason and ends in a non-retried error.
            Dim ssc As String = SetCurrentCertByCUI(de.cui)
            If ssc = "" Then

                Dim url_upload As String = "https://decl.anaf.mfinante.gov.ro/WAS6DUS/displayFile.do"

                ' The prefix "d" or "s" marks which portal was used when results are added to tts
                ' under the keys pref & "a" and pref & "u".
                Dim pref As String = "d"
                If DateTime.Compare(de.time_init, Nothing) = 0 Then
                    de.time_init = DateTime.Now
                End If
                ' These declaration types are sent through the SPV site; every other type goes
                ' through e-guvernare.
                If Array.IndexOf({"D2", "D3", "D5", "D6", "D7", "D8", "C801", "C802"}, de.tip) > -1 Then

                    url_upload = "https://www.anaf.ro/WAS6DUS/displayFile.do"
                    ssc = "Autentificarea în SPV a eșuat."
                    pref = "s"
                    ' ssc was preset to the failure text, so it is cleared only when the upload
                    ' page already offers displayFile.do, which means the existing SPV session is
                    ' still valid.
                    Dim xw As New accesswebpage With {
                        .metoda = "GET", .url = "https://www.anaf.ro/WAS6DUS/"
                    }
                    If xw.go AndAlso xw.raspuns.Contains("WAS6DUS/displayFile.do") Then
                        ssc = ""
                    End If
                    ' The session did not answer, so the SPV cookies are reset and the login
                    ' status page is requested; when its body contains "myinternet/ANAF", the
                    ' upload page is probed once more.
                    If ssc <> "" Then

                        myCerts(myCurrentCert).cook_spv = New CookieContainer
                        xw = New accesswebpage With {
                            .url = "https://login.anaf.ro/status.html", .metoda = "GET", .savecookies = True
                        }
                        If xw.go Then
                            If xw.raspuns.Contains("myinternet/ANAF") Then

                                xw = New accesswebpage With {
                                    .metoda = "GET", .url = "https://www.anaf.ro/WAS6DUS/"
                                }
                                If xw.go Then
                                    If xw.raspuns.Contains("WAS6DUS/displayFile.do") Then
                                        tts.Add(pref & "a", de.time_init)
                                        ssc = ""
                                    End If
                                Else
                                    ssc = xw.err
                                End If
                            Else
                                ' A status page without the expected marker is kept as the error
                                ' text itself.
                                ssc = xw.raspuns
                            End If
                        Else
                            ssc = xw.err
                        End If
                    End If
                Else

                    ' Same pattern as the SPV branch: ssc starts as the failure text and only a
                    ' page offering displayFile.do clears it.
                    ssc = "Autentificarea în e-guvernare a eșuat."
                    If agsyroot <> "" Then
                        Dim ac As New accesswebpage With {
                            .metoda = "GET", .url = agovroot
                        }
                        If ac.go AndAlso ac.raspuns.Contains("displayFile.do") Then
                            ssc = ""
                        End If
                    End If
                    ' A fresh login: the e-guvernare cookies are reset, then a page asking the
                    ' user to authenticate leads to a POST of vhost=standard to the policy
                    ' endpoint.
                    If ssc <> "" Then
                        Dim ac As New accesswebpage With {
                            .url = agovroot, .metoda = "GET", .savecookies = True
                        }
                        myCerts(myCurrentCert).cook_egov = New CookieContainer
                        If ac.go Then
                            If ac.raspuns.Contains("va autentificati") Then
                                ac.url = "https://decl.anaf.mfinante.gov.ro/my.policy"
                                ac.metoda = "POST"
                                ac.stringdata = "vhost=standard"
                                If ac.go Then
                                    ' When the policy response contains a "dummy" field, its value
                                    ' is posted back once more before the final check for the
                                    ' upload page.
                                    If ac.raspuns.Contains("dummy") Then
                                        ac.stringdata = "dummy=" & valueintre(ac.raspuns, "value=""", """/>")
                                        ac.go()
                                    End If
                                    ' Only a fresh login that succeeds sets agsyroot and records
                                    ' the login time in tts; a session that passed the probe
                                    ' records nothing.
                                    If ac.raspuns.Contains("displayFile.do") Then
                                        agsyroot = "https://decl.anaf.mfinante.gov.ro/WAS6DUS"
                                        tts.Add(pref & "a", de.time_init)
                                        ssc = ""
                                    End If
                                Else
                                    ssc &= " " & ac.err
                                End If
                            End If
                        Else
                            ssc &= " " & ac.err
                        End If

                    End If
                End If

                If ssc = "" Then

                    ' Checked again so that an upload never proceeds with an unset time_init.
                    If DateTime.Compare(de.time_init, Nothing) = 0 Then
                        de.time_init = DateTime.Now
                    End If

                    Try
                        ' The PDF is read from GridFS by de.file_PDF into memory before the
                        ' multipart body is built.
                        Dim mp As MemoryStream = New MemoryStream
                        Dim gb As GridFSBucket = New GridFSBucket(db)
                        gb.DownloadToStream(de.file_PDF, mp)

                        Dim pdf_doc As Byte() = mp.ToArray
                        mp.Close()

                        ' The boundary is 27 dashes followed by a random non-negative integer; the
                        ' same value goes into the Content-Type header, and the body separators
                        ' add "--" in front and, for the closing one, also after it.
                        Dim dds As String = "---------------------------"
                        Dim ds As String = New Random().Next().ToString()
                        Dim Boundary As String = dds + ds
                        Dim bg As String = "--" + Boundary

                        Dim sbh As StringBuilder = New StringBuilder
                        sbh.Append(bg)
                        sbh.Append(vbCrLf)
                        sbh.Append("Content-Disposition: form-data; name=""linkdoc""; filename=""" & de._id.ToString() & ".pdf""" & vbCrLf)
                        sbh.Append("Content-Type: application/pdf" & vbCrLf)
                        sbh.Append(vbCrLf)
                        Dim hd As Byte() = Encoding.UTF8.GetBytes(sbh.ToString())
                        Dim sbf As StringBuilder = New StringBuilder
                        sbf.Append(vbCrLf)
                        sbf.Append(bg + "--" + vbCrLf)
                        Dim ft As Byte() = Encoding.UTF8.GetBytes(sbf.ToString())

                        Dim msa As MemoryStream = New MemoryStream
                        msa.Write(hd, 0, hd.Length)
                        ' In simulation mode the request is still sent, but with the file part
                        ' left empty.
                        If Not simulare Then
                            msa.Write(pdf_doc, 0, pdf_doc.Length)
                        End If
                        msa.Write(ft, 0, ft.Length)
                        Dim byteBoundary = msa.ToArray

                        ' Timeout is 300000 ms, five minutes. The client certificate and the
                        ' cookie container of the current certificate carry the session that was
                        ' set up above.
                        Dim r As HttpWebRequest = WebRequest.Create(webhost(url_upload))
                        r.Timeout = 300000
                        r.KeepAlive = True
                        r.UserAgent = USAG
                        If url_upload.Contains("anaf.ro") Then
                            r.UserAgent = USAG_AN
                        End If
                        r.Method = "POST"
                        r.ClientCertificates.Add(myCerts(myCurrentCert).cert)
                        r.CookieContainer = myCerts(myCurrentCert).cook_egov
                        ' SPV uploads use the SPV cookie jar and the e-guvernare ones use the
                        ' e-guvernare jar, matching the login branch that ran.
                        If url_upload.Contains("anaf.ro") Then
                            r.CookieContainer = myCerts(myCurrentCert).cook_spv
                        End If
                        r.ContentType = "multipart/form-data; boundary=" + Boundary
                        ' ContentLength must equal the full buffered body, so the whole body is
                        ' built in memory before any byte is sent.
                        r.ContentLength = byteBoundary.Length
                        Dim upStream As Stream = r.GetRequestStream()
                        Try

                        Dim bufferLength As Integer = 4096
                        Dim i As Integer = 0

                        ' The body is written in 4096-byte chunks with progress reported after
                        ' each one. For example, 10000 bytes are written as 4096, 4096 and 1808
                        ' bytes, reporting 40, 81 and 100; because the condition is <=, a length
                        ' that is an exact multiple of 4096 ends with a zero-byte write.
                        While i <= byteBoundary.Length
                            Dim len_read As Integer = byteBoundary.Length - i
                            If len_read > bufferLength Then
                                len_read = bufferLength
                            End If
                            upStream.Write(byteBoundary, i, len_read)
                            Try
                                ' Progress reporting errors are ignored so that they cannot
                                ' interrupt the upload.
                                bgt.ReportProgress(CInt((i + len_read) / byteBoundary.Length * 100), New Object() {0, "Transmitere declarație"})
                            Catch ex As Exception

                            End Try
                            i += bufferLength
                        End While
                        Catch
                            ' A failed write aborts the request and rethrows, so the outer handler
                            ' schedules a retry.
                            r.Abort()
                            Throw
                        End Try

                        upStream.Close()

                        bgt.ReportProgress(100, New Object() {0, "Transmitere declarație"})

                        Dim hr As HttpWebResponse = r.GetResponse
                        upStream = hr.GetResponseStream
                        Dim rsr As StreamReader = New StreamReader(upStream)
                        Dim r_up As String = rsr.ReadToEnd
                        rsr.Close()
                        upStream.Close()
                        hr.Close()

                        ' In simulation mode the real response is replaced by a fixed page
                        ' carrying the black-bold marker, so bg_getindex takes its index branch.
                        If simulare Then
                            Thread.Sleep(500)
                            r_up = ".. <b style=""color:#000000"">538562270</b> .."
                        End If
                        bg_getindex(de, r_up)

                        ' Only a record that bg_getindex moved to stare_tip 4 (index received)
                        ' counts as a successful upload in tts.
                        If de.stare_tip = 4 Then
                            tts.Add(pref & "u", de.time_init)
                        Else
                            tts.Add(pref & "u", False)
                        End If

                    Catch ex As Exception
                        ' The error response of a WebException is closed so that its connection is
                        ' released; every upload failure is then retried.
                        If TypeOf ex Is WebException AndAlso DirectCast(ex, WebException).Response IsNot Nothing Then DirectCast(ex, WebException).Response.Close()
                        bg_transmite_err(de, "Upload fișier a eșuat: " & ex.Message, True)
                    End Try
                Else
                    tts.Add(pref & "a", False)
                    ' Authentication failures are retried unless the message mentions SSL/TLS, in
                    ' which case the record goes straight to the final error state.
                    bg_transmite_err(de, ssc, Not ssc.Contains("SSL/TLS"))
                End If
            Else
                bg_transmite_err(de, "Transmiterea a eșuat: " & ssc)
            End If
            ' Each record is written back whole by _id, whatever branch it took.
            c_de.ReplaceOne(Builders(Of oDe).Filter.Eq(Of ObjectId)("_id", de._id), de)

            ' Cancellation is checked only after the write, so the record in hand is never left
            ' half-updated.
            If bgt.CancellationPending Then
                Exit Sub

            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets either a delayed retry in stare_tip 3 or the terminal error state 14. The retry window
    ''' is opened by the first failure and lasts 30 minutes, with a new attempt 5 minutes after each
    ''' failure. For example, a first failure at 10:00 sets time_stop to 10:30; a failure at 10:26
    ''' would set time_start to 10:31, which is not before time_stop, so the record becomes error
    ''' 14, kept for 30 days.
    ''' </summary>
    Private Sub bg_transmite_err(ByRef myDe As oDe, ByVal msg As String, Optional ByVal retry As Boolean = False)
        Dim _retry As Boolean = False

        If retry Then
            ' time_stop is only set when it still holds the default DateTime, so later retries
            ' keep the original deadline.
            If myDe.time_stop = Nothing Then
                myDe.time_stop = Date.Now.AddMinutes(30)
            End If
            myDe.time_start = Date.Now.AddMinutes(5)
            If myDe.time_start < myDe.time_stop Then
                _retry = True
                myDe.stare_tip = 3
                myDe.stare_text = "Transmitere amânată (" & msg & ")"
            End If
        End If

        If Not _retry Then
            myDe.time_start = Nothing
            myDe.time_stop = Date.Now.AddDays(30)
            myDe.stare_tip = 14
            myDe.stare_text = msg
        End If

    End Sub

    ''' <summary>
    ''' Reads the portal's answer to an upload and classifies it by markers in the HTML: a red error
    ''' text, a rejection, maintenance, or an index in black bold. Changes go only to the passed
    ''' record and the cookie jars; the caller persists the record.
    ''' </summary>
    Private Sub bg_getindex(ByRef myDe As oDe, Optional ByVal s As String = "")

        Dim _return As Boolean = False

        ' For a record in stare_tip 30 the page saved earlier under its recip_id is read back and
        ' replaces s; a missing file leaves s as passed.
        If myDe.stare_tip = 30 Then
            Dim fn As String = AppData & "index-" & myDe.recip_id & ".htm"
            Try
                Dim sr As StreamReader = New StreamReader(fn)
                s = sr.ReadToEnd
                sr.Close()
            Catch ex As Exception

            End Try
        End If

        ' The text after the red-style marker, up to the next "<", is the server's error message.
        If s.Contains("red"">") Then

            _return = True
            Dim mr As String = valueintre(s, "red"">", "<")

            ' The bd01 technical error keeps stare_tip unchanged and only pushes time_start by 15
            ' minutes, so the same record is tried again later.
            If mr.Contains("Eroare tehnica bd01") Then
                myDe.time_start = DateTime.Now.AddMinutes(15)
                myDe.stare_text = "Transmitere amânată (" & mr & ")"
            Else
                myDe.time_start = Nothing
                myDe.time_stop = DateTime.Now.AddDays(30)
                myDe.stare_tip = 14
                myDe.stare_text = "Server ANAF: " & mr
            End If

        ElseIf s.Contains("Rejected") Then

            ' A rejection clears both cookie jars so that the next attempt logs in again.
            myCerts(myCurrentCert).cook_spv = New CookieContainer
            myCerts(myCurrentCert).cook_egov = New CookieContainer
            _return = True
            bg_transmite_err(myDe, "Server ANAF: " & html_strip.Replace(s, ""), True)
            ' Overrides the 5-minute delay set by bg_transmite_err with 10 seconds, whichever
            ' state that call chose.
            myDe.time_start = DateTime.Now.AddSeconds(10)

        ElseIf s.ToLower.Contains("mentenanta") Then

            ' A maintenance page is treated as a final error, not as a retry.
            _return = True
            myDe.time_start = Nothing
            myDe.time_stop = DateTime.Now.AddDays(30)
            myDe.stare_tip = 14
            myDe.stare_text = "Server ANAF: indisponibil / mentenanță"

        ElseIf s.Contains("#000000"">") Then

            _return = True
            Dim tid As String = valueintre(s, "#000000"">", "<")
            Dim c_de As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
            ' The delay before the first status check grows with the number of records in
            ' stare_tip 0 to 9 other than 4.
            Dim nr As Long = c_de.CountDocuments(Builders(Of oDe).Filter.And(
                   Builders(Of oDe).Filter.Gte(Of Integer)("stare_tip", 0),
                   Builders(Of oDe).Filter.Lte(Of Integer)("stare_tip", 9),
                   Builders(Of oDe).Filter.Ne(Of Integer)("stare_tip", 4)))

            ' Delay in minutes is nr/12 rounded and clamped to 1..15. For example, 40 records give
            ' 3.33, rounded to 3 minutes; 5 records give 0, raised to 1; 300 give 25, capped at
            ' 15. Math.Round rounds halves to even, so 30 records give 2.
            Dim dai As Double = Math.Max(1, Math.Min(Math.Round(nr / 12), 15))
            ' CLng throws if the captured text is not numeric; in bgt_transmite that exception is
            ' caught by the upload handler and scheduled as a retry.
            myDe.recip_id = CLng(tid)
            myDe.stare_tip = 4
            myDe.time_start = DateTime.Now.AddMinutes(dai)
            myDe.time_stop = DateTime.Now.AddDays(5)
            myDe.stare_text = "Așteaptă starea"

        End If

        ' Nothing was recognised. Only a record still in stare_tip 3 is moved to stare_tip 30 with
        ' a timestamp as recip_id; a record already in 30 is left as it is.
        If Not _return Then
            If myDe.stare_tip = 3 Then
                ' The timestamp is used both as recip_id and in the file name, so the file can be
                ' found again later through recip_id.
                Dim mr As Long = timest(DateTime.Now)
                myDe.time_start = DateTime.Now.AddMinutes(30)
                myDe.time_stop = Nothing
                myDe.recip_id = mr
                myDe.stare_tip = 30
                myDe.stare_text = "Imposibilă obținerea indexului"
                ' The unrecognised page is written to AppData, then read back as bytes for the
                ' upload below.
                Dim sw As StreamWriter = New StreamWriter(AppData & "index-" & mr & ".htm")
                sw.Write(s)
                sw.Close()

                Dim fn As String = "index-" & myDe.recip_id & ".htm"
                Dim fs As FileStream = New FileStream(AppData & "index-" & mr & ".htm", FileMode.Open, FileAccess.Read)
                Dim fcont(fs.Length - 1) As Byte
                fs.Read(fcont, 0, fs.Length)
                fs.Close()

                ' The saved page is posted as a multipart form with an indexfile part and a who
                ' part.
                Dim ac As New accesswebpage With {
                    .url = "https://index-upload.example/inx.php"
                }

                Dim dds As String = "---------------------------"
                Dim ds As String = dds + New Random().Next().ToString()
                ac.contenttype = "multipart/form-data; boundary=" + ds
                Dim bg As String = "--" + ds

                Dim sbh As StringBuilder = New StringBuilder
                sbh.Append(bg)
                sbh.Append(vbCrLf)
                sbh.Append("Content-Disposition: form-data; name=""indexfile""; filename=""" & fn & """" & vbCrLf)
                sbh.Append("Content-Type: text/html" & vbCrLf)
                sbh.Append(vbCrLf)
                Dim hd As Byte() = Encoding.UTF8.GetBytes(sbh.ToString())

                ' text footer
                Dim sbf As StringBuilder = New StringBuilder
                sbf.Append(vbCrLf)
                sbf.Append(bg & vbCrLf)
                ' The who field carries the current certificate key and the program version.
                sbf.Append("Content-Disposition: form-data; name=""who""" & vbCrLf)
                sbf.Append(vbCrLf)
                sbf.Append(myCurrentCert & " v." & versiune.ToString)
                sbf.Append(vbCrLf)
                sbf.Append(bg & "--" & vbCrLf)
                Dim ft As Byte() = Encoding.UTF8.GetBytes(sbf.ToString())

                Dim msa As MemoryStream = New MemoryStream
                msa.Write(hd, 0, hd.Length)
                msa.Write(fcont, 0, fcont.Length)
                msa.Write(ft, 0, ft.Length)
                ac.bytearray = msa.ToArray
                ac.go()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs one status pass over up to 100 due records in stare_tip 4. Each one is classified from
    ''' the status page for its recip_id and CUI, and then either rescheduled with addDelay or moved
    ''' to stare_tip 5, 14 or 32.
    ''' </summary>
    Private Sub bgt_stare()

        bgt.ReportProgress(0, New Object() {0, "Stare declarații"})

        Dim c_de As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        Dim lde As List(Of oDe) = c_de.Find(Builders(Of oDe).Filter.And(
            Builders(Of oDe).Filter.Lte(Of DateTime)("time_start", DateTime.Now.ToUniversalTime()),
            Builders(Of oDe).Filter.Eq(Of Integer)("stare_tip", 4))).Limit(100).ToList
        For Each de As oDe In lde

            If DateTime.Compare(de.time_init, Nothing) = 0 Then
                de.time_init = DateTime.Now
            End If

            Dim wesr As String = ""
            Dim lr As New List(Of Long)
            ' Records whose text begins with R_MULTI_INIT keep that prefix in later status texts
            ' and are matched against older indexes instead of their own.
            If de.stare_text.StartsWith("R_MULTI_INIT") Then
                wesr = "R_MULTI_INIT "
                ' Collects every recip_id already used by records with the same CUI, type and
                ' month, including this record, so that none of them is picked as the earlier
                ' index.
                Dim le As List(Of oDe) = c_de.Find(Builders(Of oDe).Filter.And(
                    Builders(Of oDe).Filter.Eq(Of Long)("cui", de.cui),
                    Builders(Of oDe).Filter.Eq(Of String)("tip", de.tip),
                    Builders(Of oDe).Filter.Eq(Of String)("luna", de.luna),
                    Builders(Of oDe).Filter.Gt(Of Integer)("recip_id", 0)
                )).ToList
                For Each e As oDe In le
                    lr.Add(e.recip_id)
                Next

            End If

            ' A result starting with "!" is treated as an error message, handled in the last
            ' branch.
            Dim rt As String = get_stare_page("ghiseu=N&id=" & de.recip_id & "&cui=" & de.cui)
            If Not rt.StartsWith("!") Then

                ' When the page asks to check the CUI, the record is rescheduled and the receipt
                ' PDF is requested directly; a body longer than 100 bytes is taken as a ready
                ' receipt.
                If rt.Contains("Verificati introducerea cui-lui") Then

                    de.time_start = addDelay(de.time_init, 1)
                    de.stare_text = wesr & "În tranzit, așteaptă starea"

                    Dim ac As New accesswebpage With {
                        .url = stareroot & "StareD112/ObtineRecipisa?numefisier=" & de.recip_id & ".pdf", .metoda = "GET"
                    }
                    If ac.go AndAlso ac.bytearray.Length > 100 Then
                        de.stare_tip = 5
                        de.time_start = Nothing
                        de.time_stop = DateTime.Now.AddDays(2)
                        de.stare_text = "Așteaptă recipisa"
                    End If

                ElseIf rt.Contains("<td>" & de.recip_id & "</td>") Then

                    ' Each table row that starts with a numeric cell is split into its cells; only
                    ' rows with 4 or 6 cells are read.
                    Dim ok As Boolean = False
                    Dim rgds As Regex = New Regex("<td>\d+<\/td>.+?<\/tr>", RegexOptions.Singleline)
                    Dim rgd As Regex = New Regex("<td>(.*?)<\/td>", RegexOptions.Singleline)
                    Dim md As Match = rgds.Match(rt)
                    While md.Success
                        Dim k As String = md.Groups(0).Captures(0).Value
                        Dim ded As MatchCollection = rgd.Matches(k)
                        If ded.Count = 4 Or ded.Count = 6 Then

                            ' Six slots cover both layouts. Cell text has CR and LF removed, <br>
                            ' turned into spaces, runs of spaces collapsed and the ends trimmed.
                            Dim d2s As String() = {"", "", "", "", "", ""}
                            Dim ii As Integer = 0
                            For Each xx As Match In ded
                                d2s(ii) = xx.Groups(1).Captures(0).Value
                                d2s(ii) = d2s(ii).Replace(vbCr, "")
                                d2s(ii) = d2s(ii).Replace(vbLf, "")
                                d2s(ii) = d2s(ii).Replace("<br>", " ")
                                While d2s(ii).Contains("  ")
                                    d2s(ii) = d2s(ii).Replace("  ", " ")
                                End While
                                d2s(ii) = d2s(ii).Trim
                                ii += 1
                            Next

                            Dim rid As Long = 0
                            Dim rti As String = ""
                            Dim rst As String = ""
                            Dim rdt As Date = Nothing
                            Dim rlnk As String = ""

                            ' Four-cell rows hold index, status, date (dd.MM.yyyy) and link.
                            ' Six-cell rows hold index, type, status, an unread cell, link and
                            ' date (yyyy-MM-dd). A date that fails to parse leaves rdt at its
                            ' default value.
                            Select Case ded.Count
                                Case 4
                                    rid = Long.Parse(d2s(0))
                                    rst = d2s(1)
                                    rdt = Nothing
                                    Date.TryParseExact(d2s(2), "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, rdt)
                                    rlnk = d2s(3)
                                Case 6
                                    rid = Long.Parse(d2s(0))
                                    rti = d2s(1)
                                    rst = d2s(2)
                                    rdt = Nothing
                                    Date.TryParseExact(d2s(5), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, rdt)
                                    rlnk = d2s(4)
                            End Select

                            ' In R_MULTI_INIT mode a row is accepted when it is valid, has a
                            ' smaller index than the record, its type matches or is blank,
                            ' recip_data minus its date is at most 2 days, and its index is not
                            ' already used by a related record.
                            If wesr <> "" AndAlso (rti = de.tip Or rti = "") AndAlso rst.Contains("Documentul este valid") AndAlso rid < de.recip_id Then

                                If (de.recip_data.toRomanianTime - rdt).TotalDays <= 2 AndAlso Not lr.Contains(rid) Then

                                    de.recip_id = rid
                                    de.stare_tip = 5
                                    de.time_start = Nothing
                                    de.time_stop = DateTime.Now.AddDays(2)
                                    de.stare_text = "Așteaptă recipisa"
                                    ok = True
                                    Exit While

                                End If

                            End If

                            ' In normal mode only the row with the record's own index decides the
                            ' outcome, and the first such row ends the scan.
                            If wesr = "" AndAlso rid = de.recip_id Then

                                ' A receipt link means the receipt can be fetched, so the record
                                ' moves to stare_tip 5 for two days.
                                If rlnk.Contains("/ObtineRecipisa?numefisier=") Then

                                    de.stare_tip = 5
                                    de.time_start = Nothing
                                    de.time_stop = DateTime.Now.AddDays(2)
                                    de.stare_text = "Așteaptă recipisa"

                                ElseIf rst.Contains("In prelucrare") Then

                                    de.time_start = addDelay(de.time_init, 1)
                                    de.stare_text = wesr & "În prelucrare, așteaptă starea"

                                ElseIf rst.Contains("Documentul este valid") Or rst.Contains("Documentul are erori de validare") Then

                                    ' A final status with no link is taken as a receipt that is no
                                    ' longer downloadable, and the record leaves polling for good.
                                    de.stare_tip = 32
                                    de.time_start = Nothing
                                    de.time_stop = Nothing
                                    de.stare_text = "Recipisa mai veche de 60 zile nu mai este disponibilă pentru descărcare"

                                Else

                                    de.stare_tip = 14
                                    de.time_start = Nothing
                                    de.time_stop = DateTime.Now.AddDays(30)
                                    de.stare_text = "Server ANAF: " & rst

                                End If

                                ok = True
                                Exit While
                            End If

                        End If

                        md = md.NextMatch
                    End While

                    ' When no row matched, a multi-init record ends in stare_tip 32, while a
                    ' normal record is only rescheduled and reported to tts as a failed check.
                    If Not ok Then
                        If wesr <> "" Then
                            de.stare_tip = 32
                            de.time_start = Nothing
                            de.time_stop = DateTime.Now.AddDays(30)
                            de.stare_text = "Recipisa inițială validă nu a fost găsită"
                        Else
                            de.time_start = addDelay(de.time_init, 1)
                            de.stare_text = wesr & "Așteptare stare amânată (Tabel malformat)"
                            tts.Add("ds", False)
                        End If
                    End If

                ElseIf rt.Contains("Starea:</td>") Then

                    ' Single-status pages hold the status in the first cell after the "Starea:"
                    ' label.
                    rt = valueintre(rt, "Starea:</td>", "/td>")
                    rt = valueintre(rt, "<td>", "<").Trim(" "c)

                    If rt.Contains("In prelucrare") Then

                        de.time_start = addDelay(de.time_init, 1)
                        de.stare_text = wesr & "În prelucrare, așteaptă starea"

                    Else

                        de.stare_tip = 14
                        de.time_start = Nothing
                        de.time_stop = DateTime.Now.AddDays(30)
                        de.stare_text = "Server ANAF: " & rt

                    End If

                Else

                    de.time_start = addDelay(de.time_init, 1)
                    de.stare_text = wesr & "Așteaptă starea (index negăsit)"

                End If

            Else
                ' Error text from the status request is stored without its leading "!" and the
                ' record is rescheduled.
                de.time_start = addDelay(de.time_init, 1)
                de.stare_text = wesr & "Așteptare stare amânată (Server ANAF: " & rt.Substring(1) & ")"
                tts.Add("ds", False)
            End If

            ' Any move out of stare_tip 4 is reported to tts together with time_init.
            If de.stare_tip <> 4 Then
                tts.Add("ds", de.time_init)
            End If

            ' Written back whole by _id; cancellation is checked only afterwards, as in
            ' bgt_transmite.
            c_de.ReplaceOne(Builders(Of oDe).Filter.Eq(Of ObjectId)("_id", de._id), de)

            If bgt.CancellationPending Then
                Exit Sub
            End If
        Next
    End Sub

End Class
