' Downloads e-Transport message lists from ANAF for each company tied to an available certificate
' and stores each message as a transport record in MongoDB. bgt_trupdate reads the "tr" and "tv"
' status records from "up" and picks "cf" companies whose last attempt is old enough. It then
' walks certificate by certificate and company by company, calling the lista endpoint and parsing
' the JSON reply. New messages are inserted into "tr", and messages matching a state-4 record
' update that record; OK records get a generated XML in GridFS and optional export and print.
' Progress and cancellation go through bgt, and per-company error text builds up in the "tr"
' status record, which is saved at the end.
Imports System.Web.Script.Serialization
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MailKit
Imports MimeKit
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports OfficeOpenXml
Imports System.Web
Imports System.Net.Mail
Imports System.IO
Imports System.Text
Imports System.Math
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Xml
Imports System.Globalization
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports iTextSharp.text.html
Imports iTextSharp.text.pdf.draw
Imports forms = System.Windows.Forms

Partial Public Class proces

    Private Sub bgt_trupdate()

        ' Progress is reported as a percentage plus an object array whose second item is the
        ' status caption; the same caption is reused for every later report.
        bgt.ReportProgress(0, New Object() {0, "Actualizare transporturi"})

        Dim colTr = db.GetCollection(Of oTr)("tr")
        Dim colCf = db.GetCollection(Of oCf)("cf")
        Dim colUp = db.GetCollection(Of oUp)("up")

        ' Both status documents must exist: the "tr" record collects the run's status text, and
        ' "tv" gets its date only after a fully successful run. If either is missing, the method
        ' returns before touching any company.
        Dim it = colUp.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "tr")).FirstOrDefault
        Dim itv = colUp.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "tv")).FirstOrDefault
        If IsNothing(itv) Or IsNothing(it) Then Return

        Dim dtet As DateTime = DateTime.Now
        dtet = dtet.ToUniversalTime
        ' Cutoff for retries: only companies whose etr_try is earlier than UTC now minus
        ' INTERVAL_ETR minutes are picked, so a company just tried is skipped until that interval
        ' has passed.
        Dim dtetr As DateTime = dtet.AddMinutes(-INTERVAL_ETR)

        Dim flt_cf = Builders(Of oCf).Filter.Empty
        ' With fistrict set, only companies flagged activa are considered; otherwise the base
        ' filter matches every company.
        If mySet.fistrict Then
            flt_cf = Builders(Of oCf).Filter.Eq(Of Boolean)("activa", True)
        End If

        ' Keys of myCerts, used to restrict companies to those whose cert field names one of the
        ' available certificates.
        Dim mycif As New List(Of String)
        For Each kvp In myCerts
            mycif.Add(kvp.Key)
        Next

        Dim flt_tes = Builders(Of oCf).Filter.And(
            flt_cf,
            Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
            Builders(Of oCf).Filter.Eq(Of Boolean)("etr", True),
            Builders(Of oCf).Filter.Lt(Of DateTime)("etr_try", dtetr),
            Builders(Of oCf).Filter.In(Of String)("cert", mycif)
            )
        Dim i_ok As Boolean = True
        ' crs_total counts eligible companies across all certificates and is the denominator for
        ' progress. Each certificate's query is capped by limoauth, so n may never reach it, which
        ' is why 100 is reported explicitly at the end.
        Dim crs_total As Long = colCf.CountDocuments(flt_tes)
        If crs_total > 0 Then

            Dim t As String = ""
            Dim n As Integer = 0
            Dim li_all As New List(Of oTr)
            Dim l_ids_all As New List(Of String)
            Dim l_ids_used As New Dictionary(Of String, oTr)

            ' Loads transports whose recip_data falls within the last 61 days and keys each as
            ' "recip_uit-recip_id", the same shape built from incoming messages, e.g. uit "ABC"
            ' and id 123 give "ABC-123".
            Dim l_all = colTr.Find(Builders(Of oTr).Filter.Gte(Of DateTime)("recip_data", DateTime.Today.AddDays(-61).ToUniversalTime)).ToList()
            For Each j In l_all
                Dim j_uit = j.recip_uit & "-" & j.recip_id
                l_ids_all.Add(j_uit)
                ' Only records with stare_tip 4 can be refreshed by a downloaded message. Keys
                ' must be unique among them, since Dictionary.Add throws on a repeat.
                If j.stare_tip = 4 Then
                    l_ids_used.Add(j_uit, j)
                End If
            Next

            Dim d_cf_all As New Dictionary(Of Long, oCf)
            ' Map of every company by _id, used to look up a company name for the declarant code
            ' carried in a message; it ignores the activity and certificate filters.
            Dim l_cf As List(Of oCf) = colCf.Find(Builders(Of oCf).Filter.Empty).ToList
            For Each j In l_cf
                d_cf_all.Add(j._id, j)
            Next

            ' Cleared so that this run's per-company error texts, appended further down, replace
            ' the previous run's text.
            it.stare_text = ""

            For Each i In myCerts
                ' Selects each certificate in turn through myCurrentCert and SetCurrentCertPin
                ' before the companies tied to it are queried and contacted.
                myCurrentCert = i.Key
                SetCurrentCertPin()
                l_cf.Clear()
                ' Same conditions as flt_tes but for this one certificate, returning at most
                ' limoauth companies with the oldest etr_try first, so long-waiting companies are
                ' served before recent ones.
                l_cf = colCf.Find(Builders(Of oCf).Filter.And(
                                      flt_cf,
                                      Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                                      Builders(Of oCf).Filter.Eq(Of Boolean)("etr", True),
                                      Builders(Of oCf).Filter.Lt(Of DateTime)("etr_try", dtetr),
                                      Builders(Of oCf).Filter.Eq(Of String)("cert", i.Key))).
                                      Limit(limoauth).Sort(Builders(Of oCf).Sort.Ascending("etr_try")).ToList

                For Each j In l_cf
                    ' A company is processed only while spike() returns False; otherwise it is
                    ' left untouched, with no request and no etr_try update.
                    If Not spike() Then

                        t = ""
                        'check last download last of e-Tr module
                        Dim zLista As String
                        Dim diftr = DateTime.UtcNow - j.etr_ult
                        ' Days to request: whole days since the last successful download plus one,
                        ' capped at 60. E.g. 2.4 days gives Round(3.4)=3, so "3"; 100 days gives
                        ' 60. Math.Round rounds halves to even, so 1.5+1=2.5 becomes 2.
                        Dim zfd As Double = Min(Round(diftr.TotalDays + 1, 0), 60)
                        zLista = zfd.ToString
                        'check last download last of e-Tr module

                        Dim ar As New accesswebpage
                        With ar
                            .metoda = "GET"
                            .savecookies = True
                            ' Request path is etroot + "lista/" + day count + "/" + company id,
                            ' e.g. ".../lista/3/<cui>".
                            .url = etroot & "lista/" & zLista & "/" & j._id
                        End With

                        Dim v As DateTime = DateTime.Now
                        If Not ar.go Then
                            ' A failed request records the certificate, the company and the error
                            ' text, and skips parsing; the company still gets its etr_try updated
                            ' below.
                            t = t & "Server ANAF: (" & i.Key & " / " & j._id & ") " & errfromjson(ar.err) & " "
                        End If
                        If t = "" Then
                            ' A reply not enclosed in braces is rejected before deserialization,
                            ' so a non-JSON reply is reported rather than thrown by the
                            ' serializer.
                            If Not ar.raspuns.StartsWith("{") Or Not ar.raspuns.EndsWith("}") Then
                                t = t & "Eșuat: (" & i.Key & ") Răspunsul ANAF nu este în format JSON. "
                            End If
                        End If
                        If t = "" Then
                            tts.Add("tl", v)
                            ' MaxJsonLength is raised to Int32.MaxValue so large lists are not
                            ' refused by the serializer's default limit. JSON objects come back as
                            ' dictionaries and arrays as object arrays, read here by late binding.
                            Dim js As Object = (New JavaScriptSerializer With {.MaxJsonLength = Int32.MaxValue}).Deserialize(Of Object)(ar.raspuns)
                            ' An "Errors" array or an "error" field marks the whole reply as
                            ' failed; the first entry's errorMessage and the error text are both
                            ' appended when present.
                            If js.containskey("Errors") Or js.containskey("error") Then
                                t = "Server ANAF: (" & i.Key & " / " & j._id & ") "
                                If (js.Containskey("Errors")) AndAlso (DirectCast(js("Errors"), Collections.ICollection).Count > 0) AndAlso (js("Errors")(0).containskey("errorMessage")) Then
                                    t = t & js("Errors")(0)("errorMessage").ToString & " "
                                End If
                                If js.Containskey("error") Then
                                    t = t & js("error").ToString & " "
                                End If
                            ElseIf js.Containskey("mesaje") Then
                                For Each m In js("mesaje")
                                    Dim tr As oTr = Nothing
                                    Dim l_new As Boolean = True
                                    Dim id_descarcare As Long = 0
                                    Dim uit As String = ""

                                    If m.Containskey("uit") Then uit = m("uit")
                                    ' id_incarcare becomes recip_id. A message without uit yields
                                    ' a key like "-123", and one without an id uses 0.
                                    If m.Containskey("id_incarcare") Then id_descarcare = m("id_incarcare")
                                    Dim ids As String = uit & "-" & id_descarcare
                                    ' Three cases: a key matching a state-4 record reuses that
                                    ' record for an update; an unknown key creates a new record; a
                                    ' key already present in another state leaves tr as Nothing,
                                    ' and the message is skipped.
                                    If l_ids_used.ContainsKey(ids) Then
                                        l_new = False
                                        tr = l_ids_used.Item(ids)
                                        tts.Add("ts", tr.time_init)
                                    ElseIf Not l_ids_all.Contains(ids) Then
                                        tr = New oTr With {._id = ObjectId.GenerateNewId}
                                    End If
                                    If Not IsNothing(tr) Then
                                        With tr
                                            .time_start = Nothing
                                            ' data_creare arrives as yyyyMMddHHmmss in the ROtime
                                            ' zone and is stored converted to UTC.
                                            If m.ContainsKey("data_creare") Then .recip_data = TimeZoneInfo.ConvertTime(DateTime.ParseExact(m("data_creare").ToString, "yyyyMMddHHmmss", CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                                            .recip_id = id_descarcare
                                            If l_new Then
                                                ' Defaults the declarant to the company being
                                                ' polled; cod_decl, when present, overrides it, and
                                                ' the name then comes from d_cf_all or, for unknown
                                                ' codes, from c2fa.
                                                .cui = j._id 'downloads database for company's liste
                                                .firma = j.firma 'downloads database for company's liste
                                                If m.ContainsKey("cod_decl") Then 'contains CIF or CNP (anonymized), therefore also in browser list (company's download database)
                                                    .cui = m("cod_decl")
                                                    If d_cf_all.ContainsKey(.cui) Then
                                                        .firma = d_cf_all(.cui).firma
                                                    Else
                                                        .firma = c2fa(.cui).firma
                                                    End If
                                                End If
                                                ' TryParse leaves tr_tipop at 0 when tip_op is not
                                                ' an integer.
                                                If m.ContainsKey("tip_op") Then Integer.TryParse(m("tip_op"), .tr_tipop)
                                                If m.ContainsKey("pc_den") Then .firma_p = m("pc_den")
                                                If m.ContainsKey("tr_den") Then .firma_t = m("tr_den")
                                                If m.ContainsKey("nr_veh") Then .vehicul = m("nr_veh")
                                                If m.ContainsKey("nr_rem1") Then .vehicul = .vehicul & " " & m("nr_rem1")
                                                If m.ContainsKey("nr_rem2") Then .vehicul = .vehicul & " " & m("nr_rem2")
                                                ' Collapses one double space, e.g. vehicle "B1", an
                                                ' empty nr_rem1 and nr_rem2 "R2" give "B1  R2",
                                                ' which becomes "B1 R2". A single pass turns three
                                                ' spaces into two.
                                                .vehicul = .vehicul.Replace("  ", " ")
                                                If m.ContainsKey("data_transp") Then .tr_data = TimeZoneInfo.ConvertTime(DateTime.ParseExact(m("data_transp").ToString, "yyyyMMddHHmmss", CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                                                .recip_uit = uit
                                                If m.ContainsKey("ref_decl") Then .tr_ref = m("ref_decl")
                                            Else
                                                If .firma = "" Then .firma = j.firma 'in case download DB was destroyed and later recreated
                                            End If

                                            ' A nested "mesaje" list inside a message means the
                                            ' declaration has errors: state 22, all mesaj texts
                                            ' joined after the prefix, and time_stop set 30 days
                                            ' ahead.
                                            If m.ContainsKey("mesaje") Then
                                                .stare_tip = 22
                                                .stare_text = "Răspunsul conține erori:"
                                                .time_stop = DateTime.Now.AddDays(30)
                                                For Each msg In m("mesaje")
                                                    .stare_text = .stare_text & " " & msg("mesaj")
                                                Next
                                            Else
                                                ' Without nested errors, the uit decides the
                                                ' outcome: empty gives state 22, anything else gives
                                                ' state 20 with time_stop cleared.
                                                If uit = "" Then
                                                    .stare_tip = 22
                                                    .stare_text = "Răspunsul conține erori neprecizate"
                                                    .time_stop = DateTime.Now.AddDays(30)
                                                Else
                                                    .stare_tip = 20
                                                    .stare_text = "Răspuns OK"
                                                    .time_stop = Nothing
                                                End If
                                            End If

                                            If .stare_tip = 20 Then
                                                ' XML is generated only once per record: a refreshed
                                                ' record that already holds a file_XML keeps its
                                                ' stored file and hash.
                                                If .file_XML = oidNull Then
                                                    Using resultStream As New MemoryStream
                                                        ' UTF8Encoding(False) writes no byte order mark;
                                                        ' indented output keeps the stored document
                                                        ' readable.
                                                        Dim writer As New XmlTextWriter(resultStream, New UTF8Encoding(False))
                                                        writer.Formatting = Formatting.Indented
                                                        writer.WriteStartDocument()
                                                        writer.WriteStartElement("eTransport", "")

                                                        writer.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                                                        ' Root element eTransport carries the declarant code
                                                        ' from .cui, so a cod_decl override is reflected
                                                        ' here too.
                                                        writer.WriteAttributeString("xmlns", "mfp:anaf:dgti:eTransport:declaratie:v2")
                                                        writer.WriteAttributeString("codDeclarant", .cui)
                                                        If m.ContainsKey("ref_decl") Then writer.WriteAttributeString("refDeclarant", m("ref_decl"))

                                                        ' declPostAvarie is written only when post_avarie is
                                                        ' exactly "D".
                                                        If m.ContainsKey("post_avarie") AndAlso m("post_avarie") = "D" Then writer.WriteAttributeString("declPostAvarie", m("post_avarie"))
                                                        Dim tip As String = "NOT"   'default
                                                        If m.ContainsKey("tip") Then tip = m("tip")
                                                        ' A message without "tip" is treated as "NOT" and
                                                        ' gets a notificare element. The goods, partner and
                                                        ' transport sub-elements each appear only when their
                                                        ' key field (nr_linii, pc_den, tr_den) is present.
                                                        If tip = "NOT" Then
                                                            writer.WriteStartElement("notificare", "")
                                                            If m.ContainsKey("tip_op") Then writer.WriteAttributeString("codTipOperatiune", m("tip_op"))
                                                            If m.ContainsKey("nr_linii") Then
                                                                writer.WriteStartElement("bunuriTransportate")
                                                                If m.ContainsKey("nr_linii") Then writer.WriteAttributeString("cantitate", m("nr_linii"))
                                                                If m.ContainsKey("gr_tot_neta") Then writer.WriteAttributeString("greutateNeta", m("gr_tot_neta"))
                                                                If m.ContainsKey("gr_tot_bruta") Then writer.WriteAttributeString("greutateBruta", m("gr_tot_bruta"))
                                                                If m.ContainsKey("val_tot") Then writer.WriteAttributeString("valoareLeiFaraTva", m("val_tot"))
                                                                writer.WriteEndElement()
                                                            End If
                                                            If m.ContainsKey("pc_den") Then
                                                                writer.WriteStartElement("partenerComercial")
                                                                If m.ContainsKey("pc_tara") Then writer.WriteAttributeString("codTara", m("pc_tara"))
                                                                If m.ContainsKey("pc_cod") Then writer.WriteAttributeString("cod", m("pc_cod"))
                                                                If m.ContainsKey("pc_den") Then writer.WriteAttributeString("denumire", m("pc_den"))
                                                                writer.WriteEndElement()
                                                            End If
                                                            If m.ContainsKey("tr_den") Then
                                                                writer.WriteStartElement("dateTransport")
                                                                If m.ContainsKey("nr_veh") Then writer.WriteAttributeString("nrVehicul", m("nr_veh"))
                                                                If m.ContainsKey("nr_rem1") Then writer.WriteAttributeString("nrRemorca1", m("nr_rem1"))
                                                                If m.ContainsKey("nr_rem2") Then writer.WriteAttributeString("nrRemorca2", m("nr_rem2"))
                                                                If m.ContainsKey("tr_tara") Then writer.WriteAttributeString("codTaraOrgTransport", m("tr_tara"))
                                                                If m.ContainsKey("tr_cod") Then writer.WriteAttributeString("codOrgTransport", m("tr_cod"))
                                                                If m.ContainsKey("tr_den") Then writer.WriteAttributeString("denumireOrgTransport", m("tr_den"))
                                                                ' Transport date keeps only the day part, formatted
                                                                ' yyyy-MM-dd, taken as given with no time zone
                                                                ' conversion.
                                                                If m.ContainsKey("data_transp") Then writer.WriteAttributeString("dataTransport", (DateTime.ParseExact(m("data_transp").ToString, "yyyyMMddHHmmss", CultureInfo.InvariantCulture)).ToString("yyyy-MM-dd"))
                                                                writer.WriteEndElement()
                                                            End If
                                                            writer.WriteEndElement()
                                                        End If
                                                        ' A confirmation element uses the stored recip_uit
                                                        ' and the tip_conf and obs values of the nested
                                                        ' confirmare object.
                                                        If m.ContainsKey("confirmare") Then
                                                            writer.WriteStartElement("confirmare")
                                                            writer.WriteAttributeString("uit", .recip_uit)
                                                            If m("confirmare").ContainsKey("tip_conf") Then writer.WriteAttributeString("tipConfirmare", m("confirmare")("tip_conf"))
                                                            If m("confirmare").ContainsKey("obs") Then writer.WriteAttributeString("observatii", m("confirmare")("obs"))
                                                            writer.WriteEndElement()
                                                        End If
                                                        If m.ContainsKey("modif_veh") Then
                                                            ' One modifVehicul element per vehicle change, each
                                                            ' with the record's uit and dataModificare
                                                            ' reformatted as yyyy-MM-ddTHH:mm:ss.
                                                            For Each mv In m("modif_veh")
                                                                writer.WriteStartElement("modifVehicul")
                                                                writer.WriteAttributeString("uit", .recip_uit)
                                                                If mv.ContainsKey("nr_veh") Then writer.WriteAttributeString("nrVehicul", mv("nr_veh"))
                                                                If mv.ContainsKey("nr_rem1") Then writer.WriteAttributeString("nrRemorca1", mv("nr_rem1"))
                                                                If mv.ContainsKey("nr_rem2") Then writer.WriteAttributeString("nrRemorca2", mv("nr_rem2"))
                                                                If mv.ContainsKey("data_modif_veh") Then writer.WriteAttributeString("dataModificare", DateTime.ParseExact(mv("data_modif_veh").ToString, "yyyyMMddHHmmss", CultureInfo.InvariantCulture).ToString("yyyy-MM-ddTHH:mm:ss"))
                                                                If mv.ContainsKey("obs") Then writer.WriteAttributeString("observatii", mv("obs"))
                                                                writer.WriteEndElement()
                                                            Next
                                                        End If
                                                        writer.WriteEndElement()
                                                        writer.WriteEndDocument()
                                                        writer.Flush()

                                                        ' Rewinds the stream so the GridFS upload reads the
                                                        ' document from its first byte rather than from
                                                        ' where the writer stopped.
                                                        resultStream.Position = 0

                                                        Dim bucket As New GridFSBucket(db)
                                                        ' Stored under the name "<record id>_trans.xml"; the
                                                        ' returned GridFS id links the record to the file.
                                                        .file_XML = bucket.UploadFromStream(._id.ToString & "_trans.xml", resultStream)
                                                        .file_hash = gethash(resultStream)
                                                    End Using
                                                End If
                                            End If

                                        End With
                                        ' Export, when autoexpf is set, and printing, when the
                                        ' company's prts lists TRANSPORTURI, happen only for
                                        ' records in state 20, and before the record is saved.
                                        If tr.stare_tip = 20 Then
                                            If mySet.autoexpf Then export_tr(tr, Nothing, "")
                                            If j.prts.Contains("TRANSPORTURI") Then print_transport(tr)
                                        End If
                                        ' New records are stamped with the current user and
                                        ' inserted; refreshed ones replace the stored document
                                        ' matched by _id.
                                        If l_new Then
                                            tr.usn = myUsername
                                            colTr.InsertOne(tr)
                                        Else
                                            colTr.ReplaceOne(Builders(Of oTr).Filter.Eq(Of ObjectId)("_id", tr._id), tr)
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' Reached only when t already holds an error, from the request or the
                            ' JSON check.
                            tts.Add("tl", False)
                        End If
                        ' Every attempted company gets a new etr_try, success or not, so the retry
                        ' cutoff holds it back on later runs.
                        j.etr_try = DateTime.Now
                        ' A reply saying there are no messages is treated as success, and the
                        ' missing-rights reply is replaced with a plain explanation that still
                        ' counts as an error.
                        If t.Contains("Nu exista mesaje") Then t = ""
                        If t.Contains("niciun CIF") Then t = "ANAF nu a acordat încă drepturi de acces pentru certificatul dvs., durează aprox. 1 zi"
                        ' etr_ult moves only on success, so after failures the next request asks
                        ' for more days, up to the 60-day cap.
                        If t = "" Then j.etr_ult = DateTime.Now
                        colCf.ReplaceOne(Builders(Of oCf).Filter.Eq(Of Long)("_id", j._id), j)
                        ' One failed company makes i_ok False for the rest of the run.
                        i_ok = i_ok And (t = "")
                        With it
                            .stare_text &= errfromjson(t)
                            n += 1
                            ' E.g. after 3 of 12 companies, 3/12*95=23.75, reported as 24; values
                            ' stay within 0 to 95 until the final 100.
                            bgt.ReportProgress(n / crs_total * 95, New Object() {0, "Actualizare transporturi"})
                        End With
                    End If
                    ' Cancellation is checked after each company and again after each certificate,
                    ' so the work already done is still saved below.
                    If bgt.CancellationPending Then Exit For
                Next
                If bgt.CancellationPending Then Exit For
            Next

            ' "tv" is dated only when every company in this run succeeded, while "tr" is always
            ' stamped with the current time and state 20.
            If i_ok Then
                colUp.UpdateOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "tv"), Builders(Of oUp).Update.Set(Of DateTime)("data", DateTime.Now))
            End If
            it.data = DateTime.Now
            it.stare_tip = 20
            colUp.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "tr"), it)

            bgt.ReportProgress(100, New Object() {0, "Actualizare transporturi"})
        Else
            ' Nothing was due, so the count is redone without the etr_try cutoff to tell apart "no
            ' company uses these certificates" from "all companies were tried recently".
            crs_total = colCf.CountDocuments(Builders(Of oCf).Filter.And(
                flt_cf,
                Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                Builders(Of oCf).Filter.Eq(Of Boolean)("etr", True),
                Builders(Of oCf).Filter.In(Of String)("cert", mycif)))
            If crs_total = 0 Then
                it.stare_text = "Certificatele disponibile (" & String.Join(", ", mycif) & ") nu sunt asociate cu nicio firmă pentru e-Transport!"
            Else
                ' Clears only the earlier no-company warning; other leftover status text is kept.
                If it.stare_text.StartsWith("Certificatele") Then it.stare_text = ""
            End If
            colUp.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "tr"), it)
        End If
    End Sub

End Class
