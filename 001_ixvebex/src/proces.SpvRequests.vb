' Takes up to 100 queued requests from the "sp" collection (state code 3, start time already
' reached) and submits each one to ANAF under the certificate selected for its CUI. The submission
' route depends on text inside the stored solicitare string: an SNMD form, a fiscal-certificate
' form, an SPV message with an optional GridFS attachment, or a REST query. The three web routes
' first test the existing SPV session and log in again through the status page only if that test
' fails. Each request ends as submitted (21), rejected (14) or postponed by five minutes, is saved
' back, and timings are added to tts under "sa", "su" or "sw".
Imports System.IO
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports System.Net
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text
Imports iTextSharp.text.html
Imports iTextSharp.text.xml
Imports iTextSharp.text.pdf
Imports System.Text
Imports System.util
Imports System.Security.Cryptography.X509Certificates
Imports ExcelLibrary.SpreadSheet
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml

Partial Public Class proces
    ''' <summary>
    ''' Minutes value used only at the end: a successful submission sets the company's spv_try to
    ''' now minus (INTERVAL_SPV - 3) minutes, e.g. 60 gives 57 minutes ago.
    ''' </summary>
    Public INTERVAL_SPV As Integer

#Region "spv-api"
    ''' <summary>
    ''' Runs on the bgt background worker, reporting progress through it and stopping between
    ''' requests when cancellation is pending.
    ''' </summary>
    Private Sub bgt_spvtransmite()
        bgt.ReportProgress(0, New Object() {0, "Transmitere solicitări"})
        Dim ccf = db.GetCollection(Of oCf)("cf")
        Dim col = db.GetCollection(Of oSp)("sp")
        ' The time_start filter compares against UTC now, and stare_tip 3 marks requests still
        ' waiting to be sent; the 100 limit bounds one pass, and the rest wait for a later call.
        Dim list = col.Find(Builders(Of oSp).Filter.And(
                New FilterDefinition(Of oSp)() {
                    Builders(Of oSp).Filter.Lte(Function(x) x.time_start, Date.Now.ToUniversalTime),
                    Builders(Of oSp).Filter.Eq(Function(x) x.stare_tip, 3)
                })).Limit(100).ToList
        ' errdesc is the single success flag for a request: empty means it went through or got a
        ' final answer, and non-empty means it is postponed at the end of the loop.
        Dim errdesc As String, acw As accesswebpage, s As String, xr As Boolean
        For Each i In list
            ' Returns empty text when a certificate for the CUI is available; otherwise that text
            ' is the error, no branch runs, and the request is postponed.
            errdesc = SetCurrentCertByCUI(i.cui)
            If errdesc = "" Then
                ' Select Case True takes the first Case whose condition holds, so a solicitare
                ' containing several markers is handled by the earliest matching branch.
                Select Case True
                    Case i.solicitare.Contains("form1%3A") ''cereri de pe www.anaf SNMD
                        ' st is the start time reported under "sa" after a fresh login attempt.
                        Dim st = Date.Now
                        ' Preset to the failure message, which is cleared only when the page
                        ' returned shows its own form address, meaning the session cookies still
                        ' work.
                        errdesc = "Autentificarea SPV a eșuat."
                        acw = New accesswebpage With {.metoda = "GET", .url = "https://www.anaf.ro/SNMD/solicitari.xhtml"}
                        If acw.go AndAlso acw.raspuns.Contains("SNMD/solicitari.xhtml") Then
                            errdesc = ""
                        End If
                        If errdesc <> "" Then
                            ' A new CookieContainer drops the stale session before logging in
                            ' again through the status page.
                            myCerts(myCurrentCert).cook_spv = New CookieContainer
                            acw = New accesswebpage With {.url = "https://login.anaf.ro/status.html", .metoda = "GET", .savecookies = True}
                            If acw.go Then
                                ' A login counts only if the status page mentions myinternet/SPV;
                                ' otherwise the whole page becomes the error text, later cut down
                                ' to "Acces interzis" when it contains that phrase.
                                If acw.raspuns.Contains("myinternet/SPV") Then
                                    acw = New accesswebpage With {.metoda = "GET", .url = "https://www.anaf.ro/SNMD/solicitari.xhtml"}
                                    If acw.go Then
                                        If acw.raspuns.Contains("SNMD/solicitari.xhtml") Then
                                            errdesc = ""
                                        End If
                                    Else
                                        errdesc = acw.err
                                    End If
                                Else
                                    errdesc = acw.raspuns
                                End If
                            Else
                                errdesc = acw.err
                            End If
                            If errdesc.Contains("Acces interzis") Then
                                errdesc = "Acces interzis"
                            End If
                            ' Login timing is recorded only when a re-login was attempted; a
                            ' failed one is recorded as False.
                            If errdesc = "" Then
                                tts.Add("sa", st)
                            Else
                                tts.Add("sa", False)
                            End If
                        End If
                        If errdesc = "" Then
                            Dim x, y As String
                            ' Date.MinValue means no earlier attempt, so a retried request keeps
                            ' its first attempt time and "su" measures from there.
                            If i.time_init = Date.MinValue Then
                                i.time_init = Date.Now
                            End If
                            ' Both values are read from the SNMD page still held in acw, from
                            ' either the first GET or the GET after login: x is the submit
                            ' button's name suffix and y the JSF ViewState, escaped because it
                            ' goes into a form-encoded body.
                            x = valueintre(acw.raspuns, "name=""form1:j_", """")
                            y = Uri.EscapeDataString(valueintre(acw.raspuns, "ViewState"" value=""", """"))
                            acw = New accesswebpage
                            acw.url = "https://www.anaf.ro/SNMD/solicitari.xhtml"
                            acw.metoda = "POST"
                            ' The stored solicitare already holds the form fields; the button,
                            ' submit flag and view state are appended so the server accepts the
                            ' post.
                            acw.stringdata = i.solicitare & "&form1%3Aj_" & x & "=Trimite&form1_SUBMIT=1&javax.faces.ViewState=" & y
                            If acw.go Then
                                s = acw.raspuns
                                ' A registration id means success: solicitare is replaced by the
                                ' digits of that id and the state becomes 21. Red text or a "lead"
                                ' element means rejection (state 14, time_stop 30 days ahead). Any
                                ' other page becomes errdesc and the request is retried.
                                If s.Contains("inregistrata cu id=") Then
                                    i.solicitare = onlynum(valueintre(s, "inregistrata cu id=", "<"))
                                    i.solicitat = Date.Now
                                    i.stare_tip = 21
                                    i.stare_text = "Solicitare efectuată"
                                    ' Once stare_tip leaves 3, the query at the top no longer
                                    ' selects the request, whatever time_start holds.
                                    i.time_start = Nothing
                                    i.time_stop = Nothing
                                ElseIf s.Contains("red;"">") Then
                                    i.stare_tip = 14
                                    i.stare_text = "Solicitare eșuată: " & valueintre(s, "red;"">", "<").Trim
                                    i.time_start = Nothing
                                    i.time_stop = Date.Now.AddDays(30)
                                ElseIf s.Contains("lead"">") Then
                                    i.stare_tip = 14
                                    i.stare_text = "Solicitare eșuată: " & valueintre(s, "lead"">", "<").Trim
                                    i.time_start = Nothing
                                    i.time_stop = Date.Now.AddDays(30)
                                Else
                                    errdesc = s
                                End If
                            Else
                                ' errdesc is empty here, so this just takes the transport error
                                ' text.
                                errdesc &= acw.err
                            End If
                            If errdesc = "" Then
                                tts.Add("su", i.time_init)
                            Else
                                tts.Add("su", False)
                            End If
                        End If
                    ' The fiscal-certificate route uses the cafav pages, and its stored solicitare
                    ' is posted unchanged as the complete form body.
                    Case i.solicitare.Contains("submitted") ''cereri Certificate de atestare fiscala
                        Dim st = Date.Now
                        errdesc = "Autentificarea SPV a eșuat."
                        acw = New accesswebpage With {.metoda = "GET", .url = "https://www.anaf.ro/cafav/"}
                        If acw.go AndAlso acw.raspuns.Contains("cafav/cafavfp.action") Then
                            errdesc = ""
                        End If
                        If errdesc <> "" Then
                            myCerts(myCurrentCert).cook_spv = New CookieContainer
                            acw = New accesswebpage With {.url = "https://login.anaf.ro/status.html", .metoda = "GET", .savecookies = True}
                            If acw.go Then
                                ' Unlike the SNMD route, a status page without myinternet/SPV
                                ' leaves the generic authentication message instead of copying the
                                ' page.
                                If acw.raspuns.Contains("myinternet/SPV") Then
                                    acw = New accesswebpage With {.metoda = "GET", .url = "https://www.anaf.ro/cafav/"}
                                    If acw.go Then
                                        If acw.raspuns.Contains("cafav/cafavfp.action") Then
                                            errdesc = ""
                                        End If
                                    Else
                                        errdesc = acw.err
                                    End If
                                End If
                            Else
                                errdesc = acw.err
                            End If
                            If errdesc = "" Then
                                tts.Add("sa", st)
                            Else
                                tts.Add("sa", False)
                            End If
                        End If
                        If errdesc = "" Then
                            If i.time_init = Date.MinValue Then
                                i.time_init = Date.Now
                            End If
                            acw = New accesswebpage
                            acw.url = "https://www.anaf.ro/cafav/cafavfp.action"
                            acw.metoda = "POST"
                            acw.stringdata = i.solicitare
                            If acw.go Then
                                s = acw.raspuns
                                If s.Contains("Număr de înregistrare : ") Then
                                    ' The id is taken from the blue font element after the label,
                                    ' and onlynum keeps only its digits.
                                    i.solicitare = onlynum(valueintre(s, "Număr de înregistrare : <font color = ""blue"">", "<"))
                                    i.solicitat = Date.Now
                                    i.stare_tip = 21
                                    i.stare_text = "Solicitare efectuată"
                                    ' This note changes stare_text, so the spv_try update at the
                                    ' end does not run for this request type.
                                    If i.tip = "Solicitare Certificat de atestare fiscală" Then
                                        i.stare_text &= ". Emitere în maxim 3 zile."
                                    End If
                                    i.time_start = Nothing
                                    i.time_stop = Nothing
                                ElseIf s.Contains("red"">") Then
                                    i.stare_tip = 14
                                    ' Cutting the page at the first red marker makes the following
                                    ' <p> search find the paragraph after the marker, not an
                                    ' earlier one.
                                    s = s.Substring(s.IndexOf("red"">"))
                                    i.stare_text = "Solicitare eșuată: " & valueintre(s, "<p>", "</p>").Trim
                                    i.time_start = Nothing
                                    i.time_stop = Date.Now.AddDays(30)
                                Else
                                    errdesc = s
                                End If
                            Else
                                errdesc &= acw.err
                            End If
                            If errdesc = "" Then
                                tts.Add("su", i.time_init)
                            Else
                                tts.Add("su", False)
                            End If
                        End If
                    ' The SPV message route posts a multipart form to asistspv, with an optional
                    ' file attachment.
                    Case i.solicitare.Contains("textintrebare") ''cereri mesaje SPV
                        Dim st = Date.Now
                        errdesc = "Autentificarea SPV ANAF a eșuat."
                        acw = New accesswebpage With {.metoda = "GET", .url = "https://www.anaf.ro/asistspv/"}
                        If acw.go AndAlso acw.raspuns.Contains("asistspv/asistspatiuprivat.do") Then
                            errdesc = ""
                        End If
                        If errdesc <> "" Then
                            myCerts(myCurrentCert).cook_spv = New CookieContainer
                            acw = New accesswebpage With {.url = "https://login.anaf.ro/status.html", .metoda = "GET", .savecookies = True}
                            If acw.go Then
                                If acw.raspuns.Contains("myinternet/SPV") Then
                                    acw = New accesswebpage With {.metoda = "GET", .url = "https://www.anaf.ro/asistspv/"}
                                    If acw.go Then
                                        If acw.raspuns.Contains("asistspv/asistspatiuprivat.do") Then
                                            errdesc = ""
                                        End If
                                    Else
                                        errdesc = acw.err
                                    End If
                                End If
                            Else
                                errdesc = acw.err
                            End If
                            If errdesc = "" Then
                                tts.Add("sa", st)
                            Else
                                tts.Add("sa", False)
                            End If
                        End If
                        If errdesc = "" Then
                            If i.time_init = Date.MinValue Then
                                i.time_init = Date.Now
                            End If
                            ' Without an attachment (file_att equal to Object0), the file part is
                            ' still sent, with no bytes, an empty file name and type
                            ' application/octet-stream.
                            Dim b() As Byte = {}, att_fn As New GridFSBucket(db, Nothing)
                            Dim fn = "", fe = "octet-stream"
                            If i.file_att <> Object0 Then
                                b = att_fn.DownloadAsBytes(i.file_att)
                                fe = i.att_ext
                                fn = "doc." & fe
                            End If
                            acw = New accesswebpage
                            acw.url = "https://www.anaf.ro/asistspv/asistspatiuprivat.do"
                            Dim b1 = "---------------------------"
                            ' The boundary gets a random number so it is unlikely to occur in the
                            ' content; in the body each separator is "--" plus the boundary, and
                            ' the last one also ends with "--".
                            Dim boundary = b1 & (New Random()).Next.ToString
                            acw.contenttype = "multipart/form-data; boundary=" & boundary
                            boundary = "--" & boundary
                            Dim multipart As New StringBuilder
                            ' The text fields come after the file part, so this leading CRLF ends
                            ' the file bytes before the next boundary line.
                            multipart.Append(vbCrLf)
                            ' Each name=value pair of the stored query string becomes its own form
                            ' field, with the value URL-decoded.
                            For Each f1 In i.solicitare.Split("&")
                                Dim f() = f1.Split("=")
                                form_append(multipart, boundary, f(0), Uri.UnescapeDataString(f(1)))
                            Next
                            multipart.Append(boundary & "--" & vbCrLf)
                            ' formfooter holds every text field plus the closing boundary;
                            ' formheader holds only the docum file-part headers.
                            Dim formfooter() As Byte = System.Text.Encoding.UTF8.GetBytes(multipart.ToString)
                            Dim multipart1 As New StringBuilder
                            multipart1.Append(boundary)
                            multipart1.Append(vbCrLf)
                            multipart1.Append("Content-Disposition: form-data; name=""docum""; filename=""" & fn & """" & vbCrLf)
                            multipart1.Append("Content-Type: application/" & fe & vbCrLf)
                            multipart1.Append(vbCrLf)
                            Dim formheader() As Byte = Encoding.UTF8.GetBytes(multipart1.ToString())
                            ' The body is assembled as file-part header, attachment bytes, then
                            ' the footer with the remaining fields.
                            Dim tmpms As New MemoryStream
                            tmpms.Write(formheader, 0, formheader.Length)
                            tmpms.Write(b, 0, b.Length)
                            tmpms.Write(formfooter, 0, formfooter.Length)
                            acw.bytearray = tmpms.ToArray()
                            If acw.go Then
                                s = acw.raspuns
                                If s.Contains("Număr de înregistrare: ") Then
                                    i.solicitare = onlynum(valueintre(s, "Număr de înregistrare: <font color = ""blue"">", "<"))
                                    i.solicitat = Date.Now
                                    ' On success this route leaves time_start and time_stop as
                                    ' they were, and its "Mesaj transmis" text does not trigger
                                    ' the spv_try update.
                                    i.stare_tip = 21
                                    i.stare_text = "Mesaj transmis"
                                ElseIf s.Contains("red"">") Then
                                    i.stare_tip = 14
                                    s = s.Substring(s.IndexOf("red"">"))
                                    i.stare_text = "Solicitare eșuată: " & valueintre(s, "</p>", "<br>").Trim
                                    i.time_start = Nothing
                                    i.time_stop = Date.Now.AddDays(30)
                                Else
                                    errdesc = s
                                End If
                            Else
                                errdesc &= acw.err
                            End If
                            If errdesc = "" Then
                                ' This route reports st, the start of this attempt, where the
                                ' other routes report time_init.
                                tts.Add("su", st)
                            Else
                                tts.Add("su", False)
                            End If
                        End If
                    ' Requests matching none of the markers go to the SPVWS2 REST endpoint, with
                    ' solicitare used as the query string and no cookies saved.
                    Case Else '' cereri prin api
                        If i.time_init = Date.MinValue Then
                            i.time_init = Date.Now
                        End If
                        acw = New accesswebpage() With {.metoda = "GET", .savecookies = False, .url = "https://webserviced.anaf.ro/SPVWS2/rest/cerere?" & i.solicitare}
                        If Not acw.go Then
                            errdesc &= acw.err
                        End If
                        ' The JSON check only tests that the text starts with "{" and ends with
                        ' "}"; Or evaluates both tests.
                        If errdesc = "" AndAlso (Not acw.raspuns.StartsWith("{") Or Not acw.raspuns.EndsWith("}")) Then
                            errdesc &= "Răspunsul nu este în format JSON."
                        End If
                        If errdesc = "" Then
                            Dim jser As New Web.Script.Serialization.JavaScriptSerializer
                            ' Deserializing to Object yields a dictionary, so containskey and
                            ' indexing below are late-bound calls.
                            Dim m = jser.Deserialize(Of Object)(acw.raspuns)
                            If m.containskey("id_solicitare") Then
                                i.solicitare = Convert.ToString(m("id_solicitare"))
                                i.solicitat = Date.Now
                                i.stare_tip = 21
                                i.stare_text = "Solicitare efectuată"
                                i.time_start = Nothing
                                i.time_stop = Nothing
                            ElseIf m.containskey("eroare") Then
                                i.stare_tip = 14
                                i.stare_text = "Solicitare eșuată: " & m("eroare")
                                i.time_start = Nothing
                                i.time_stop = Date.Now.AddDays(30)
                            Else
                                errdesc = acw.raspuns
                            End If
                        End If
                        If errdesc = "" Then
                            ' REST timings go under "sw", separate from the "su" timings of the
                            ' web forms.
                            tts.Add("sw", i.time_init)
                        Else
                            tts.Add("sw", False)
                        End If
                End Select
            End If
            ' Postponed requests keep stare_tip 3 and become eligible again five minutes later,
            ' with the reason shown in stare_text.
            If errdesc <> "" Then
                i.time_start = Date.Now.AddMinutes(5)
                i.stare_text = "Transmitere amânată (" & errdesc & ")"
            End If
            ' Only an exact "Solicitare efectuată" matches, so of all the success paths only the
            ' SNMD path and the REST path set spv_try.
            If i.stare_text = "Solicitare efectuată" Then 'daca a reusit, actualizez la cf SPV_try
                ccf.UpdateOne(Builders(Of oCf).Filter.Eq(Function(x) x._id, i.cui),
                    Builders(Of oCf).Update.Set(Function(x) x.spv_try, Date.Now.AddMinutes(-INTERVAL_SPV + 3)))
            End If
            ' The whole document is saved after each request, so finished work is kept even if the
            ' loop stops early.
            col.ReplaceOne(Builders(Of oSp).Filter.Eq(Function(x) x._id, i._id), i)
            ' Cancellation is checked only after the current request has been saved.
            If bgt.CancellationPending Then
                Exit Sub
            End If
        Next
    End Sub
#End Region

End Class
