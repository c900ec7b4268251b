' Moves invoice records in the "fa" collection through stages held in stare_tip, using three
' background-worker passes that each take due records (time_start not later than now) of one
' stage. bgt_faverificare validates stage 2 records with the ANAF validation service and moves
' them to stage 3. bgt_fatransmite uploads stage 3 records and moves them to stage 4 with an
' upload index, and bgt_fastare polls stage 4 records until a download id moves them to stage 5.
' Final failures go to stage 12 or 14 with a time_stop, which none of these passes select again,
' while transient errors only push time_start forward so a later pass retries the same stage. Each
' processed record gets its certificate set from its CUI before any call out, is written back
' whole with ReplaceOne, and the loop stops early when the worker is cancelled.
Imports ixvebex.proces
Imports MongoDB
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Partial Public Class proces
    Private Sub bgt_faverificare()
        bgt.ReportProgress(0, New Object() {0, "Verificare facturi"})
        Dim col As IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
        ' At most 50 due records are taken per call; any others wait for a later pass.
        Dim ls As List(Of oFa) = col.Find(Builders(Of oFa).Filter.And({Builders(Of oFa).Filter.Lte("time_start", Date.Now.ToUniversalTime), Builders(Of oFa).Filter.Eq("stare_tip", 2)})).Limit(50).ToList
        Dim nrof As Integer = 0
        For Each doc In ls
            SetCurrentCertByCUI(doc.cui)
            Dim ers As String = ""
            ' An empty file_hash skips the duplicate check. Otherwise any other record with the
            ' same hash whose stage is already past this one counts as a duplicate, and the "1)"
            ' prefix makes the record end in final stage 12 rather than be retried.
            If doc.file_hash <> "" Then
                Dim duplicat As oFa = col.Find(Builders(Of oFa).Filter.And({Builders(Of oFa).Filter.Ne("_id", doc._id), Builders(Of oFa).Filter.Eq("file_hash", doc.file_hash), Builders(Of oFa).Filter.Gt("stare_tip", doc.stare_tip)})).FirstOrDefault
                If Not IsNothing(duplicat) Then ers = "1) Un fișier identic există deja (" & duplicat.recip_data.toRomanianTime.ToString("yyyy-MM-dd") & ")"
            End If
            ' Only UBL and CN files are validated. Because And does not short-circuit, spike() is
            ' called for every record, even when a duplicate was found. When this block is skipped
            ' with ers still empty, the record goes on to stage 3 without validation.
            If ers = "" AndAlso (doc.standard = "UBL" Or doc.standard = "CN") And Not spike() Then
                SetCurrentCertByCUI(doc.cui)
                Dim bk As New GridFSBucket(db)
                Dim xb As Byte() = {}
                Dim codxml As String = ""
                Dim xd As New XmlDocument
                Using ms As New MemoryStream
                    ' The stored XML is read from GridFS into memory and parsed, so it can be
                    ' rewritten before sending.
                    bk.DownloadToStream(doc.file_XML, ms)
                    ms.Position = 0
                    xd.Load(ms)
                End Using
                Dim xrt As XmlElement = xd.DocumentElement
                Dim xam As XmlAttributeCollection = xrt.Attributes
                ' Attributes whose name contains schemalocation, in any letter case, are collected
                ' first and removed in a second loop, so the attribute collection is not changed
                ' while it is being enumerated.
                Dim toRemove As New List(Of XmlAttribute)
                For Each xn As XmlAttribute In xam
                    If xn.Name.ToString.ToLower.Contains("schemalocation") Then toRemove.Add(xn)
                Next
                For Each xn As XmlAttribute In toRemove
                    xrt.Attributes.Remove(xn)
                Next
                Using ms As New MemoryStream
                    ' The document is saved as UTF-8 without a byte order mark. These rewritten
                    ' bytes, not the stored file, are what both validation requests send.
                    Using sw As New StreamWriter(ms, New System.Text.UTF8Encoding(False))
                        xd.Save(sw)
                        xb = ms.ToArray
                    End Using
                End Using
                ' The standard picks the validation code used in both the REST URL and the form
                ' field. No other standard can reach this point.
                Select Case doc.standard
                    Case "UBL" : codxml = "FACT1"
                    Case "CN" : codxml = "FCN"
                End Select
                Dim wb As New accesswebpage With {.metoda = "POST", .savecookies = False, .url = "https://webservicesp.anaf.ro/prod/FCTEL/rest/validare/" & codxml, .contenttype = "text/plain;charset=UTF-8", .bytearray = xb}
                ' time_init is stamped only when empty, so retries and the later stages keep the
                ' time of the first attempt.
                If doc.time_init = Nothing Then doc.time_init = Date.Now
                If Not wb.go Then ers += wb.err
                ' A successful call whose body is not wrapped in braces is treated as an error,
                ' which sends the record to the five-minute retry below.
                If ers = "" AndAlso (Not wb.raspuns.StartsWith("{") Or Not wb.raspuns.EndsWith("}")) Then ers += "Răspunsul nu este în format JSON: " & wb.raspuns
                ' On these two errors, the file is sent instead as a multipart form to a second
                ' page. Its HTML result is converted to the same JSON shape the first service
                ' returns, so the parsing after this block serves both paths.
                If ers.Contains("Request Rejected") Or ers.Contains("Not Found") Then
                    ' The Content-Type header carries the bare boundary. The body lines use it
                    ' with a leading "--", and the closing line adds a trailing "--", as multipart
                    ' form data requires.
                    Dim boundary As String = "---------------------------" & New Random().Next.ToString
                    wb = New accesswebpage With {.url = "https://www.anaf.ro/uploadxmi/", .contenttype = "multipart/form-data; boundary=" & boundary}
                    boundary = "--" & boundary
                    Dim dataTop As New Text.StringBuilder
                    dataTop.Append(boundary) : dataTop.Append(vbCrLf)
                    dataTop.Append("Content-Disposition: form-data; name=""fisier""; filename=""fisier.xml""" & vbCrLf)
                    dataTop.Append("Content-Type: text/xml" & vbCrLf) : dataTop.Append(vbCrLf)
                    Dim bytedataTop As Byte() = Text.Encoding.UTF8.GetBytes(dataTop.ToString)
                    Dim dataBot As New Text.StringBuilder
                    dataBot.Append(vbCrLf)
                    ' dataBot holds the text that follows the file bytes: a line break, the part
                    ' appended by form_append, then the closing boundary.
                    form_append(dataBot, boundary, "standard", codxml)
                    dataBot.Append(boundary & "--" & vbCrLf)
                    Dim bytedataBot As Byte() = Text.Encoding.UTF8.GetBytes(dataBot.ToString)
                    ' The body is the header text, the raw XML bytes and the trailing text,
                    ' written in that order.
                    Dim ms As New MemoryStream
                    ms.Write(bytedataTop, 0, bytedataTop.Length)
                    ms.Write(xb, 0, xb.Length)
                    ms.Write(bytedataBot, 0, bytedataBot.Length)
                    wb.bytearray = ms.ToArray
                    If wb.go Then
                        Dim re As New Text.RegularExpressions.Regex("<h2>(.+?)<\/h2>", System.Text.RegularExpressions.RegexOptions.Singleline)
                        Dim m As Text.RegularExpressions.Match = re.Match(wb.raspuns)
                        ' If no h2 heading is found, ers keeps the original error and the record
                        ' is retried.
                        If m.Success Then
                            ers = ""
                            Dim fav As New oFavrez
                            ' Each h2 heading is one message. The valid-file heading stops the
                            ' loop, the invalid-file intro heading is skipped, and every other
                            ' heading becomes an error message. For example, the intro plus two
                            ' error headings gives two messages and stare nok.
                            While m.Success
                                Dim msj As String = m.Groups(1).Captures(0).Value
                                If msj = "Fisierul XML este valid" Then
                                    Exit While
                                ElseIf msj <> "Fisierul XML fisier.xml nu este valid. Au fost identificate urmatoarele erori:" Then
                                    fav.Messages.Add(New oFavmsg With {.message = msj})
                                End If
                                m = m.NextMatch()
                            End While
                            If fav.Messages.Count > 0 Then fav.stare = "nok"
                            wb.raspuns = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(fav)
                        End If
                    Else
                        ers += wb.err
                    End If
                End If
                If ers = "" Then
                    tts.Add("fv", doc.time_init)
                    ' For a JSON object, Deserialize(Of Object) returns a dictionary, which is
                    ' read here through late binding. Each Messages entry is numbered and
                    ' separated by a blank line, so two messages become "1) a", a blank line, then
                    ' "2) b". Any message makes ers start with "1)", which the branch below treats
                    ' as a final failure.
                    Dim js As Object = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(wb.raspuns)
                    If js.containskey("Messages") Then
                        Dim i As Integer = 0
                        For Each x In js("Messages")
                            i += 1
                            ers += If(ers <> "", Environment.NewLine & Environment.NewLine, "") & i & ") " & x("message").ToString
                        Next
                    End If
                Else
                    tts.Add("fv", False)
                End If
            End If
            ' Spaces and commas are trimmed from both ends, so an error made only of those
            ' characters counts as success.
            ers = ers.Trim(New Char() {Chr(32), Chr(44)})
            ' Empty means valid: stage 3, kept one day. A "1)" prefix, from a duplicate or from
            ' validation messages, is final: stage 12, kept 30 days. Anything else leaves stage 2
            ' and retries in five minutes.
            If ers = "" Then
                doc.stare_tip = 3
                doc.stare_text = "Așteaptă transmiterea"
                doc.time_stop = Date.Now.AddDays(1)
            ElseIf ers.StartsWith("1)") Then
                doc.stare_tip = 12
                doc.stare_text = "Verificarea a eșuat: " & ers
                doc.time_stop = Date.Now.AddDays(30)
            Else
                doc.time_start = Date.Now.AddMinutes(5)
                doc.stare_text = "Verificare amânată (" & errfromjson(ers) & ")"
            End If
            col.ReplaceOne(Builders(Of oFa).Filter.Eq("_id", doc._id), doc)
            nrof += 1
            ' The Double ratio is converted to Integer for the percentage, so the first of three
            ' records reports 33 and the third reports 100.
            bgt.ReportProgress(nrof / ls.Count * 100, New Object() {0, "Verificare facturi"})
            If bgt.CancellationPending Then Exit For
        Next
        bgt.ReportProgress(100, New Object() {0, "Verificare facturi"})
    End Sub
    Private Sub bgt_fatransmite()
        bgt.ReportProgress(0, New Object() {0, "Transmitere facturi"})
        Dim utc As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        Dim col As IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
        ' The batch size here comes from limoauth rather than the fixed 50 used for verification.
        Dim ls As List(Of oFa) = col.Find(Builders(Of oFa).Filter.And({Builders(Of oFa).Filter.Lte("time_start", Date.Now.ToUniversalTime), Builders(Of oFa).Filter.Eq("stare_tip", 3)})).Limit(limoauth).ToList
        For Each doc In ls
            ' The "up" record with id fv is read again before every upload, so a stage 21 value
            ' set meanwhile stops the batch before the next record.
            Dim du As oUp = utc.Find(Builders(Of oUp).Filter.Eq("_id", "fv")).FirstOrDefault
            If Not IsNothing(du) Then
                If du.stare_tip = 21 Then
                    Exit For
                End If
            End If
            SetCurrentCertByCUI(doc.cui)
            ' When spike() returns True, the record is neither sent nor written back, so it stays
            ' in stage 3 for a later pass.
            If Not spike() Then
                Dim ers As String = ""
                Dim bk As New GridFSBucket(db)
                Dim xb As Byte() = {}
                xb = bk.DownloadAsBytes(doc.file_XML())
                ' The bytes are uploaded as stored, without the schemaLocation removal done for
                ' validation.
                Dim wb As New accesswebpage With {.metoda = "POST", .savecookies = False, .url = efroot & "upload?standard=" & doc.standard & "&cif=" & doc.cui, .contenttype = "application/xml;charset=UTF-8", .bytearray = xb}
                ' A zero cui_c adds extern=DA to the query, and an fact_itc of 389 adds
                ' autofactura=DA.
                If doc.cui_c = 0 Then wb.url &= "&extern=DA"
                If doc.fact_itc = 389 Then wb.url &= "&autofactura=DA"
                If doc.time_init = Nothing Then doc.time_init = Date.Now
                If Not wb.go Then ers += wb.err
                If ers = "" Then
                    Try
                        Dim xd As New XmlDocument
                        xd.LoadXml(wb.raspuns)
                        Dim root As XmlNode = xd.DocumentElement
                        ' An index_incarcare attribute on the root marks an accepted upload.
                        ' Without it the response must carry an Errors element; if it does not,
                        ' Item(0) is Nothing and the resulting exception is caught below as a
                        ' failure.
                        Dim id As XmlAttribute = root.Attributes("index_incarcare")
                        If Not IsNothing(id) Then
                            doc.recip_id = Long.Parse(id.InnerText.Trim)
                            ' dateResponse is parsed as yyyyMMddHHmm in the invariant culture,
                            ' read as a time in the ROtime zone and converted to UTC.
                            doc.recip_data = TimeZoneInfo.ConvertTime(DateTime.ParseExact(root.Attributes("dateResponse").Value, "yyyyMMddHHmm", System.Globalization.CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                            doc.stare_tip = 4
                            doc.stare_text = "Așteaptă starea"
                            doc.time_start = Date.Now.AddMinutes(1)
                            doc.time_stop = Date.Now.AddDays(5)
                        Else
                            Dim ce As String = xd.GetElementsByTagName("Errors").Item(0).Attributes("errorMessage").Value
                            ' An error containing niciun CIF keeps the record in stage 3 and
                            ' retries in an hour. Any other error is final stage 14.
                            If ce.Contains("niciun CIF") Then
                                doc.stare_text = "Transmitere amânată (ANAF nu a acordat încă drepturi de acces pentru certificatul dvs.)"
                                doc.time_start = Date.Now.AddHours(1)
                            Else
                                doc.stare_tip = 14
                                doc.stare_text = "Transmiterea a eșuat: " & ce
                                doc.time_start = Nothing
                                doc.time_stop = Date.Now.AddDays(30)
                            End If
                        End If
                        tts.Add("fu", doc.time_init)
                    Catch ex As Exception
                        ' Any failure while parsing, including a malformed index or date, ends the
                        ' record in stage 14, with the raw response kept in stare_text.
                        tts.Add("fu", False)
                        doc.stare_tip = 14
                        doc.stare_text = "Transmiterea a eșuat: Răspunsul nu este în format XML: " & ex.Message & " " & wb.raspuns
                        doc.time_start = Nothing
                        doc.time_stop = Date.Now.AddDays(30)
                    End Try
                Else
                    ' Transport errors keep stage 3 and retry after five minutes.
                    tts.Add("fu", False)
                    doc.time_start = Date.Now.AddMinutes(5)
                    doc.stare_text = "Transmitere amânată (" & errfromjson(ers) & ")"
                End If
                col.ReplaceOne(Builders(Of oFa).Filter.Eq("_id", doc._id), doc)
            End If
            If bgt.CancellationPending Then Exit For
        Next
    End Sub
    Private Sub bgt_fastare()
        bgt.ReportProgress(0, New Object() {0, "Stare facturi"})
        Dim col As IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
        Dim ls As List(Of oFa) = col.Find(Builders(Of oFa).Filter.And({Builders(Of oFa).Filter.Lte("time_start", Date.Now.ToUniversalTime), Builders(Of oFa).Filter.Eq("stare_tip", 4)})).Limit(limoauth).ToList
        For Each doc In ls
            SetCurrentCertByCUI(doc.cui)
            If Not spike() Then
                Dim ers As String = ""
                ' The upload index saved by bgt_fatransmite identifies the message whose status is
                ' requested.
                Dim wb As New accesswebpage With {.metoda = "GET", .savecookies = False, .url = efroot & "stareMesaj?id_incarcare=" & doc.recip_id}
                If doc.time_init = Nothing Then doc.time_init = Date.Now
                If Not wb.go Then ers += wb.err
                If ers = "" Then
                    Try
                        Dim xd As New XmlDocument
                        xd.LoadXml(wb.raspuns)
                        Dim root As XmlNode = xd.DocumentElement
                        Dim stare As XmlAttribute = root.Attributes("stare")
                        If Not IsNothing(stare) Then
                            ' Both ok and nok count as finished: the download id is saved and the
                            ' record moves to stage 5 with no next start. A still-processing
                            ' answer keeps stage 4 and reschedules from time_init through
                            ' addDelay. Any other value becomes the stare_text of final stage 14.
                            Select Case stare.Value
                                Case "ok", "nok"
                                    doc.mesaj_id = Long.Parse(root.Attributes("id_descarcare").Value.Trim)
                                    doc.stare_tip = 5
                                    doc.stare_text = "Așteaptă răspuns " & stare.Value
                                    doc.time_start = Nothing
                                    doc.time_stop = Date.Now.AddDays(2)
                                Case "in prelucrare"
                                    doc.stare_text = "În prelucrare, așteaptă starea"
                                    doc.time_start = addDelay(doc.time_init, 1)
                                Case Else
                                    doc.stare_tip = 14
                                    doc.stare_text = stare.Value
                                    doc.time_start = Nothing
                                    doc.time_stop = Date.Now.AddDays(30)
                            End Select
                        Else
                            Dim ce As String = xd.GetElementsByTagName("Errors").Item(0).Attributes("errorMessage").Value
                            ' An error containing facut deja postpones the next query to midnight
                            ' of the following day. Other errors are final.
                            If ce.Contains("facut deja") Then
                                doc.time_start = Date.Today.AddDays(1)
                                doc.stare_text = "Așteptare stare amânată (" & ce & ")"
                            Else
                                doc.stare_tip = 14
                                doc.time_start = Nothing
                                doc.time_stop = Date.Now.AddDays(30)
                                doc.stare_text = "Obținerea stării a eșuat: " & ce
                            End If
                        End If
                    Catch ex As Exception
                        ' Unlike the upload pass, this catch adds no tts entry itself. The stage
                        ' 14 check below adds time_init instead.
                        doc.stare_tip = 14
                        doc.stare_text = "Obținerea stării a eșuat: Răspunsul nu este în format XML: " & ex.Message & " " & wb.raspuns
                        doc.time_start = Nothing
                        doc.time_stop = Date.Now.AddDays(30)
                    End Try
                Else
                    ' A transport error keeps stage 4 and reschedules through addDelay, the same
                    ' way as a still-processing answer.
                    tts.Add("fs", False)
                    doc.time_start = addDelay(doc.time_init, 1)
                    doc.stare_text = "Așteptare stare amânată (" & errfromjson(ers) & ")"
                End If
                ' Only the outcomes that end polling, stage 5 or 14, add time_init to tts. A
                ' postponed query adds nothing unless the call itself failed.
                If doc.stare_tip = 5 Or doc.stare_tip = 14 Then
                    tts.Add("fs", doc.time_init)
                End If
                col.ReplaceOne(Builders(Of oFa).Filter.Eq("_id", doc._id), doc)
            End If
            If bgt.CancellationPending Then Exit For
        Next
    End Sub
End Class
