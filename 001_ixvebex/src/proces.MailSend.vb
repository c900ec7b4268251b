Imports System.Linq.Expressions
Imports System.Threading
Imports System.Text.RegularExpressions
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.security
Imports MimeKit
Imports MailKit
Imports System.Web

Partial Public Class proces
    'email att
    Private Sub bgt_emailtrimite()
        ' Reports zero progress with a status text before any work starts, so the caller sees this
        ' phase begin even when nothing is queued.
        bgt.ReportProgress(0, {0, "Trimite email-uri"})
        ' With no configured users, neither phase runs, and the "up" timestamp at the end is not
        ' refreshed either.
        If mySet.users.Count > 0 Then
            ' Hold the keys of the fallback email and SMS senders picked in the loop below. An
            ' empty string means no user qualified, which later produces the "no server available"
            ' errors.
            Dim uname_imp As String = ""
            Dim uname_sms As String = ""
            ' Each user is visited once. When several users set imp, the result depends on the
            ' dictionary's enumeration order.
            For Each ku In mySet.users
                ' The first user with full SMTP settings becomes the default sender. Any later
                ' qualifying user with imp set replaces it, so the last such user in enumeration
                ' order wins.
                If ku.Value.email <> "" AndAlso ku.Value.smtp <> "" AndAlso ku.Value.smtpport <> "" AndAlso (uname_imp = "" Or ku.Value.imp) Then
                    ' For example, users A (full SMTP, imp False) then B (full SMTP, imp True)
                    ' give B. A then B, both with imp False, give A, because the slot is already
                    ' filled when B is reached.
                    uname_imp = ku.Key
                End If
                ' Same selection rule for the default SMS gateway user.
                If ku.Value.smsgw <> "" AndAlso (uname_sms = "" Or ku.Value.imp) Then
                    ' Only smsgw is required here. Credentials are not checked, so a chosen user
                    ' with an empty smsuser or smspass still gets requests built with those empty
                    ' values.
                    uname_sms = ku.Key
                End If
            Next
            ' These collections are written only at the end of each send, where every document
            ' linked to an outgoing record receives that record's numeric status.
            Dim cde = db.GetCollection(Of oDe)("de")
            Dim cfa = db.GetCollection(Of oFa)("fa")
            Dim ctr = db.GetCollection(Of oTr)("tr")
            Dim csp = db.GetCollection(Of oSp)("sp")
            Dim cac = db.GetCollection(Of oAc)("ac")
            ' cf is read only to find a sender key by cui when an outgoing record has no expe of
            ' its own.
            Dim ccf = db.GetCollection(Of oCf)("cf")

            ' et holds the outgoing records. The signing phase moves them from state 1 to 3 or 11,
            ' and the sending phase moves them from 3 to 20 or 13, or leaves them in 3 when
            ' deferred.
            Dim cet = db.GetCollection(Of oEt)("et")
            ' One bucket stores the PDF attachments, their signed replacements and the message
            ' bodies moved out of the records.
            Dim gfs As New GridFSBucket(db)
            ' Any de document still in stare_tip 0 blocks both signing and sending for this pass.
            ' Only the timestamp update below then runs.
            If cde.CountDocuments(Builders(Of oDe).Filter.Eq("stare_tip", 0)) = 0 Then
                ' ToList loads every waiting record first, so records added or changed while the
                ' loop runs wait for the next pass.
                Dim olet = cet.Find(Builders(Of oEt).Filter.Eq("stare_tip", 1)).ToList
                'sign
                For Each oet In olet
                    ' An empty return means the certificate for this cui is now current. Any other
                    ' text is an error and is stored in stare_text.
                    Dim srrs As String = SetCurrentCertByCUI(oet.cui)
                    ' When no certificate could be selected, the attachments are left unsigned and
                    ' the record goes straight to state 11 with the returned text.
                    If srrs = "" Then
                        ' Tokens are keyed by the serial number of the current certificate.
                        Dim otk = myTokens.Item(myCerts.Item(myCurrentCert).sn)
                        'Signature pozitions
                        Dim rectanglesign As iTextSharp.text.Rectangle = Nothing
                        ' Each attachment is handled on its own, so one record can mix signed and
                        ' unsigned files.
                        For Each oatt In oet.attas
                            ' A sign(0) of -1 leaves the attachment unsigned. A positive value is
                            ' the page for a new visible rectangle built from sign(1) to sign(4).
                            If oatt.sign(0) > -1 Then
                                ' A sign(0) of 0 still signs, but only through a blank field or
                                ' invisibly. Clearing the rectangle here stops a rectangle from an
                                ' earlier attachment being reused.
                                If oatt.sign(0) > 0 Then
                                    ' The arguments are lower-left x and y, then upper-right x and
                                    ' y, in PDF units. For example, (36, 36, 236, 96) is a 200 by
                                    ' 60 box near the bottom-left corner of the page.
                                    rectanglesign = New iTextSharp.text.Rectangle(oatt.sign(1), oatt.sign(2), oatt.sign(3), oatt.sign(4))
                                Else
                                    rectanglesign = Nothing
                                End If

                                'sign
                                Try
                                    ' Holds the unsigned PDF as downloaded from GridFS. It is
                                    ' handed to the reader as one byte array rather than streamed.
                                    Dim ms1 As New MemoryStream()
                                    Using wms As New MemoryStream
                                        ' The download uses the attachment's current id, which is
                                        ' the one replaced below once signing succeeds.
                                        gfs.DownloadToStream(oatt._id, ms1)
                                        Dim reader As New PdfReader(ms1.ToArray)
                                        ' CreateSignature writes a complete signed copy into wms.
                                        ' Passing Nothing for the version character keeps the
                                        ' source PDF's version.
                                        Using stamper As PdfStamper = PdfStamper.CreateSignature(reader, wms, Nothing)

                                            'yt signatures
                                            Dim signatureAppearance = stamper.SignatureAppearance
                                            ' An existing blank signature field takes priority
                                            ' over the rectangle. With neither, the signature is
                                            ' added without a visible widget.
                                            Dim csl As List(Of String) = reader.AcroFields.GetBlankSignatureNames
                                            ' GetBlankSignatureNames lists signature fields that
                                            ' exist in the form but are not yet signed.
                                            If csl.Count > 0 Then
                                                ' Only the first blank field is used, even when the
                                                ' document has several.
                                                signatureAppearance.SetVisibleSignature(csl.Item(0))
                                            Else
                                                If Not IsNothing(rectanglesign) Then
                                                    ' The new field is named Signature1 and placed on
                                                    ' the page number taken from sign(0).
                                                    signatureAppearance.SetVisibleSignature(rectanglesign, oatt.sign(0), "Signature1")
                                                End If
                                            End If
                                            signatureAppearance.Acro6Layers = False
                                            ' The visible widget shows only the text description
                                            ' of the signature, with no image.
                                            signatureAppearance.Render = PdfSignatureAppearance.SignatureRender.Description
                                            ' No CRL, OCSP or timestamp client is passed. A size
                                            ' estimate of 0 lets iTextSharp choose the reserved
                                            ' space. CMS is used rather than CAdES.
                                            MakeSignature.SignDetached(
                                            signatureAppearance,
                                            otk.externalSignature,
                                            otk.chain,
                                            Nothing, Nothing, Nothing, 0,
                                            CryptoStandard.CMS)
                                        End Using
                                        ' The reader is closed only after the stamper is disposed,
                                        ' because disposing the stamper still reads from it.
                                        reader.Close()
                                        ms1.Close()
                                        ' Read only after the stamper is disposed, because closing
                                        ' it writes the signature bytes. ToArray still works on a
                                        ' closed MemoryStream.
                                        Dim b() As Byte = wms.ToArray()
                                        ' The signed bytes are wrapped in a new stream positioned
                                        ' at 0, ready for the upload.
                                        Dim mss As New MemoryStream(b)
                                        ' The old id is kept so that the unsigned file can be
                                        ' removed once the signed one is stored.
                                        Dim oldid = oatt._id
                                        ' The new id replaces the attachment's id only in the
                                        ' in-memory record, and it reaches the database when the
                                        ' record is saved after this loop. The upload comes before
                                        ' the delete, so a failed upload leaves the original file
                                        ' and its id in place.
                                        oatt._id = gfs.UploadFromStream(ObjectId.GenerateNewId.ToString & "_doc-signed.pdf", mss)
                                        'original file remove
                                        gfs.Delete(oldid)
                                    End Using
                                Catch ex As Exception
                                    ' Signing continues with the remaining attachments. A later
                                    ' success does not clear srrs, so the record ends in state 11
                                    ' if any attachment failed, carrying the last error text.
                                    srrs = ex.Message
                                End Try

                            End If
                        Next


                    End If
                    ' States used here: 1 waits for signing, 11 signing failed, 3 waits for
                    ' sending, 13 sending failed, 20 sent.
                    If srrs <> "" Then
                        ' Any non-empty srrs, whether from certificate selection or from a signing
                        ' exception, marks the record as failed.
                        oet.stare_text = "Eroare semnare: " & srrs
                        ' Neither loop reads state 11, so such records stay unsent.
                        oet.stare_tip = 11
                    Else
                        ' Records also reach this state when none of their attachments needed
                        ' signing.
                        oet.stare_text = "Așteaptă transmiterea"
                        ' The sending loop below reads state 3, so records signed here can be sent
                        ' in the same pass if their time_start has already arrived.
                        oet.stare_tip = 3
                    End If
                    ' Saved per record, so records already handled stay persisted if the pass is
                    ' cancelled.
                    cet.ReplaceOne(Builders(Of oEt).Filter.Eq("_id", oet._id), oet)
                    ' Exit For leaves only the signing loop. The remaining state-1 records wait
                    ' for the next pass, but the sending loop below still starts and handles at
                    ' least one ready record before its own check.
                    If bgt.CancellationPending Then Exit For
                Next
                'email exit
                For Each oet In cet.Find(Builders(Of oEt).Filter.And({Builders(Of oEt).Filter.Lte("time_start", Date.Now.ToUniversalTime), Builders(Of oEt).Filter.Eq("stare_tip", 3)})).ToList
                    ' eer collects this record's error. Empty means success, and "D" marks a
                    ' deferred email.
                    Dim eer = ""
                    ' expe is rewritten later to the address or gateway actually used, so after a
                    ' send it no longer holds a user key.
                    Dim oexpe As String = oet.expe
                    ' expe holds a user key. When it is empty, the res field of the cf document
                    ' for the record's cui supplies it. Unknown keys fall back to the defaults
                    ' chosen above.
                    If oexpe = "" AndAlso oet.cui <> 0 Then
                        ' cf documents are keyed by cui. A cui of 0 skips the lookup.
                        Dim ocf = ccf.Find(Builders(Of oCf).Filter.Eq("_id", oet.cui)).FirstOrDefault
                        If Not IsNothing(ocf) Then
                            ' res is used as a user key, and it is still checked against the user
                            ' table just below.
                            oexpe = ocf.res
                        End If
                    End If
                    ' Keys not in the user table, including an empty one, end up empty here, which
                    ' selects the default sender later.
                    If Not mySet.users.ContainsKey(oexpe) Then
                        oexpe = ""
                    End If

                    'load body
                    Dim mesaj As String = ""
                    ' A body id equal to Object0 means the text is still inline in mesaj. It is
                    ' moved to GridFS and mesaj is cleared. The change is persisted by the
                    ' ReplaceOne below, so retries read the body from GridFS.
                    If oet.body = Object0 Then
                        ' The inline text is used directly for this send, with no GridFS read.
                        mesaj = oet.mesaj
                        ' Body text is stored as UTF-8 and decoded the same way in the other
                        ' branch, so non-ASCII characters survive the round trip.
                        Dim Msged As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(oet.mesaj))
                        ' The upload happens even if the send below fails, and the record keeps
                        ' the new body id when it is saved.
                        oet.body = gfs.UploadFromStream(ObjectId.GenerateNewId.ToString & "_body.html", Msged)
                        oet.mesaj = ""
                    Else
                        ' Reads the whole stored body into memory before it is decoded.
                        Dim msgss As New MemoryStream()
                        gfs.DownloadToStream(oet.body, msgss)
                        mesaj = System.Text.Encoding.UTF8.GetString(msgss.ToArray)
                    End If
                    ' The test is exact and case-sensitive. Every other tip value takes the email
                    ' path.
                    If oet.tip = "SMS" Then
                        ' A user key that exists but has no gateway falls back to the default SMS
                        ' user.
                        If oexpe <> "" AndAlso mySet.users(oexpe).smsgw = "" Then
                            oexpe = ""
                        End If
                        If oexpe = "" Then
                            oexpe = uname_sms
                        End If
                        ' Without any gateway the record fails at once, with no retry window.
                        If oexpe = "" Then
                            eer = "Niciun SMS Gateway disponibil"
                        Else
                            ' The stored expe becomes the gateway name, so SMS records do not
                            ' match the per-address counts that the email path uses for its
                            ' sending limits.
                            oet.expe = mySet.users(oexpe).smsgw
                            'processing sms gw
                            Dim wsms As New accesswebpage With {.metoda = "GET"}
                            ' Each destination gets its own request, but the record gets one
                            ' status for all of them. Destination numbers are stored without the
                            ' leading 4 that every gateway except smslink.ro prepends.
                            Dim dests() As String = oet.dest.Split(New String() {","}, System.StringSplitOptions.RemoveEmptyEntries)
                            ' Encoded once and reused for every destination.
                            Dim api_mesaj = System.Web.HttpUtility.UrlEncode(str_dia(mesaj))
                            ' An empty dest list sends nothing and leaves eer empty, so the record
                            ' is still marked OK.
                            For Each dst In dests
                                ' eerp keeps the error from earlier destinations so that a later
                                ' success cannot erase it.
                                Dim eerp As String = eer
                                ' Cleared so that each destination's reply is judged on its own.
                                eer = ""
                                ' Gateway names must match exactly. The same name also selects the
                                ' reply parser in the second Select Case.
                                Select Case mySet.users(oexpe).smsgw
                                    Case "bulkgate.com"
                                        ' The 4 prefix turns a stored number such as 0700000000
                                        ' into 40700000000. Credentials and the text travel in the
                                        ' query string of a GET request.
                                        wsms.url = "https://portal.bulkgate.com/api/1.0/simple/transactional?application_id=" & mySet.users(oexpe).smsuser & "&application_token=" & mySet.users(oexpe).smspass & "&number=4" & dst & "&text=" & api_mesaj
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&sender_id=gText&sender_id_value=" & mySet.users(oexpe).smssender
                                    Case "calisero.ro"
                                        wsms.url = "https://api.calisero.ro/v1/messages/send/?api_key=" & mySet.users(oexpe).smsuser & "&api_secret=" & mySet.users(oexpe).smspass & "&recipients=4" & dst & "&message=" & api_mesaj
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&sender=" & mySet.users(oexpe).smssender
                                    Case "seeme.ro"
                                        wsms.url = "https://seeme.ro/gateway?key=" & mySet.users(oexpe).smspass & "&message=" & api_mesaj & "&number=4" & dst & "&format=json"
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&sender=" & mySet.users(oexpe).smssender
                                    Case "sendsms.ro"
                                        wsms.url = "https://api.sendsms.ro/json?action=message_send&username=" & mySet.users(oexpe).smsuser & "&password=" & mySet.users(oexpe).smspass & "&to=4" & dst & "&text=" & api_mesaj
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&from=" & mySet.users(oexpe).smssender
                                    Case "sendsmsgate.com"
                                        wsms.url = "https://cloud.sendsmsgate.com/sendsms.php?user=" & mySet.users(oexpe).smsuser & "&pwd=" & mySet.users(oexpe).smspass & "&dadr=4" & dst & "&text=" & api_mesaj
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&sadr=" & mySet.users(oexpe).smssender
                                    Case "smslink.ro"
                                        wsms.url = "https://secure.smslink.ro/sms/gateway/communicate/index.php?connection_id=" & mySet.users(oexpe).smsuser & "&password=" & mySet.users(oexpe).smspass & "&to=" & dst & "&message=" & api_mesaj
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&sender=" & mySet.users(oexpe).smssender
                                    Case "smso.ro"
                                        'determin pret
                                        wsms.url = "https://app.smso.ro/api/v1/senders?apiKey=" & mySet.users(oexpe).smspass
                                        ' "0" is the sender value used when no price is found.
                                        Dim bestsender As String = "0"
                                        ' Picks the cheapest sender below 100 per message. For
                                        ' example, prices 0.05 and 0.04 select the 0.04 sender. If
                                        ' the query fails or returns no cheaper sender, "0" is
                                        ' sent.
                                        If wsms.go Then
                                            ' The reply is read as a JSON array of objects, and
                                            ' each item's keys are accessed late-bound.
                                            Dim cs = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            ' The comparison starts at 100, so only senders priced
                                            ' below 100 are candidates.
                                            Dim maxprice As Decimal = 100
                                            For Each s In cs
                                                ' Prices are compared as Decimal numbers, not as
                                                ' text, so 0.040 and 0.04 count as equal.
                                                Dim price As Decimal = Decimal.Parse(s("pricePerMessage").ToString)
                                                If price < maxprice Then
                                                    maxprice = price
                                                    bestsender = s("id").ToString
                                                End If
                                            Next
                                        End If
                                        ' The second request reuses wsms, with the chosen sender
                                        ' id in the query.
                                        wsms.url = "https://app.smso.ro/api/v1/send?apiKey=" & mySet.users(oexpe).smspass & "&to=4" & dst & "&sender=" & bestsender & "&body=" & api_mesaj
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&sender=" & mySet.users(oexpe).smssender
                                    Case "whosms.ro"
                                        wsms.url = "https://www.whosms.ro/send.php?user=" & mySet.users(oexpe).smsuser & "&pass=" & mySet.users(oexpe).smspass & "&catre=4" & dst & "&mesaj=" & api_mesaj & "&json=1"
                                        If mySet.users(oexpe).smssender <> "" Then wsms.url &= "&dela=" & mySet.users(oexpe).smssender
                                    Case Else
                                        eer = "gateway necunoscut"
                                End Select
                                ' The request is skipped when the gateway is unknown. On transport
                                ' failure raspuns is replaced by the error text, so the parsing
                                ' below sees that text.
                                If eer = "" AndAlso Not wsms.go Then
                                    wsms.raspuns = wsms.err
                                    eer = wsms.err
                                End If

                                'procesare raspuns gw
                                Select Case mySet.users(oexpe).smsgw
                                    Case "bulkgate.com"
                                        ' A reply that does not start with "{" leaves eer as the
                                        ' transport check set it. A non-JSON reply after a
                                        ' successful request therefore counts as success.
                                        If wsms.raspuns.StartsWith("{") Then
                                            Dim resp = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            ' containskey is called late-bound on the deserialized
                                            ' dictionary.
                                            If resp.containskey("error") Then
                                                ' Any error key fails this destination, with the
                                                ' key's value as the error text.
                                                eer = resp("error").ToString
                                            Else
                                                eer = ""
                                            End If
                                        End If
                                    Case "calisero.ro"
                                        If wsms.raspuns.StartsWith("{") Then
                                            Dim resp = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            If resp.containskey("success") Then
                                                ' A missing success key leaves eer unchanged.
                                                If resp("success") Then eer = "" Else eer = wsms.raspuns
                                            End If
                                        End If
                                    Case "seeme.ro"
                                        ' Only a result of exactly "OK" succeeds. Any other value,
                                        ' or a missing key, stores the raw reply as the error.
                                        If wsms.raspuns.StartsWith("{") Then
                                            Dim resp = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            If resp.containskey("result") Then
                                                If resp("result").ToString = "OK" Then eer = "" Else eer = wsms.raspuns
                                            Else
                                                eer = wsms.raspuns
                                            End If
                                        End If
                                    Case "sendsms.ro"
                                        If wsms.raspuns.StartsWith("{") Then
                                            Dim resp = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            If resp.containskey("message") Then
                                                eer = resp("message").ToString
                                                ' These three status texts count as success. Any
                                                ' other message text, such as a rejection reason,
                                                ' becomes the error.
                                                If Array.IndexOf({"Delivered", "Queued at network", "Sent to network"}, eer) >= 0 Then eer = ""
                                            Else
                                                eer = wsms.raspuns
                                            End If
                                        End If
                                    Case "sendsmsgate.com"
                                        ' Starts from failure, with the raw reply as the error,
                                        ' and clears it only when the pattern matches.
                                        eer = wsms.raspuns
                                        ' Success is a reply of only digits, commas and spaces,
                                        ' such as "12345, 12346".
                                        Dim rmglb = New Regex("^[0-9\,\ ]+$", RegexOptions.IgnoreCase)
                                        ' For example, "12345" matches, while "ERR: bad" does not
                                        ' because of its letters and colon.
                                        If rmglb.IsMatch(wsms.raspuns) Then eer = ""
                                    Case "smslink.ro"
                                        ' An error reply has ERROR as its first
                                        ' semicolon-separated field and the message as its third.
                                        ' Any other reply leaves eer unchanged.
                                        Dim parts() As String = wsms.raspuns.Split(";")
                                        ' The first field must be exactly ERROR. For example,
                                        ' "ERROR;5;Invalid number" gives the error text "Invalid
                                        ' number".
                                        If parts(0) = "ERROR" Then
                                            eer = parts(2)
                                        End If
                                    Case "smso.ro"
                                        If wsms.raspuns.StartsWith("{") Then
                                            Dim resp = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            ' Success requires a status that reads exactly "200"
                                            ' as text.
                                            If resp.containskey("status") AndAlso resp("status").ToString = "200" Then
                                                eer = ""
                                            Else
                                                eer = wsms.raspuns
                                            End If
                                        End If
                                    Case "whosms.ro"
                                        If wsms.raspuns.StartsWith("{") Then
                                            Dim resp = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(wsms.raspuns)
                                            If resp.containskey("mesaj") Then
                                                eer = resp("mesaj").ToString
                                                ' Only the exact reply text Trimis counts as sent.
                                                If eer = "Trimis" Then eer = ""
                                            Else
                                                eer = wsms.raspuns
                                            End If

                                        End If

                                End Select
                                ' Restoring the earlier error keeps the most recent failure. For
                                ' example, if destination A fails with X and destination B
                                ' succeeds, eer ends as X and the record goes to state 13.
                                If eer = "" Then eer = eerp
                            Next

                        End If
                    Else
                        ' A key without a complete SMTP setup is dropped in favour of the default
                        ' email user.
                        If oexpe <> "" AndAlso (mySet.users(oexpe).email = "" Or mySet.users(oexpe).smtp = "" Or mySet.users(oexpe).smtpport = "") Then
                            oexpe = ""
                        End If
                        If oexpe = "" Then
                            oexpe = uname_imp
                        End If
                        ' Without a server the record fails at once, because the deferral logic
                        ' sits only in the branch below.
                        If oexpe = "" Then
                            eer = "Niciun email server disponibil"
                        Else
                            ' A count stays 0 when its limit is 0, which disables that limit.
                            Dim cinday As Integer = 0
                            Dim cinhr As Integer = 0
                            Dim cinmin As Integer = 0
                            ' Counts records in state 20 sent from this user's address since local
                            ' midnight, converted to UTC. For example, an etlimz of 50 with 50
                            ' already sent today gives " 50/50/zi", which defers the record.
                            If eer = "" AndAlso mySet.users(oexpe).etlimz > 0 Then
                                cinday = cet.CountDocuments(Builders(Of oEt).Filter.And({Builders(Of oEt).Filter.Gte("data", Date.Today.ToUniversalTime),
                                                                                           Builders(Of oEt).Filter.Eq("expe", mySet.users(oexpe).email),
                                                                                           Builders(Of oEt).Filter.Eq("stare_tip", 20)}))
                                If cinday >= mySet.users(oexpe).etlimz Then eer &= " " & cinday & "/" & mySet.users(oexpe).etlimz & "/zi"
                            End If
                            ' Runs only if the daily check passed, so at most one limit text is
                            ' reported. The window is the last 60 minutes, not the current clock
                            ' hour.
                            If eer = "" AndAlso mySet.users(oexpe).etlimh > 0 Then
                                cinhr = cet.CountDocuments(Builders(Of oEt).Filter.And({Builders(Of oEt).Filter.Gte("data", Date.Now.ToUniversalTime.AddHours(-1)),
                                                                                           Builders(Of oEt).Filter.Eq("expe", mySet.users(oexpe).email),
                                                                                           Builders(Of oEt).Filter.Eq("stare_tip", 20)}))
                                If cinhr >= mySet.users(oexpe).etlimh Then eer &= " " & cinhr & "/" & mySet.users(oexpe).etlimh & "/oră"
                            End If
                            ' The same rolling check, over the last minute.
                            If eer = "" AndAlso mySet.users(oexpe).etlimm > 0 Then
                                cinmin = cet.CountDocuments(Builders(Of oEt).Filter.And({Builders(Of oEt).Filter.Gte("data", Date.Now.ToUniversalTime.AddMinutes(-1)),
                                                                                           Builders(Of oEt).Filter.Eq("expe", mySet.users(oexpe).email),
                                                                                           Builders(Of oEt).Filter.Eq("stare_tip", 20)}))
                                If cinmin >= mySet.users(oexpe).etlimm Then eer &= " " & cinmin & "/" & mySet.users(oexpe).etlimm & "/min"
                            End If
                            ' A reached limit goes to the Else branch below, which defers the
                            ' record without touching time_start or time_stop.
                            If eer = "" Then
                                Try
                                    Dim msg As New MimeMessage
                                    'expeditor
                                    msg.From.Add(New MailboxAddress(mySet.users(oexpe).nume, mySet.users(oexpe).email))
                                    'add-ons
                                    If mySet.users(oexpe).replyto <> "" Then
                                        Dim adrst As New InternetAddressList
                                        ' Each comma-separated piece is used as both display name
                                        ' and address, without trimming.
                                        For Each adr In mySet.users(oexpe).replyto.Split(",")
                                            adrst.Add(New MailboxAddress(adr, adr))
                                        Next
                                        msg.ReplyTo.AddRange(adrst)
                                    End If
                                    If mySet.users(oexpe).adrsbcc <> "" Then
                                        Dim adrst As New InternetAddressList
                                        ' The same handling applies to the blind-copy list, which
                                        ' is added to every message this user sends.
                                        For Each adr In mySet.users(oexpe).adrsbcc.Split(",")
                                            adrst.Add(New MailboxAddress(adr, adr))
                                        Next
                                        msg.Bcc.AddRange(adrst)
                                    End If
                                    'addr destinatari
                                    If oet.dest <> "" Then
                                        Dim adrst As New InternetAddressList
                                        ' Unlike the two lists above, empty entries are dropped
                                        ' here.
                                        For Each adr In oet.dest.Split(New String() {","}, System.StringSplitOptions.RemoveEmptyEntries)
                                            adrst.Add(New MailboxAddress(adr, adr))
                                        Next
                                        msg.To.AddRange(adrst)
                                    End If
                                    ' For email, tip doubles as the subject line; only the value
                                    ' "SMS" selects the SMS path.
                                    msg.Subject = oet.tip

                                    ' In the mixed multipart, the text part comes first, followed
                                    ' by one part per attachment.
                                    Dim bodypart As New Multipart("mixed")
                                    ' Any tag-like text makes the body HTML. For example,
                                    ' "<p>Hi</p>" is sent as HTML, while "a < b" is sent as plain
                                    ' text.
                                    Dim rtest = New Regex("<[a-z]+[^<]*?>", RegexOptions.IgnoreCase)
                                    If rtest.IsMatch(mesaj) Then
                                        ' Base64 transfer encoding carries any characters in the
                                        ' body unchanged.
                                        Dim texthtmlpart As New TextPart("html") With {.Text = mesaj, .ContentTransferEncoding = ContentEncoding.Base64}
                                        bodypart.Add(texthtmlpart)
                                    Else
                                        Dim textpart As New TextPart("plain") With {.Text = mesaj, .ContentTransferEncoding = ContentEncoding.Base64}
                                        bodypart.Add(textpart)
                                    End If
                                    ' When signing succeeded, these ids point to the signed files
                                    ' stored in the signing phase.
                                    For Each oatt In oet.attas
                                        Try
                                            Dim ms1 As New MemoryStream()
                                            ' Each file is downloaded in full into memory before
                                            ' it is attached.
                                            gfs.DownloadToStream(oatt._id, ms1)
                                            ' The MIME type is looked up from the file name's
                                            ' extension.
                                            Dim odoc = New MimePart(MimeTypes.GetMimeType(oatt.file)) With {.Content = New MimeContent(ms1)}
                                            odoc.ContentDisposition = New ContentDisposition(ContentDisposition.Attachment)
                                            odoc.ContentTransferEncoding = ContentEncoding.Base64
                                            odoc.FileName = oatt.file
                                            bodypart.Add(odoc)
                                        Catch ex As Exception
                                            ' Errors are collected rather than rethrown, so every
                                            ' attachment is tried. Any error then stops the send.
                                            eer &= ex.Message & " "
                                        End Try
                                    Next
                                    ' A record with an unreadable attachment is not sent, and it
                                    ' falls to the retry logic below.
                                    If eer = "" Then
                                        msg.Body = bodypart
                                        Dim uname As String = mySet.users(oexpe).email
                                        ' emailuser, when set, replaces the address as the login
                                        ' name.
                                        If mySet.users(oexpe).emailuser <> "" Then uname = mySet.users(oexpe).emailuser
                                        Using client As New MailKit.Net.Smtp.SmtpClient
                                            ' Timeout in milliseconds, so one minute per SMTP
                                            ' operation.
                                            client.Timeout = 60000
                                            ' Auto lets MailKit choose SSL or STARTTLS from the port
                                            ' and the server's capabilities.
                                            client.Connect(mySet.users(oexpe).smtp, CInt(mySet.users(oexpe).smtpport), MailKit.Security.SecureSocketOptions.Auto)
                                            ' Without auth, the message is sent unauthenticated; uname
                                            ' falls back to the sender address when no separate login
                                            ' is set.
                                            If mySet.users(oexpe).auth Then
                                                client.Authenticate(uname, mySet.users(oexpe).emailpass)
                                            End If
                                            client.Send(msg)
                                            ' expe is set only after Send returns, so only
                                            ' accepted messages carry the address that the rate
                                            ' limits count.
                                            oet.expe = mySet.users(oexpe).email
                                            ' Passing True sends QUIT before the connection is
                                            ' closed.
                                            client.Disconnect(True)
                                        End Using
                                    End If
                                Catch ex As Exception
                                    ' Any exception, from building the message through to
                                    ' disconnecting, replaces eer with its message.
                                    eer = ex.Message
                                End Try
                                If eer <> "" Then
                                    ' A time_stop before 2011 counts as unset, so the first
                                    ' failure opens a six-hour retry window. If the first failure
                                    ' is at 10:00, the record is retried every 30 minutes until
                                    ' 16:00, then marked as error 13. SMS failures are never
                                    ' deferred this way.
                                    If oet.time_stop < New Date(2011, 1, 1) Then
                                        ' The window is set once and kept across retries, because
                                        ' later failures see a time_stop that is already set.
                                        oet.time_stop = Date.Now.AddHours(6)
                                    End If
                                    ' Once the window has passed, eer keeps the error and the
                                    ' record is marked 13 below.
                                    If Date.UtcNow < oet.time_stop Then
                                        ' Moving time_start forward keeps the record out of the
                                        ' sending query, which only takes records whose time_start
                                        ' is not later than now.
                                        oet.time_start = Date.Now.AddMinutes(30)
                                        oet.stare_text = "Transmitere amânată (" & eer & ")"
                                        ' "D" tells the status code below to leave the record in
                                        ' state 3 with eter 0.
                                        eer = "D"
                                    End If
                                End If
                            Else
                                ' A limit deferral leaves time_start unchanged, so the record is
                                ' tried again on the next pass.
                                oet.stare_text = "Transmitere amânată (limită mesaje atinsă:" & eer & ")"
                                eer = "D"
                            End If
                        End If
                    End If

                    ' eter is copied to the linked records: 2 sent, 1 failed, 0 still pending or
                    ' deferred.
                    oet.data = Date.Now
                    ' eter stays 0 for deferred records, so their linked documents show them as
                    ' still pending.
                    Dim eter As Integer = 0
                    ' Success also overwrites any earlier deferral text with OK.
                    If eer = "" Then
                        oet.stare_text = "OK"
                        oet.stare_tip = 20
                        eter = 2
                    ElseIf eer <> "D" Then
                        oet.stare_text = "Eroare transmitere: " & eer
                        ' State 13 is final, because neither loop reads it again.
                        oet.stare_tip = 13
                        eter = 1
                    End If

                    ' This save also stores the moved body id, the updated expe, and any new
                    ' time_start or time_stop.
                    cet.ReplaceOne(Builders(Of oEt).Filter.Eq("_id", oet._id), oet)
                    ' Every document that references this record in one of these fields gets the
                    ' same status.
                    cde.UpdateMany(Builders(Of oDe).Filter.Eq("email_de_id", oet._id), Builders(Of oDe).Update.Set("email_de_stare", eter))
                    ' Each UpdateMany matches on its link field, so a record with no links changes
                    ' nothing here.
                    cde.UpdateMany(Builders(Of oDe).Filter.Eq("email_pl_id", oet._id), Builders(Of oDe).Update.Set("email_pl_stare", eter))
                    cde.UpdateMany(Builders(Of oDe).Filter.Eq("sms_pl_id", oet._id), Builders(Of oDe).Update.Set("sms_pl_stare", eter))

                    ' fa, tr and ac each have one link field, and de and sp carry separate fields
                    ' per kind of message.
                    cfa.UpdateMany(Builders(Of oFa).Filter.Eq("email_fa_id", oet._id), Builders(Of oFa).Update.Set("email_fa_stare", eter))
                    ctr.UpdateMany(Builders(Of oTr).Filter.Eq("email_tr_id", oet._id), Builders(Of oTr).Update.Set("email_tr_stare", eter))
                    csp.UpdateMany(Builders(Of oSp).Filter.Eq("email_sp_id", oet._id), Builders(Of oSp).Update.Set("email_sp_stare", eter))
                    csp.UpdateMany(Builders(Of oSp).Filter.Eq("email_pl_id", oet._id), Builders(Of oSp).Update.Set("email_pl_stare", eter))
                    ' sp has three link fields, mirroring the three in de above.
                    csp.UpdateMany(Builders(Of oSp).Filter.Eq("sms_pl_id", oet._id), Builders(Of oSp).Update.Set("sms_pl_stare", eter))

                    ' These updates run for every handled record, including deferred ones, so a
                    ' link can go from 0 to 2 or 1 on a later pass.
                    cac.UpdateMany(Builders(Of oAc).Filter.Eq("email_ac_id", oet._id), Builders(Of oAc).Update.Set("email_ac_stare", eter))
                    ' Cancellation is checked only after a record and its links are fully updated.
                    If bgt.CancellationPending Then Exit For
                Next

            End If
            ' Reached after both phases, even when the de check skipped them or a cancellation
            ' ended a loop early.
            Dim cup = db.GetCollection(Of oUp)("up")
            ' Stamps the time of the last pass on the "up" document with id "et".
            cup.UpdateOne(Builders(Of oUp).Filter.Eq("_id", "et"), Builders(Of oUp).Update.Set("data", Date.Now))
        End If
    End Sub
End Class
