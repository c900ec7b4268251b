' Polls a paged remote message listing for each due "cf" record and mirrors the listed messages
' into the "fa" collection, reporting progress through bgt. bgt_faupdate first checks the "fa" and
' "fv" status documents in "up". It then builds two lookup sets from existing "fa" documents and
' walks the loaded certificates, polling the records bound to each one. Each record's result goes
' back into "cf" as efa_try and efa_ult, and is appended to the "fa" status text. It relies on
' shared state set elsewhere: db, myCerts, mySet, limoauth, efroot, ROtime, tts and the
' certificate chosen through myCurrentCert.
Imports MongoDB.Driver
Imports MongoDB.Driver.Builders
Imports MongoDB.Driver.Linq
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson
Imports System.ComponentModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Crypto

Partial Public Class proces

    ''' <summary>
    ''' Minutes a "cf" record must wait after efa_try before it is polled again; with 30, a record
    ''' tried 20 minutes ago is skipped.
    ''' </summary>
    Public INTERVAL_EFA As Integer

    ''' <summary>
    ''' Seconds by which both ends of the requested time window are pulled back, on top of a fixed
    ''' 60 seconds.
    ''' </summary>
    Public myTimeAdjust As Integer

    Private Sub bgt_faupdate()

        bgt.ReportProgress(0, New Object() {0, "Actualizare facturi"})

        Dim cfa As IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
        Dim ccf As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim cup As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")

        Dim UPfa As oUp = cup.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "fa")).FirstOrDefault()

        ' Both status documents must exist, because UPfa is dereferenced in every branch below and
        ' "fv" is stamped after an error-free run.
        If Not (IsNothing(cup.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "fv")).FirstOrDefault()) _
            Or IsNothing(UPfa)) Then
            Dim efareqtimegt As Date = DateTime.Now.ToUniversalTime().AddMinutes(-INTERVAL_EFA)
            Dim fcf As FilterDefinition(Of oCf) = Builders(Of oCf).Filter.Empty
            ' With fistrict set, only records flagged activa count, in the total, the polling
            ' query and the check in the Else branch alike.
            If mySet.fistrict Then
                fcf = Builders(Of oCf).Filter.Eq(Of Boolean)("activa", True)
            End If

            Dim mycrts As New List(Of String)
            For Each kp As KeyValuePair(Of String, oCert) In myCerts
                mycrts.Add(kp.Key)
            Next
            ' m counts due records across all loaded certificates and is the progress denominator.
            ' The per-certificate query is capped by limoauth and records can be skipped, so
            ' progress may stop below 95 before the final 100.
            Dim m As Long = ccf.CountDocuments(Builders(Of oCf).Filter.And(
                                  fcf,
                                  Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                                  Builders(Of oCf).Filter.Eq(Of Boolean)("efa", True),
                                  Builders(Of oCf).Filter.Lt(Of Date)("efa_try", efareqtimegt),
                                  Builders(Of oCf).Filter.In(Of String)("cert", mycrts)))
            If m > 0 Then

                Dim lfae As New List(Of oFa)
                Dim lid_db As New List(Of String)
                Dim mpo As New Dictionary(Of String, oFa)
                Dim strbig As String = ""

                Dim access_err As Boolean = True
                Dim unproc As Integer = 0

                ' lid_db holds "cui_mesaj_id" keys of messages stored within the last 61 days; a
                ' listed message with such a key is ignored.
                For Each lfa In cfa.Find(Builders(Of oFa).Filter.And(
                                             Builders(Of oFa).Filter.Gt(Of Long)("mesaj_id", 0),
                                             Builders(Of oFa).Filter.Gte(Of Date)("recip_data", Date.Today.AddDays(-61).ToUniversalTime))).ToList 'distincte fa/mesaj_id
                    lid_db.Add(lfa.cui & "_" & lfa.mesaj_id)
                Next

                ' mpo maps "cui_recip_id" to stored documents that have a request id but no
                ' message id yet; these are completed in place. Add throws if two such documents
                ' share a key.
                For Each lfa In cfa.Find(Builders(Of oFa).Filter.And(
                                             Builders(Of oFa).Filter.Eq(Of Long)("mesaj_id", 0),
                                             Builders(Of oFa).Filter.Gt(Of Long)("recip_id", 0))).ToList
                    mpo.Add(lfa.cui & "_" & lfa.recip_id, lfa)
                Next

                UPfa.stare_text = ""

                For Each kp As KeyValuePair(Of String, oCert) In myCerts
                    ' The certificate is selected before polling the records whose cert field
                    ' equals this key.
                    myCurrentCert = kp.Key
                    SetCurrentCertPin()

                    ' Oldest efa_try first, at most limoauth records per certificate per run; the
                    ' rest wait for a later run.
                    For Each lcu In ccf.Find(Builders(Of oCf).Filter.And(
                                                 fcf,
                                                 Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                                                 Builders(Of oCf).Filter.Eq(Of Boolean)("efa", True),
                                                 Builders(Of oCf).Filter.Lt(Of Date)("efa_try", efareqtimegt),
                                                 Builders(Of oCf).Filter.Eq(Of String)("cert", kp.Key))) _
                                        .Limit(limoauth).Sort(Builders(Of oCf).Sort.Ascending("efa_try")).ToList

                        ' A record for which spike() returns True gets no request, no efa_try
                        ' update and no progress step.
                        If Not spike() Then
                            strbig = ""
                            ' Window in days: days since efa_ult plus one, rounded, capped at 60.
                            ' For example, efa_ult 3.4 days ago gives Round(4.4) = 4.
                            Dim mzaefact As Double = Math.Min(Math.Round((Date.UtcNow - lcu.efa_ult).TotalDays + 1, 0), 60)
                            ' With myTimeAdjust = 0 both window ends sit 60 seconds in the past;
                            ' with 30 they sit 90 seconds back.
                            Dim esautc As Integer = 0 - myTimeAdjust - 60
                            Dim mstr As String = timest(Date.UtcNow.AddDays(-mzaefact).AddSeconds(esautc)).ToString
                            Dim mfstr As String = timest(Date.UtcNow.AddSeconds(esautc)).ToString

                            Dim pg As Integer = 0
                            Dim pgm As Integer = 1
                            ' One request object serves every page of this record, so cookies
                            ' saved on one page are reused on the next.
                            Dim acp As New accesswebpage With {.metoda = "GET", .savecookies = True}
                            ' pgm starts at 1 and is raised only from numar_total_pagini, so a
                            ' failed first page ends the loop. After a later page fails, the
                            ' remaining pages are still requested but not parsed, because strbig
                            ' stays non-empty.
                            Do
                                pg += 1
                                Dim arec_tts = Date.Now
                                acp.url = efroot & "listaMesajePaginatieFactura?startTime=" & mstr & "000&endTime=" & mfstr & "000&cif=" & lcu._id & "&pagina=" & pg
                                If Not acp.go Then
                                    strbig &= "Server ANAF: (" & kp.Key & " / " & lcu._id & ") " & errfromjson(acp.err) & " "
                                End If

                                ' This is checked only when the request itself succeeded, so one
                                ' failure yields one message.
                                If strbig = "" AndAlso (Not acp.raspuns.StartsWith("{") Or Not acp.raspuns.EndsWith("}")) Then
                                    strbig &= "Eșuat: (" & kp.Key & " / " & lcu._id & ") Răspunsul ANAF nu este în format JSON. "
                                End If

                                If strbig = "" Then
                                    tts.Add("fl", arec_tts)

                                    ' For a JSON object the serializer returns a Dictionary(Of
                                    ' String, Object), which is why ContainsKey and key indexing
                                    ' work through late binding.
                                    Dim daneof As Object = (New System.Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Int32.MaxValue}).Deserialize(Of Object)(acp.raspuns)

                                    If daneof.containskey("eroare") Then
                                        strbig &= "Server ANAF: (" & kp.Key & " / " & lcu._id & ") " & Convert.ToString(daneof("eroare")) & " "
                                    Else
                                        If daneof.containskey("mesaje") Then
                                            If daneof.containskey("numar_total_pagini") Then
                                                pgm = Long.Parse(daneof("numar_total_pagini"))
                                            End If

                                            For Each emg In daneof("mesaje")
                                                Dim lmsgefact As oFa = Nothing
                                                Dim lmsg_insert As Boolean = True
                                                ' A message matching a pending document by
                                                ' cif_id_solicitare updates it. Otherwise, a message
                                                ' whose cif_id is not yet stored gets a new
                                                ' document. Any other message leaves lmsgefact as
                                                ' Nothing and is skipped.
                                                If mpo.ContainsKey(CStr(emg("cif") & "_" & emg("id_solicitare"))) Then
                                                    lmsg_insert = False
                                                    lmsgefact = mpo.Item(CStr(emg("cif") & "_" & emg("id_solicitare")))
                                                    tts.Add("fs", lmsgefact.time_init)
                                                ElseIf Not lid_db.Contains(CStr(emg("cif") & "_" & emg("id"))) Then
                                                    lmsgefact = New oFa With {._id = ObjectId.GenerateNewId}
                                                End If

                                                If Not IsNothing(lmsgefact) Then
                                                    With lmsgefact
                                                        ' data_creare is a yyyyMMddHHmm string in ROtime and
                                                        ' is stored converted to UTC.
                                                        .recip_data = TimeZoneInfo.ConvertTime(DateTime.ParseExact(emg("data_creare").ToString, "yyyyMMddHHmm", System.Globalization.CultureInfo.InvariantCulture), _
                                                                     ROtime, TimeZoneInfo.Utc)
                                                        ' Existing filename and firma are kept. In VB an
                                                        ' unset (Nothing) string also equals "", so new
                                                        ' documents get the defaults.
                                                        If .filename = "" Then .filename = "F" & emg("id_solicitare")
                                                        .cui = Long.Parse(emg("cif"))
                                                        If .firma = "" Then .firma = lcu.firma
                                                        .recip_id = Long.Parse(emg("id_solicitare"))
                                                        .mesaj_id = Long.Parse(emg("id"))
                                                        .stare_tip = 5
                                                        .stare_text = "Așteaptă răspuns"
                                                        .time_stop = DateTime.Now.AddDays(2)
                                                        ' A type containing neither marker leaves tip
                                                        ' unchanged; one containing both ends up as "E".
                                                        If emg("tip").ToString.Contains("PRIMIT") Then .tip = "P"
                                                        If emg("tip").ToString.Contains("ERORI") Then .tip = "E"
                                                    End With
                                                    ' Only new documents get usn; replaced ones keep
                                                    ' theirs.
                                                    If lmsg_insert Then
                                                        lmsgefact.usn = myUsername
                                                        cfa.InsertOne(lmsgefact)
                                                    Else
                                                        cfa.ReplaceOne(Builders(Of oFa).Filter.Eq(Of ObjectId)("_id", lmsgefact._id), lmsgefact)
                                                    End If
                                                End If

                                            Next

                                        End If
                                    End If
                                Else
                                    tts.Add("fl", False)
                                End If

                            Loop Until pg >= pgm

                            ' efa_try advances even after a failure, so a failing record waits
                            ' another INTERVAL_EFA minutes before retrying.
                            lcu.efa_try = Date.Now
                            ' An empty listing comes back as an error text, and it is treated here
                            ' as success.
                            If strbig.Contains("Nu exista mesaje") Then strbig = ""
                            If strbig.Contains("niciun CIF") Then strbig = "ANAF nu a acordat încă drepturi de acces pentru certificatul dvs., durează aprox. 1 zi"
                            If strbig.Contains("momentul requestului") Then
                                ' The server time follows "requestului = " (14 characters) as
                                ' dd-MM-yyyy HH:mm:ss in ROtime. The message becomes the clock
                                ' skew in minutes; a server at 10:00:00 against a local 10:07:20
                                ' gives 7.
                                Dim ip As Integer = strbig.IndexOf("requestului = ") + 14
                                strbig = "Ceasul PC-ului este decalat cu " & Math.Round((Date.UtcNow - TimeZoneInfo.ConvertTime(DateTime.ParseExact(strbig.Substring(ip, 19), "dd-MM-yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)).TotalMinutes) & " minute! Reglați-l, apoi porniți din nou BelriLix!"
                            End If
                            ' efa_ult advances only on success, so the next window grows by a day
                            ' per day of failures, up to the 60-day cap.
                            If strbig = "" Then lcu.efa_ult = Date.Now
                            ccf.ReplaceOne(Builders(Of oCf).Filter.Eq(Of Long)("_id", lcu._id), lcu)

                            ' access_err starts True and stays True only while every processed
                            ' record ends with an empty strbig. It also stays True when no record
                            ' was processed.
                            access_err = access_err And (strbig = "")
                            With UPfa
                                .stare_text &= errfromjson(strbig)
                            End With

                            unproc += 1
                            ' / yields a Double that is converted to the Integer percentage; 3 of
                            ' 8 records gives 35.625, reported as 36.
                            bgt.ReportProgress((unproc / m) * 95, New Object() {0, "Actualizare facturi"})
                        End If
                        ' Cancelling exits both loops, but the status writes below still run.
                        If bgt.CancellationPending Then Exit For
                    Next
                    If bgt.CancellationPending Then Exit For
                Next
                If access_err Then
                    cup.UpdateOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "fv"), Builders(Of oUp).Update.Set(Of Date)("data", DateTime.Now))
                End If

                'up/fa
                UPfa.data = DateTime.Now
                UPfa.stare_tip = 20
                ' The whole document is replaced, carrying the rebuilt stare_text.
                cup.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "fa"), UPfa)

                bgt.ReportProgress(100, New Object() {0, "Actualizare facturi"})

            Else
                ' Nothing is due, so this count drops the efa_try condition. That separates "no
                ' records bound to the loaded certificates" from "records exist but were polled
                ' recently".
                If ccf.CountDocuments(Builders(Of oCf).Filter.And(
                                  fcf,
                                  Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                                  Builders(Of oCf).Filter.Eq(Of Boolean)("efa", True),
                                  Builders(Of oCf).Filter.In(Of String)("cert", mycrts))) = 0 Then
                    UPfa.stare_text = "Certificatele disponibile (" & String.Join(", ", mycrts) & ") nu sunt asociate cu nicio firmă pentru e-Factura!"
                Else
                    ' This clears only the certificate message set above. data and stare_tip are
                    ' not changed in this branch.
                    If UPfa.stare_text.StartsWith("Certificatele") Then UPfa.stare_text = ""
                End If

                cup.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "fa"), UPfa)

            End If
        End If

    End Sub

End Class
