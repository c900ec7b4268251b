' Refreshes stored data for the firms selected in the dialog and produces a PDF and an Excel
' report of old versus new values; it takes DoWorkEventArgs and reports progress through bgw. The
' stages run in order and each is gated by field names in e.Argument(3). First it can queue SPV
' VECTOR FISCAL requests and wait for them. Next it sends batched registry queries through
' pr.get_tva, then it reads declaration XML from GridFS, trezorerie, IBAN, the vector PDF and AMEF
' data for each firm. Each change becomes an oFiv row in the per-firm fir dictionary while cfs
' entries are edited in place, and these are written back with ReplaceOne only after the per-firm
' loop. A cancellation exits before that write-back.
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table
Imports System.Globalization
Imports MongoDB.Bson.IO
Imports MongoDB.Bson.Serialization
Imports System.Web.Script.Serialization
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text.pdf
Imports iTextSharp
Imports System.IO
Imports System.Xml
Imports iTextSharp.text
Imports ixvebex.proces

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    Private Sub vectordinspv_bw(sender As Object, e As DoWorkEventArgs)
        ' The work arguments arrive as an array; only index 0 and index 3 are read here, and index
        ' 3 lists the field names the user asked to refresh.
        Dim pr As proces = e.Argument(0)
        Dim drept As List(Of String) = e.Argument(3)
        ' The position in this list is the tiptva value, so tiptva 0, 1 or 2 is shown in the
        ' report as the matching label.
        Dim t As New List(Of String) From {"Neînregistrată în scopuri de TVA", "Înregistrată în scopuri de TVA", "Cod de TVA intracomunitar"}
        ' This single GridFS bucket is used for every download of declaration XML and SPV PDF
        ' files further down.
        Dim fs As New GridFSBucket(pr.db)
        Dim i As Long = 0
        Dim spc As IMongoCollection(Of oSp) = pr.db.GetCollection(Of oSp)("sp")
        Dim dec As IMongoCollection(Of oDe) = pr.db.GetCollection(Of oDe)("de")
        Dim fac As IMongoCollection(Of oFa) = pr.db.GetCollection(Of oFa)("fa")
        Dim trc As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
        Dim cfc As IMongoCollection(Of oCf) = pr.db.GetCollection(Of oCf)("cf")
        Dim acc As IMongoCollection(Of oAc) = pr.db.GetCollection(Of oAc)("ac")
        Dim upc As IMongoCollection(Of oUp) = pr.db.GetCollection(Of oUp)("up")
        Dim emplc As IMongoCollection(Of oEt) = pr.db.GetCollection(Of oEt)("et")
        Dim amefc As IMongoCollection(Of oEm) = pr.db.GetCollection(Of oEm)("em")
        ' Holds one oFir per selected firm, keyed like cfs, so every later stage can append oFiv
        ' rows with fir(key).v.Add without checking whether the entry exists.
        Dim fir As New Dictionary(Of Long, oFir)
        For Each f In cfs
            If sels.Contains(f.Key) Then
                fir.Add(f.Key, New oFir With {.nume = f.Value.firma, .cui = f.Value._id, .res = f.Value.res})
            End If
        Next
        ' The vector stage only queues requests and waits; the returned PDF is parsed later in the
        ' per-firm loop.
        If drept.Contains("Vector") Then
            bgw.ReportProgress(0, {2, "Căutare vector"})
            ' A run is refused while any VECTOR FISCAL request still has stare_tip 21, 3 or 5, so
            ' new requests never stack on top of unfinished ones.
            Dim li = spc.Find(Builders(Of oSp).Filter.And(
                              Builders(Of oSp).Filter.Eq("tip", "Solicitare VECTOR FISCAL"),
                              Builders(Of oSp).Filter.In("stare_tip", {21, 3, 5}))).ToList
            If li.Count > 0 Then
                Dim s As String = ""
                Dim j As Integer = 0
                ' j is incremented before the check, so the message lists at most six pending
                ' requests: with 10 pending, entries 1 to 6 are appended and the loop stops when j
                ' reaches 6.
                For Each orc In li
                    j = j + 1
                    s = s & Environment.NewLine & orc.data.ToLocalTime.ToString("yyyy-MM-dd") & " - " & orc.firma & ", "
                    If j > 5 Then Exit For
                Next
                e.Result = "Există " & li.Count & " solicitări SPV tip VECTOR FISCAL în curs de procesare:" & s & Environment.NewLine & "Așteptați finalizarea acestora, apoi încercați din nou."
                Exit Sub
            End If
            bgw.ReportProgress(0, {2, "Adaugă solicitări"})
            i = 0
            ' Default look-back window for an earlier request is the last 7 days.
            Dim wsTh As Date = Date.Today.AddDays(-7)
            For Each f In cfs
                If sels.Contains(f.Key) Then
                    ' Only keys below 10^12 get a vector request.
                    If f.Key < 10 ^ 12 Then
                        Dim dDec As Date = wsTh
                        ' Picks the newest D700 (by _id) received inside the window with stare_tip
                        ' 20 or 21. If one exists, its recip_data becomes the new window start, so
                        ' requests made before that declaration no longer count as recent.
                        Dim deD700 = dec.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Eq("cui", f.Value._id),
                                                                           Builders(Of oDe).Filter.Eq("tip", "D700"),
                                                                           Builders(Of oDe).Filter.Gt("recip_data", dDec.ToUniversalTime),
                                                                           Builders(Of oDe).Filter.In("stare_tip", {20, 21}))).Sort(Builders(Of oDe).Sort.Descending("_id")).FirstOrDefault
                        If Not IsNothing(deD700) Then dDec = deD700.recip_data
                        If f.Value.spv Then
                            ' A new request is inserted only when no sp document dated after dDec
                            ' either mentions this CUI in a duplicate VECTOR FISCAL detail or
                            ' carries the identical solicitare string, which stops repeated runs
                            ' from re-requesting within the window.
                            If spc.CountDocuments(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Gt("data", dDec.ToUniversalTime), Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Regex("detalii", New BsonRegularExpression("duplicat VECTOR FISCAL pentru CUI " & f.Value._id)), Builders(Of oSp).Filter.Eq("solicitare", "tip=VECTOR%20FISCAL&cui=" & f.Value._id)))) = 0 Then
                                Dim sp As New oSp
                                sp._id = ObjectId.GenerateNewId
                                sp.tip = "Solicitare VECTOR FISCAL"
                                sp.stare_text = "Așteaptă transmiterea solicitării"
                                ' time_stop is set one day ahead of the insertion time.
                                sp.time_stop = Date.Now.AddDays(1)
                                sp.firma = f.Value.firma
                                sp.cui = f.Value._id
                                sp.solicitare = "tip=VECTOR%20FISCAL&cui=" & sp.cui
                                ' stare_tip 3 is the same value the wait loop below polls for
                                ' until it disappears.
                                sp.stare_tip = 3
                                sp.solicitat = Date.Now
                                sp.usn = pr.myUsername
                                spc.InsertOne(sp)
                                i = i + 1
                            End If
                        End If
                    End If
                End If
            Next
            ' The waits happen only if at least one request was inserted in this run; i is reused,
            ' first as a seconds counter and then as a countdown.
            If i > 0 Then
                Dim j As Integer = 0
                i = 0
                Do
                    ' Counts every sp document with stare_tip 3, not only those inserted here, so
                    ' older requests in that state also prolong the wait.
                    j = spc.CountDocuments(Builders(Of oSp).Filter.Eq("stare_tip", 3))
                    bgw.ReportProgress(20, {0, "Așteaptă transmitere solicitări SPV de " & i & " secunde"})
                    Thread.Sleep(1000)
                    i = i + 1
                    If bgw.CancellationPending Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Loop Until j = 0 Or i > 60
                If i > 60 Then
                    e.Result = "Transmiterea solicitărilor SPV a eșuat."
                    Exit Sub
                End If
                ' After transmission a fixed 240 second countdown (4 * 60) is shown. Each second
                ' the countdown checks for cancellation, so the user can abort the wait.
                i = 4 * 60
                Do
                    bgw.ReportProgress(40, {0, "Așteaptă procesarea la ANAF " & i & " secunde"})
                    Thread.Sleep(1000)
                    i = i - 1
                    If bgw.CancellationPending Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Loop Until i = 0
            End If
            bgw.ReportProgress(80, {0, "Actualizează vector"})
        End If
        ' The registry lookup runs when at least one field supplied by the pr.get_tva response is
        ' requested.
        If drept.Contains("Nume") Or drept.Contains("Tip TVA") Or drept.Contains("Adresă") Or drept.Contains("Cod poștal") Or drept.Contains("CAEN") Or drept.Contains("Reg.Comerț") Or drept.Contains("Grupă") Then
            bgw.ReportProgress(0, {2, "Interogare server ANAF"})
            Dim lst As New List(Of String)
            Dim tboQ As String = ""
            Dim dt As String = Date.Today.ToString("yyyy-MM-dd")
            i = 0
            For Each kvp In cfs
                Dim as1 As String = kvp.Key.ToString
                If sels.Contains(kvp.Key) Then
                    ' Firms whose _id is 10^12 or more are left out of the registry batch. So are
                    ' keys of 9 or 10 characters that begin with 642.
                    If kvp.Value._id < 10 ^ 12 Then
                        If as1.Length < 9 OrElse as1.Length > 10 OrElse Not as1.StartsWith("642") Then
                            i = i + 1
                            If tboQ <> "" Then tboQ = tboQ & ","
                            ' Builds a comma-separated list of JSON objects, one per firm, each
                            ' pairing the cui with today's date.
                            tboQ = tboQ & "{""cui"":" & kvp.Value._id & ",""data"":""" & dt & """}"
                            ' Batches hold at most 100 firms: with 250 eligible firms lst ends up
                            ' with batches of 100, 100 and 50, the last one added after the loop.
                            If i = 100 Then
                                lst.Add(tboQ)
                                i = 0
                                tboQ = ""
                            End If
                        End If
                    End If
                End If
            Next
            If i > 0 Then lst.Add(tboQ)
            If drept.Contains("Nume") Or drept.Contains("Tip TVA") Or drept.Contains("Adresă") Or drept.Contains("Cod poștal") Or drept.Contains("CAEN") Or drept.Contains("Reg.Comerț") Or drept.Contains("Grupă") Then
                For Each q In lst
                    ' The response is processed only when it looks like a JSON object. Other
                    ' replies, such as an error text, are skipped, and those firms end up with
                    ' Indisponibil rows later.
                    tboQ = pr.get_tva(q, True, False)
                    If tboQ.StartsWith("{") AndAlso tboQ.EndsWith("}") Then
                        Dim stareS = New JavaScriptSerializer().Deserialize(Of Object)(tboQ)
                        ' The deserialized value is late bound; "found" must exist and hold at
                        ' least one element before any firm is updated.
                        If stareS.containskey("found") AndAlso DirectCast(stareS("found"), Collections.ICollection).Count > 0 Then
                            For Each v In stareS("found")
                                ' Each found element is converted to an oCf, and its _id is used
                                ' to index fir and cfs directly.
                                Dim firma As oCf = pr.j2cf(v)
                                If drept.Contains("Nume") Then
                                    ' A Nume row is recorded even when the name is unchanged, so
                                    ' the report shows identical old and new values in that case.
                                    fir(firma._id).v.Add(New oFiv With {.obe = "Nume", .vechi = cfs(firma._id).firma, .nou = firma.firma})
                                    ' When the name changes, it is also rewritten on every
                                    ' document carrying this cui in the de, fa, tr, sp, ac, em and
                                    ' et collections. These updates hit the database immediately,
                                    ' unlike the cfs edits that are saved at the end.
                                    If cfs(firma._id).firma <> firma.firma Then
                                        cfs(firma._id).firma = firma.firma
                                        dec.UpdateMany(Builders(Of oDe).Filter.Eq("cui", firma._id), Builders(Of oDe).Update.Set("firma", firma.firma))
                                        fac.UpdateMany(Builders(Of oFa).Filter.Eq("cui", firma._id), Builders(Of oFa).Update.Set("firma", firma.firma))
                                        trc.UpdateMany(Builders(Of oTr).Filter.Eq("cui", firma._id), Builders(Of oTr).Update.Set("firma", firma.firma))
                                        spc.UpdateMany(Builders(Of oSp).Filter.Eq("cui", firma._id), Builders(Of oSp).Update.Set("firma", firma.firma))
                                        acc.UpdateMany(Builders(Of oAc).Filter.Eq("cui", firma._id), Builders(Of oAc).Update.Set("firma", firma.firma))
                                        amefc.UpdateMany(Builders(Of oEm).Filter.Eq("cui", firma._id), Builders(Of oEm).Update.Set("firma", firma.firma))
                                        emplc.UpdateMany(Builders(Of oEt).Filter.Eq("cui", firma._id), Builders(Of oEt).Update.Set("firma", firma.firma))
                                    End If
                                End If
                                If drept.Contains("Tip TVA") Then
                                    ' Both old and new tiptva values are used as indexes into t,
                                    ' so they are expected to lie between 0 and 2.
                                    fir(firma._id).v.Add(New oFiv With {.obe = "Tip TVA", .vechi = t(cfs(firma._id).tiptva), .nou = t(firma.tiptva)})
                                    cfs(firma._id).tiptva = firma.tiptva
                                End If
                                If drept.Contains("Adresă") Then
                                    fir(firma._id).v.Add(New oFiv With {.obe = "Adresă", .vechi = cfs(firma._id).adresa, .nou = firma.adresa})
                                    cfs(firma._id).adresa = firma.adresa
                                End If
                                If drept.Contains("Cod poștal") Then
                                    ' An empty postal code in the response keeps the stored one,
                                    ' so the row then shows equal old and new values instead of
                                    ' blanking the field.
                                    If firma.cp = "" Then firma.cp = cfs(firma._id).cp
                                    fir(firma._id).v.Add(New oFiv With {.obe = "Cod poștal", .vechi = cfs(firma._id).cp, .nou = firma.cp})
                                    cfs(firma._id).cp = firma.cp
                                End If
                                If drept.Contains("CAEN") Then
                                    ' A CAEN of 0 in the response is treated the same way, as no
                                    ' data, and the stored code is kept.
                                    If firma.caen = 0 Then firma.caen = cfs(firma._id).caen
                                    fir(firma._id).v.Add(New oFiv With {.obe = "CAEN", .vechi = cfs(firma._id).caen, .nou = firma.caen})
                                    cfs(firma._id).caen = firma.caen
                                End If
                                If drept.Contains("Reg.Comerț") Then
                                    fir(firma._id).v.Add(New oFiv With {.obe = "Reg.Comerț", .vechi = cfs(firma._id).regcom, .nou = firma.regcom})
                                    cfs(firma._id).regcom = firma.regcom
                                End If
                                If drept.Contains("Grupă") Then
                                    fir(firma._id).v.Add(New oFiv With {.obe = "Grupă", .vechi = cfs(firma._id).grupa, .nou = firma.grupa})
                                    cfs(firma._id).grupa = firma.grupa
                                End If
                            Next
                        End If
                    End If
                    ' Cancellation is checked after each batch of up to 100 firms, not after each
                    ' firm.
                    If bgw.CancellationPending Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Next
            End If
        End If

        ' i now counts every entry of cfs, selected or not, to drive the progress percentage.
        i = 0
        bgw.ReportProgress(0, {0, "Actualizare firme"})
        For Each kvp In cfs
            i = i + 1
            If sels.Contains(kvp.Key) Then
                ' Progress is the position in the whole dictionary: the 50th of 200 entries
                ' reports 25 even if only a few are selected.
                bgw.ReportProgress(i / cfs.Count * 100, {0, "Actualizare " & kvp.Value.firma})
                ' Keys of 10^12 and above read their data from the newest D212 declaration. Other
                ' keys use D112 and fall back to D100.
                If kvp.Value._id >= 10 ^ 12 Then
                    If drept.Contains("Nume") Or drept.Contains("Adresă") Or drept.Contains("Email declarații") Or drept.Contains("Telefon mobil") Or drept.Contains("Reprezentant") Then
                        ' The newest D212 for this key is chosen by descending _id, and records
                        ' whose file_XML equals Form1.pr.Object0 are excluded.
                        Dim de = dec.Find(Builders(Of oDe).Filter.And(
                                                    Builders(Of oDe).Filter.Ne("file_XML", Form1.pr.Object0), Builders(Of oDe).Filter.Eq("cui", kvp.Key), Builders(Of oDe).Filter.Eq("tip", "D212"))).Sort(Builders(Of oDe).Sort.Descending("_id")).FirstOrDefault
                        If Not IsNothing(de) Then
                            Try
                                Dim m As New MemoryStream
                                ' The XML file is downloaded into memory and the stream is rewound
                                ' to position 0 before XmlDocument reads it; without the rewind
                                ' Load would start at the end of the stream.
                                fs.DownloadToStream(de.file_XML, m)
                                m.Position = 0
                                Dim doc = New XmlDocument
                                doc.Load(m)
                                Dim rad As XmlElement = doc.DocumentElement
                                If Not IsNothing(rad.Attributes("nume_c")) Then
                                    ' The name is stored upper case with commas removed and
                                    ' trimmed, and this form becomes the firm name.
                                    Dim s As String = rad.Attributes("nume_c").Value.Replace(",", "").Trim.ToUpper
                                    ' The representative is the same text in proper case with lone
                                    ' single-letter words removed: "POPESCU I ION" becomes
                                    ' "Popescu I Ion" and then "Popescu Ion".
                                    Dim r As String = System.Text.RegularExpressions.Regex.Replace(StrConv(s, VbStrConv.ProperCase), " \w{1} ", " ")
                                    If drept.Contains("Nume") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Nume", .vechi = cfs(kvp.Key).firma, .nou = s})
                                        cfs(kvp.Key).firma = s
                                    End If
                                    If drept.Contains("Reprezentant") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Reprezentant", .vechi = cfs(kvp.Key).rep, .nou = r})
                                        cfs(kvp.Key).rep = r
                                        ' A representative read from D212 gets the function
                                        ' Administrator only when no function is stored yet.
                                        If cfs(kvp.Key).repfun = "" Then
                                            cfs(kvp.Key).repfun = "Administrator"
                                        End If
                                    End If
                                End If
                                If Not IsNothing(rad.Attributes("adresa_c")) Then
                                    ' The address passes through Form1.pr.str_dia and proper case.
                                    ' Then each token that mixes digits and letters, such as "12a"
                                    ' or "Bl3", is replaced by what Form1.pr.upp returns for that
                                    ' match.
                                    Dim r2 As String = Form1.pr.str_dia(rad.Attributes("adresa_c").Value)
                                    r2 = StrConv(r2, VbStrConv.ProperCase)
                                    r2 = System.Text.RegularExpressions.Regex.Replace(r2, "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf Form1.pr.upp)
                                    If drept.Contains("Adresă") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Adresă", .vechi = cfs(kvp.Key).adresa, .nou = r2})
                                        cfs(kvp.Key).adresa = r2
                                    End If
                                End If
                                If Not IsNothing(rad.Attributes("email_c")) Then
                                    Dim s As String = rad.Attributes("email_c").Value
                                    If drept.Contains("Email declarații") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Email declarații", .vechi = cfs(kvp.Key).emaildecl, .nou = s})
                                        cfs(kvp.Key).emaildecl = s
                                    End If
                                End If
                                If Not IsNothing(rad.Attributes("telefon_c")) Then
                                    Dim s As String = rad.Attributes("telefon_c").Value
                                    If drept.Contains("Telefon mobil") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Telefon mobil", .vechi = cfs(kvp.Key).tel, .nou = s})
                                        cfs(kvp.Key).tel = s
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Else
                    If drept.Contains("Email declarații") Or drept.Contains("Telefon mobil") Or drept.Contains("Reprezentant") Then
                        ' citit records whether the D112 was read completely, and it decides
                        ' whether the D100 fallback runs.
                        Dim citit As Boolean = False
                        Dim de = dec.Find(Builders(Of oDe).Filter.And(
                                                    Builders(Of oDe).Filter.Ne("file_XML", Form1.pr.Object0), Builders(Of oDe).Filter.Eq("cui", kvp.Key), Builders(Of oDe).Filter.Eq("tip", "D112"))).Sort(Builders(Of oDe).Sort.Descending("_id")).FirstOrDefault
                        If Not IsNothing(de) Then
                            Try
                                Dim m As New MemoryStream
                                fs.DownloadToStream(de.file_XML, m)
                                m.Position = 0
                                Dim doc = New XmlDocument
                                doc.Load(m)
                                Dim rad As XmlElement = doc.DocumentElement
                                ' Contact data comes from the first angajator element. If there is
                                ' none, ang is Nothing, the attribute access throws inside the
                                ' Try, and citit stays False, so the D100 is tried.
                                Dim ang As XmlNode = doc.GetElementsByTagName("angajator").Item(0)
                                If Not IsNothing(ang.Attributes("mailFisc")) Then
                                    Dim s As String = ang.Attributes("mailFisc").Value
                                    If drept.Contains("Email declarații") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Email declarații", .vechi = cfs(kvp.Key).emaildecl, .nou = s})
                                        cfs(kvp.Key).emaildecl = s
                                    End If
                                End If
                                If Not IsNothing(ang.Attributes("telFisc")) Then
                                    Dim s As String = ang.Attributes("telFisc").Value
                                    If drept.Contains("Telefon mobil") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Telefon mobil", .vechi = cfs(kvp.Key).tel, .nou = s})
                                        cfs(kvp.Key).tel = s
                                    End If
                                End If
                                ' Only nume_declar and prenume_declar are checked; the
                                ' representative is stored as "nume prenume" and the function is
                                ' taken from functie_declar.
                                If Not IsNothing(rad.Attributes("nume_declar")) AndAlso Not IsNothing(rad.Attributes("prenume_declar")) Then
                                    Dim n As String = rad.Attributes("nume_declar").Value & " " & rad.Attributes("prenume_declar").Value
                                    Dim f As String = rad.Attributes("functie_declar").Value
                                    If drept.Contains("Reprezentant") Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Reprezentant", .vechi = cfs(kvp.Key).rep, .nou = n})
                                        cfs(kvp.Key).rep = n
                                        cfs(kvp.Key).repfun = f
                                    End If
                                End If
                                ' This is reached only when the whole D112 block ran without an
                                ' exception, even if none of the attributes were present.
                                citit = True
                            Catch ex As Exception
                            End Try
                        End If
                        If Not citit Then
                            de = dec.Find(Builders(Of oDe).Filter.And(
                                                    Builders(Of oDe).Filter.Ne("file_XML", Form1.pr.Object0), Builders(Of oDe).Filter.Eq("cui", kvp.Key), Builders(Of oDe).Filter.Eq("tip", "D100"))).Sort(Builders(Of oDe).Sort.Descending("_id")).FirstOrDefault
                            If Not IsNothing(de) Then
                                Try
                                    Dim m As New MemoryStream
                                    fs.DownloadToStream(de.file_XML, m)
                                    m.Position = 0
                                    Dim doc = New XmlDocument
                                    doc.Load(m)
                                    Dim rad As XmlElement = doc.DocumentElement
                                    ' The D100 carries contact data on the root element under
                                    ' different attribute names (mail, telefon) than the D112
                                    ' angajator element.
                                    If Not IsNothing(rad.Attributes("mail")) Then
                                        Dim s As String = rad.Attributes("mail").Value
                                        If drept.Contains("Email declarații") Then
                                            fir(kvp.Key).v.Add(New oFiv With {.obe = "Email declarații", .vechi = cfs(kvp.Key).emaildecl, .nou = s})
                                            cfs(kvp.Key).emaildecl = s
                                        End If
                                    End If
                                    If Not IsNothing(rad.Attributes("telefon")) Then
                                        Dim s As String = rad.Attributes("telefon").Value
                                        If drept.Contains("Telefon mobil") Then
                                            fir(kvp.Key).v.Add(New oFiv With {.obe = "Telefon mobil", .vechi = cfs(kvp.Key).tel, .nou = s})
                                            cfs(kvp.Key).tel = s
                                        End If
                                    End If
                                    If Not IsNothing(rad.Attributes("nume_declar")) AndAlso Not IsNothing(rad.Attributes("prenume_declar")) Then
                                        Dim n As String = rad.Attributes("nume_declar").Value & " " & rad.Attributes("prenume_declar").Value
                                        Dim f As String = rad.Attributes("functie_declar").Value
                                        If drept.Contains("Reprezentant") Then
                                            fir(kvp.Key).v.Add(New oFiv With {.obe = "Reprezentant", .vechi = cfs(kvp.Key).rep, .nou = n})
                                            cfs(kvp.Key).rep = n
                                            cfs(kvp.Key).repfun = f
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                End If

                ' The trezorerie is replaced only when pr.gettrez returns a non-empty code that
                ' exists in pr.trez_id. An unknown old code is shown as an empty old value.
                If drept.Contains("Trezorerie") Then
                    Dim tz As String = pr.gettrez(kvp.Value)
                    If tz <> "" AndAlso pr.trez_id.ContainsKey(tz) Then
                        Dim vech As String = ""
                        If pr.trez_id.ContainsKey(kvp.Value.trez) Then vech = pr.trez_id(kvp.Value.trez).nume
                        Dim nou As String = pr.trez_id(tz).nume
                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Trezorerie", .vechi = vech, .nou = nou})
                        cfs(kvp.Key).trez = tz
                    End If
                End If

                ' IBANs are merged, not replaced: new ones from pr.getIBANs are appended and
                ' existing ones are never removed. Old and new are joined with line breaks, one
                ' IBAN per line.
                If drept.Contains("IBAN") Then
                    Dim l As List(Of String) = pr.getIBANs(kvp.Key)
                    Dim vechi = String.Join(Environment.NewLine, cfs(kvp.Key).iban)
                    For Each ibn In l
                        If Not cfs(kvp.Key).iban.Contains(ibn) Then
                            cfs(kvp.Key).iban.Add(ibn)
                        End If
                    Next
                    Dim nou = String.Join(Environment.NewLine, cfs(kvp.Key).iban)
                    fir(kvp.Key).v.Add(New oFiv With {.obe = "IBAN", .vechi = vechi, .nou = nou})
                End If

                If bgw.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If

                ' The vector is read from the newest SPV response (by data) in stare_tip 20 whose
                ' detalii mention this CUI, which is the reply to the requests queued earlier.
                If drept.Contains("Vector") Then
                    Dim orc = spc.Find(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Eq("stare_tip", 20), Builders(Of oSp).Filter.Regex("detalii", New BsonRegularExpression("duplicat VECTOR FISCAL pentru CUI " & kvp.Value._id)))).Sort(Builders(Of oSp).Sort.Descending("data")).FirstOrDefault
                    If Not IsNothing(orc) Then
                        Dim fisier As Byte() = fs.DownloadAsBytes(orc.file_PDF)
                        Dim schimbat As Boolean = False
                        Dim r1 As New PdfReader(fisier)
                        Dim strp As String = ""
                        ' Text from all pages is concatenated with a location-based strategy so
                        ' that each table row comes out as one line for the multiline regex below.
                        For i1 = 1 To r1.NumberOfPages
                            strp = strp & iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(r1, i1, New iTextSharp.text.pdf.parser.LocationTextExtractionStrategy)
                        Next
                        r1.Close()
                        ' Each match is one obligation line: group 1 is the three-digit code,
                        ' groups 2 and 3 are the start month and year, groups 4 and 5 the optional
                        ' end month and year, and group 6 the period word. Example: "100 ...
                        ' 01/03/2015 31/12/2019 Lunara" gives code 100, start 2015.03, stop
                        ' 2019.12.
                        Dim r2 As New Regex("^(\d{3}).+? \d{2}\/(\d{2})\/(\d{4}) (?:\d{2}\/(\d{2})\/(\d{4})| \/  \/) (\w+)$", RegexOptions.Multiline)
                        Dim m As Match = r2.Match(strp)
                        Dim nos As New List(Of oVect)
                        Dim obes As New List(Of String)
                        While (m.Success)
                            Dim obe As String = m.Groups(1).Value
                            ' Months are stored as "yyyy.MM" strings so that plain string
                            ' comparison orders them in time.
                            Dim str As String = m.Groups(3).Value & "." & m.Groups(2).Value
                            Dim sto As String = m.Groups(5).Value & "." & m.Groups(4).Value
                            Dim per As String = m.Groups(6).Value
                            Dim nr As Integer = 0
                            ' With no end date both groups are empty and sto would be ".", so it
                            ' is normalised to "" meaning open-ended.
                            If sto = "." Then sto = ""
                            ' Entries that ended in or before 2018.01 are dropped: "2017.12" is
                            ' not greater than "2018.01", while "2019.12" and open-ended entries
                            ' are kept.
                            If sto > "2018.01" Or sto = "" Then
                                ' An unrecognised period word leaves nr at 0.
                                Select Case per
                                    Case "Lunara"
                                        nr = 1
                                    Case "Trimestriala"
                                        nr = 3
                                    Case "Semestriala"
                                        nr = 6
                                    Case "Anuala"
                                        nr = 12
                                End Select

                                Dim nv As New oVect With {.cat = 2, .obe = obe, .per = nr, .luna_start = str, .luna_stop = sto}
                                For Each v In cfs(kvp.Key).vector
                                    If v.cat = 2 Then
                                        ' Code 100 also matches stored codes 101 to 107 and code
                                        ' 120 matches 121 to 127, compared as three-character
                                        ' strings.
                                        If v.obe = obe Or (obe = "100" AndAlso v.obe >= "101" AndAlso v.obe <= "107") Or (obe = "120" AndAlso v.obe >= "121" AndAlso v.obe <= "127") Then
                                            If v.luna_start = str AndAlso v.luna_stop = sto Then
                                                ' nec and nue are carried over from a stored entry
                                                ' of the same obligation group with the same start
                                                ' and stop, so re-reading the vector keeps them.
                                                nv.nec = v.nec
                                                nv.nue = v.nue
                                            End If
                                        End If
                                    End If
                                Next
                                nos.Add(nv)
                                If Not obes.Contains(obe) Then obes.Add(obe)
                            End If
                            m = m.NextMatch()
                        End While
                        ' Each obligation code found in the PDF is handled once. Stored entries of
                        ' codes absent from the PDF are left untouched.
                        For Each ob In obes
                            Dim vVech As New oVect With {.per = 0},
                                vNou As New oVect With {.per = 0},
                                vSter As New List(Of oVect)
                            ' vNou ends up as the stored entry with the latest stop month, with an
                            ' open-ended entry taking precedence once seen. Every stored entry of
                            ' the group is queued for removal.
                            For Each v In cfs(kvp.Key).vector
                                If v.cat = 2 Then
                                    If v.obe = ob Or (ob = "100" AndAlso v.obe >= "101" AndAlso v.obe <= "107") Or (ob = "120" AndAlso v.obe >= "121" AndAlso v.obe <= "127") Then
                                        If v.luna_stop > vNou.luna_stop Or v.luna_stop = "" Then
                                            vNou = v
                                        End If
                                        vSter.Add(v)
                                    End If
                                End If
                            Next
                            For Each v In vSter
                                cfs(kvp.Key).vector.Remove(v)
                            Next
                            ' vVech is picked the same way from the newly parsed entries; despite
                            ' the names, the report below shows vNou as the old value and vVech as
                            ' the new one.
                            For Each v In nos
                                If v.cat = 2 Then
                                    If v.obe = ob Or (ob = "100" AndAlso v.obe >= "101" AndAlso v.obe <= "107") Or (ob = "120" AndAlso v.obe >= "121" AndAlso v.obe <= "127") Then
                                        If v.luna_stop > vVech.luna_stop Or v.luna_stop = "" Then
                                            vVech = v
                                        End If
                                    End If
                                End If
                            Next
                            ' A row is added only when the period or the stop month of the latest
                            ' entry differs between stored and parsed data.
                            If (vNou.per <> vVech.per) Or vNou.luna_stop <> vVech.luna_stop Then
                                fir(kvp.Key).v.Add(New oFiv With {.obe = "Vector " & ob, .vechi = per2txt(vNou.per) & If(vNou.luna_stop = "", "", " până la " & vNou.luna_stop), .nou = per2txt(vVech.per) & If(vVech.luna_stop = "", "", " până la " & vVech.luna_stop)})
                                schimbat = True
                            End If
                        Next

                        ' The parsed entries replace the removed ones, so after this step the
                        ' stored vector for those codes mirrors the PDF.
                        If nos.Count > 0 Then cfs(kvp.Key).vector.AddRange(nos)
                        If Not schimbat Then
                            ' strfis is the current month in the same "yyyy.MM" form, used to find
                            ' entries active today.
                            Dim strfis As String = Date.Today.ToString("yyyy.MM")
                            For Each v In cfs(kvp.Key).vector
                                If v.cat = 2 Then
                                    ' When nothing changed, every entry active in the current
                                    ' month is listed with equal old and new periods so the report
                                    ' still shows the vector.
                                    If v.luna_start <= strfis AndAlso (v.luna_stop = "" Or v.luna_stop >= strfis) Then
                                        fir(kvp.Key).v.Add(New oFiv With {.obe = "Vector " & v.obe, .vechi = per2txt(v.per), .nou = per2txt(v.per)})
                                        schimbat = True
                                    End If
                                End If
                            Next
                        End If
                        ' If there were no active entries either, a single Vector row with the
                        ' count of cat 2 entries is added.
                        If Not schimbat Then
                            Dim nr As Integer = 0
                            For Each v In cfs(kvp.Key).vector
                                If v.cat = 2 Then nr = nr + 1
                            Next
                            fir(kvp.Key).v.Add(New oFiv With {.obe = "Vector", .vechi = nr, .nou = nr})
                        End If
                    End If
                End If

                If drept.Contains("AMEF") Then
                    ' The AMEF stage starts from the first day of the current month. Each number
                    ' returned by getAmefsIn12L that is not yet stored as a cat 0 entry is added
                    ' with period 1.
                    Dim ause As New amefsUsed(pr.db, kvp.Value, New Date(Now.Year, Now.Month, 1))
                    Dim nev = ause.getAmefsIn12L()
                    For Each v In cfs(kvp.Key).vector
                        If v.cat = 0 Then
                            ' Stored cat 0 codes are converted with CLng before the lookup,
                            ' because nev holds numbers while obe is text.
                            If nev.Contains(CLng(v.obe)) Then nev.Remove(CLng(v.obe))
                        End If
                    Next
                    For Each n In nev
                        cfs(kvp.Key).vector.Add(New oVect With {.cat = 0, .obe = n, .per = 1})
                        fir(kvp.Key).v.Add(New oFiv With {.obe = "AMEF " & n, .nou = per2txt(1)})
                    Next
                End If

                ' Each requested field that got no row in this run receives one with its current
                ' value and Indisponibil. StartsWith lets rows such as "Vector 100" or "AMEF 123"
                ' count for Vector and AMEF.
                For Each s In drept
                    Dim e1 As Boolean = False
                    Dim ns As String = ""
                    Select Case s
                        Case "Nume"
                            ns = kvp.Value.firma
                        Case "Tip TVA"
                            ns = t(kvp.Value.tiptva)
                        Case "Adresă"
                            ns = kvp.Value.adresa
                        Case "Cod poștal"
                            ns = kvp.Value.cp
                        Case "Reg.Comerț"
                            ns = kvp.Value.regcom
                        Case "Email declarații"
                            ns = kvp.Value.emaildecl
                        Case "Telefon mobil"
                            ns = kvp.Value.tel
                        Case "Reprezentant"
                            ns = kvp.Value.rep
                        Case "Grupă"
                            ns = kvp.Value.grupa
                        Case "Trezorerie"
                            If pr.trez_id.ContainsKey(kvp.Value.trez) Then ns = pr.trez_id(kvp.Value.trez).nume
                        Case "IBAN"
                            ns = String.Join(Environment.NewLine, cfs(kvp.Key).iban)
                        Case "CAEN"
                            ns = kvp.Value.caen
                        Case "AMEF"
                            Dim nr As Integer = 0
                            For Each v In kvp.Value.vector
                                If v.cat = 0 Then nr = nr + 1
                            Next
                            ns = nr
                        Case "Vector"
                            Dim nr As Integer = 0
                            For Each v In kvp.Value.vector
                                If v.cat = 2 Then nr = nr + 1
                            Next
                            ns = nr
                    End Select
                    For Each fvi In fir(kvp.Key).v
                        If fvi.obe.StartsWith(s) Then e1 = True : Exit For
                    Next
                    If Not e1 Then
                        fir(kvp.Key).v.Add(New oFiv With {.obe = s, .vechi = ns, .nou = "Indisponibil"})
                    End If
                Next
                If bgw.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        Next
        ' Every selected firm's cf document is replaced whole with its cfs entry, and its oFir is
        ' collected for the report.
        Dim fi As New List(Of oFir)
        For Each f In fir
            cfc.ReplaceOne(Builders(Of oCf).Filter.Eq("_id", f.Key), cfs(f.Key))
            fi.Add(f.Value)
        Next
        bgw.ReportProgress(100, {0, "Informații actualizate pentru " & fi.Count & " firme"})
        ' Report rows are ordered by firm name.
        fi.Sort(Function(x, y) x.nume.CompareTo(y.nume))
        ' Relative PDF column widths, one per header in av.
        Dim avit As New List(Of Integer) From {25, 10, 15, 25, 25}
        Dim av As New List(Of String)
        av.AddRange({"Nume", "CIF", "Obiect", "Vechi", "Nou"})
        ' rf ends with a dot so that "pdf" and "xlsx" can be appended as extensions for the two
        ' report files.
        rf = pr.outfolder(False) & "raport_modificarifirme_" & pr.timest(Date.Now) & "."

        Using document As New iTextSharp.text.Document(PageSize.A4, 30, 30, 20, 30)
            Dim writer As PdfWriter
            Try
                writer = PdfWriter.GetInstance(document, New FileStream(rf & "pdf", FileMode.Create))
            Catch ex As Exception
                ' If the PDF file cannot be created, for instance because it is open elsewhere,
                ' the method returns without writing either report.
                Exit Sub
            End Try
            ' The character '7' sets PDF version 1.7 in iTextSharp.
            writer.PdfVersion = "7"c
            document.AddTitle("Raport actualizare firme")
            document.AddCreator("IxveBex")

            Dim events = New proces.pdfevents
            writer.PageEvent = events

            document.Open()

            ' The Windows font folder is registered so Arial can be found by name. Identity-H
            ' encoding lets the fonts render Romanian diacritics.
            iTextSharp.text.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            Dim fReg As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 12)
            Dim fBld As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 9, 1)
            Dim fSml As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 8)
            Dim fSmll As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 6, 0, New BaseColor(System.Drawing.Color.Gray))

            Dim p As New Paragraph("Raport actualizare firme", fReg) With {.Alignment = Element.ALIGN_CENTER}
            document.Add(p)

            p = New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), fSmll) With {.Alignment = Element.ALIGN_CENTER}
            document.Add(p)

            Dim table As New PdfPTable(avit.Count)
            ' HeaderRows = 1 repeats the header row on every page of the table.
            table.HeaderRows = 1
            table.SetWidths(avit.ToArray)
            table.WidthPercentage = 100
            table.DefaultCell.BorderColor = New BaseColor(System.Drawing.Color.Black)
            table.DefaultCell.Padding = 5

            For Each a In av
                Dim c As New PdfPCell(New Phrase(a, fBld))
                ' Vertical alignment 5 is Element.ALIGN_MIDDLE.
                c.VerticalAlignment = 5
                c.MinimumHeight = 20
                table.AddCell(c)
            Next

            For Each f In fi
                Dim c As New PdfPCell(New Phrase(f.nume, fSml))
                c.VerticalAlignment = 5
                ' The name and CIF cells span all of the firm's rows, so each firm appears once
                ' beside its list of changes.
                c.Rowspan = f.v.Count
                table.AddCell(c)
                c = New PdfPCell(New Phrase(f.cui, fSml))
                c.VerticalAlignment = 5
                ' Horizontal alignment 2 is Element.ALIGN_RIGHT.
                c.HorizontalAlignment = 2
                c.Rowspan = f.v.Count
                table.AddCell(c)
                For Each c1 In f.v
                    c = New PdfPCell(New Phrase(c1.obe, fSml))
                    c.VerticalAlignment = 5
                    table.AddCell(c)
                    c = New PdfPCell(New Phrase(c1.vechi, fSml))
                    c.VerticalAlignment = 5
                    table.AddCell(c)
                    c = New PdfPCell(New Phrase(c1.nou, fSml))
                    c.VerticalAlignment = 5
                    Dim cu = System.Drawing.Color.White
                    ' Indisponibil rows are shaded light salmon, changed values yellow, and
                    ' unchanged values stay white.
                    If c1.nou = "Indisponibil" Then
                        cu = System.Drawing.Color.LightSalmon
                    ElseIf c1.vechi <> c1.nou Then
                        cu = System.Drawing.Color.Yellow
                    End If
                    c.BackgroundColor = New BaseColor(cu)
                    table.AddCell(c)
                Next
            Next
            table.SpacingBefore = 15
            document.Add(table)
            document.Close()
        End Using

        Dim fx As New FileInfo(rf & "xlsx")
        Using ep As New ExcelPackage
            Dim ws As ExcelWorksheet = ep.Workbook.Worksheets.Add("Sheet1")
            i = 1
            ws.Row(1).Height = 30
            ' The Excel sheet gets an extra Responsabil column filled from each firm's res value.
            av.Add("Responsabil")
            Dim j As Integer = 1
            For Each a In av
                ws.Cells(1, j).Value = a
                If a.Contains("Data") Then ws.Column(j).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                j = j + 1
            Next
            For Each f In fi
                For Each c In f.v
                    i = i + 1
                    ws.Cells(i, 1).Value = f.nume
                    ws.Cells(i, 2).Value = f.cui
                    ws.Cells(i, 3).Value = c.obe
                    ws.Cells(i, 4).Value = c.vechi
                    ws.Cells(i, 5).Value = c.nou
                    ws.Cells(i, 6).Value = f.res
                Next
            Next
            ' The table range covers at least two rows, the header plus one, so a table can still
            ' be added when there are no data rows.
            Using rg As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rg.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim tl As ExcelTable = ws.Tables.Add(rg, "tbl")
                tl.TableStyle = TableStyles.Light14
                tl.ShowFilter = True
                rg.AutoFitColumns()
            End Using
            pr.xlsxfit(ep, "Raport actualizare firme")
            Try
                ep.SaveAs(fx)
            Catch ex As Exception
                ' A save failure is passed back through e.Result as the exception message.
                e.Result = ex.Message
            End Try
        End Using
        ' Opens the report whose extension is given by format with the default application for
        ' that file type.
        System.Diagnostics.Process.Start(rf & format)
    End Sub

End Class
