' Runs background-worker jobs over the MongoDB data: downloading queued SPV messages from the ANAF
' web service into GridFS and routing them by type, finding the companies reachable through each
' stored certificate, posting collected timing figures and storing the reply, and creating
' recurring activities from company subscriptions. Each method reports progress through bgt and
' reads or writes the sp, cf, de, ac and up collections. bgt_spvdescarca adds timing samples to
' tts; bgt_reporting averages the tts.tip lists, posts them and clears them only after a
' successful post. Network calls go through accesswebpage, and its go result, raspuns text,
' bytearray and err fields decide each outcome.
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Xml
Imports WK.Libraries.BetterFolderBrowserNS
Imports ExcelLibrary.SpreadSheet
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports SharpCompress.Writers
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports MimeKit
Imports System.Net.Security
Imports System.Text.RegularExpressions
Imports MongoDB.Driver.Core.Events
Imports MailKit

Partial Public Class proces
    ''' <summary>
    ''' Downloads each due SPV message, stores its PDF in GridFS and sets the message's next state.
    ''' A message whose certificate can't be set is skipped without being saved. A download or
    ''' processing error saves the message with a later time_start so it is retried. A "RECIPISA"
    ''' message is attached to its matching de record and then deleted from sp.
    ''' </summary>
    Private Sub bgt_spvdescarca()

        bgt.ReportProgress(0, New Object() {0, "Descarcă mesaje SPV"})

        Dim spc As IMongoCollection(Of oSp) = db.GetCollection(Of oSp)("sp")
        Dim cfc As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")

        ' Only messages in state 5 whose time_start has passed are taken. Every outcome below
        ' either moves the message out of state 5 or pushes time_start forward, so the next run
        ' picks up other messages.
        Dim sps As List(Of oSp) = spc.Find(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Lte(Function(x) x.time_start, DateTime.Now.ToUniversalTime), Builders(Of oSp).Filter.Eq(Function(x) x.stare_tip, 5))).Limit(100).ToList ' selectez mesajele spv de downloadat. limitez pentru a nu consuma multa memorie
        'pentru a accesa necesar informatiile despre tipul de swlectronica firma
        Dim cfs As New Dictionary(Of Long, oCf)
        Dim cti As Integer = 0
        Dim ctmax As Integer = sps.Count
        If ctmax > 0 Then
            Dim des As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
            Dim des2upd As New Dictionary(Of Long, oDe)
            ' de records in state 4 or 5 are keyed by recip_id so a downloaded receipt can find
            ' its record. Dictionary.Add throws if two of these records share a recip_id.
            Dim des2list As List(Of oDe) = des.Find(Builders(Of oDe).Filter.In(Function(x) x.stare_tip, {4, 5})).ToList
            For Each de2 As oDe In des2list
                des2upd.Add(de2.recip_id, de2)
            Next

            For Each f As oCf In cfc.Find(Builders(Of oCf).Filter.Empty).ToList
                cfs.Add(f._id, f)
            Next
            For Each sp As oSp In sps
                ' An empty return means the certificate was set. Otherwise the message is left
                ' untouched, not saved, and not counted in cti.
                Dim result As String = SetCurrentCertByCUI(sp.cui)  'seteaza setarile corecte pentru download 
                If result = "" Then
                    Dim endwork As Boolean = True
                    ' time_init holds the first attempt and is kept across retries, so addDelay
                    ' and the tts samples can measure from it.
                    If sp.time_init = Nothing Then
                        sp.time_init = Date.Now 'momentul primei incercari de download
                    End If
                    Dim wa As New accesswebpage
                    wa.url = "https://webserviced.anaf.ro/SPVWS2/rest/descarcare?id=" & sp.anafId.ToString
                    wa.metoda = "GET"
                    ' Success needs an empty raspuns and a non-empty bytearray. Any text reply is
                    ' treated as an error and is replaced by the "eroare" value when the reply is
                    ' a JSON object that has that key.
                    If wa.go Then
                        sp.descarcat = Date.Now
                        If wa.raspuns <> "" Then
                            result = wa.raspuns

                            'deserialize the error
                            If wa.raspuns.StartsWith("{") And wa.raspuns.EndsWith("}") Then
                                Dim jss As JavaScriptSerializer = New JavaScriptSerializer()
                                jss.MaxJsonLength = Int32.MaxValue
                                ' Deserializing a JSON object into Object yields a string-keyed
                                ' dictionary, which is why ContainsKey and indexing work
                                ' late-bound on ob.
                                Dim ob As Object = jss.Deserialize(Of Object)(wa.raspuns)
                                If ob.ContainsKey("eroare") Then
                                    If Not IsNothing(ob("eroare")) Then
                                        result = "Server ANAF: " & ob("eroare").ToString
                                    Else
                                        result = "Server ANAF: eroare neprevăzută (null)"
                                    End If
                                End If
                            End If
                        ElseIf wa.bytearray.Length = 0 Then
                            result = "Serverul ANAF a returnat un fișier vid"
                        End If

                    Else

                        result = "Server ANAF: " & wa.err

                    End If


                    If result = "" Then

                        ' On success the retry window is cleared. Each branch below then sets its
                        ' own state or time_stop.
                        tts.Add("sd", sp.time_init)
                        sp.time_start = Nothing
                        sp.time_stop = Nothing
                        Try

                            Dim bucket As New GridFSBucket(db)
                            Using ms As New MemoryStream(wa.bytearray)
                                ' The GridFS id of the uploaded file, named "<sp id>_spv.pdf", is
                                ' kept in file_PDF. A receipt hands this same id to its de record.
                                sp.file_PDF = (bucket.UploadFromStream(sp._id.ToString & "_spv.pdf", ms))
                                ms.Close()
                            End Using
                            ' Messages whose detalii contain any of these four phrases wait for
                            ' analysis in state 0, with time_stop one day ahead.
                            If sp.detalii.Contains("Obligatii de plata") Or sp.detalii.Contains("Decizii de calcul accesorii") Or sp.detalii.Contains("Somatii si Titluri executorii") Or sp.detalii.Contains("Decizie de impunere anuala") Then
                                sp.stare_tip = 0
                                sp.stare_text = "Așteaptă analiza"
                                sp.time_stop = DateTime.Now.AddDays(1)
                            ElseIf sp.tip = "RECIPISA" Then
                                'extrag id-ul de incarcare
                                Dim incid As Long = Long.Parse(valueintre(sp.detalii, "INTERNT-", "-"))
                                If des2upd.ContainsKey(incid) Then
                                    Dim de As oDe = des2upd(incid)
                                    ' The previous receipt file is removed from GridFS before it
                                    ' is replaced, and a failed delete is ignored.
                                    If de.file_recip <> Object0 Then
                                        Try
                                            bucket.Delete(de.file_recip)
                                        Catch ex As Exception

                                        End Try
                                    End If
                                    de.time_start = Nothing
                                    de.file_recip = sp.file_PDF
                                    de.stare_tip = 5
                                    de.stare_text = "Recipisă descărcată din SPV"
                                    des.ReplaceOne(Builders(Of oDe).Filter.Eq(Function(x) x._id, de._id), de)
                                End If
                                ' The sp entry is removed whether or not a matching de record was
                                ' found. endwork = False then skips saving, export, printing and
                                ' the progress report for it.
                                spc.DeleteOne(Builders(Of oSp).Filter.Eq(Function(x) x._id, sp._id))
                                endwork = False
                            Else
                                sp.stare_tip = 20
                                sp.stare_text = "Mesaj OK"
                            End If
                            ' Export runs only when the autoexpf setting is on. Printing runs only
                            ' when the company's prts list contains this message's tip.
                            If endwork Then
                                If mySet.autoexpf Then
                                    export_sp(sp, Nothing, "")
                                End If
                                If cfs.ContainsKey(sp.cui) Then
                                    If cfs(sp.cui).prts.Contains(sp.tip) Then
                                        print_spv(sp)
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                            ' An upload, parse or database error becomes the result, so the
                            ' message falls into the retry path below.
                            result = ex.Message

                        End Try
                    End If
                    If endwork Then
                        If result <> "" Then
                            ' A missing-rights reply ends retrying: state 32 no longer matches the
                            ' selection filter, and time_stop is set 30 days ahead.
                            If result.Contains("Nu aveti drept") Then
                                tts.Add("sd", sp.time_init) ' sterg informatia de incercari si nu mai fac nimic, timpul stop e 30 de zile
                                sp.time_start = Nothing
                                sp.time_stop = DateTime.Now.AddDays(30)
                                sp.stare_tip = 32
                                sp.stare_text = result
                            Else
                                tts.Add("sd", False) 'se adauga timpul
                                ' The message stays in state 5 and is picked up again once the
                                ' delayed time_start passes. A reply containing "S-au facut deja"
                                ' overrides this with midnight tomorrow.
                                sp.time_start = addDelay(sp.time_init, 5) 'mareste treptat timpii de start
                                If result.Contains("S-au facut deja") Then
                                    sp.time_start = Date.Today.AddDays(1)
                                End If

                                sp.stare_text = "Descărcare mesaj amânată (" & result & ")"
                            End If
                        End If
                        ' The whole document is replaced, so every field changed above is written
                        ' in one call.
                        spc.ReplaceOne(Builders(Of oSp).Filter.Eq(Function(x) x._id, sp._id), sp)
                        ' Progress is cti as a percentage of ctmax; 30 of 100 messages
                        ' gives 30.
                        bgt.ReportProgress(CInt(cti * 100 / ctmax), New Object() {0, "Descarcă mesaje SPV"})
                    End If
                    ' cti increases even for deleted receipts. Because progress is reported before
                    ' this increase, the first message reports 0.
                    cti += 1
                End If
                ' Cancellation is checked after every message, including those skipped because the
                ' certificate failed.
                If bgt.CancellationPending Then Return
            Next

        End If

    End Sub
    ''' <summary>
    ''' For each certificate that is not OAuth, logs into the ANAF site and reads the CUIs in the
    ''' invoice-answers form. Known companies are marked as SPV-enabled under that certificate, and
    ''' unknown CUIs become new cf records cloned from the template record -1. All new records are
    ''' inserted in one batch at the end.
    ''' </summary>
    Private Sub bgt_certs()

        bgt.ReportProgress(0, New Object() {0, "Firme noi din SPV"})

        Dim cfc As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim cfs As New Dictionary(Of Long, oCf)
        Dim cfo2ins As New List(Of oCf)
        For Each cf1 As oCf In cfc.Find(Builders(Of oCf).Filter.Empty).ToList
            cfs.Add(cf1._id, cf1)
        Next

        For Each c As KeyValuePair(Of String, oCert) In myCerts
            myCurrentCert = c.Key
            SetCurrentCertPin()
            If c.Value.ii <> "OAuth" Then
                Dim wa As New accesswebpage
                wa.url = "https://app.anaf.ro/ANAF/static/status.html"
                wa.metoda = "GET"
                ' Cookies are kept so the second request and the exit call use the same session as
                ' the status page.
                wa.savecookies = True
                If wa.go Then
                    If wa.raspuns.Contains("RaspunsuriFacturaProd") Then
                        wa.url = "https://app.anaf.ro/SNMD/facturaProd/RaspunsuriFacturaProd.xhtml"
                        If wa.go Then
                            Dim cuis As New List(Of Long)
                            ' Only the text between "form2:cui" and the next "</select>" is
                            ' searched. Each option such as value="12345678" adds 12345678 to
                            ' cuis.
                            Dim strcui As String = valueintre(wa.raspuns, "form2:cui", "</select>")
                            Dim myReg As New Regex("value=""(\d+)""")
                            Dim myMatch As Match = myReg.Match(strcui)
                            While myMatch.Success()
                                cuis.Add(Long.Parse(myMatch.Groups(1).Captures(0).Value))
                                myMatch = myMatch.NextMatch()
                            End While
                            ' This updates only records already in the database. A CUI listed
                            ' under several certificates ends with the cert of the last one
                            ' processed if it already existed. If it is new, it keeps the first
                            ' certificate, because it is added to cfs below and is not cloned
                            ' again.
                            cfc.UpdateMany(Builders(Of oCf).Filter.In(Function(x) x._id, cuis), Builders(Of oCf).Update.Set(Function(x) x.spv, True).Set(Function(x) x.cert, c.Key))
                            'facem o firma fictiva gasim care e ultima a userului in caz ca exista, altfel le facem toate de la 0
                            ' se foloseste ca sa obtina in continuare datele si pentru urmatoarel fimre in caz ca nu exista valori in firmele existente
                            Dim lastCf As oCf = cfc.Find(Builders(Of oCf).Filter.Eq(Function(x) x._id, -1)).FirstOrDefault
                            ' The template's other fields carry over to new companies. Without an
                            ' _id -1 record, new companies start from a blank oCf. The template
                            ' itself is not written back.
                            If IsNothing(lastCf) Then lastCf = New oCf
                            With lastCf
                                .firma = "?"
                                .spv = True
                                .cert = c.Key
                                .usn = myUsername
                            End With
                            For Each cui In cuis
                                If Not cfs.ContainsKey(cui) Then
                                    ' Each new company gets its own deep copy, so changing _id
                                    ' does not alter the shared template or earlier clones.
                                    Dim ncf As oCf = Me.DeepClone(lastCf)
                                    ncf._id = cui
                                    cfo2ins.Add(ncf)
                                    cfs.Add(cui, ncf)
                                End If
                            Next
                            wa.url = "https://app.anaf.ro/exit"
                            wa.go()
                        End If
                    End If

                End If
            End If

        Next
        ' InsertMany is called only when there are new companies.
        If cfo2ins.Count > 0 Then cfc.InsertMany(cfo2ins)

    End Sub
    ''' <summary>
    ''' Posts one value per timing key in tts.tip and stores the reply's /st child elements in the
    ''' up record "st". Samples are cleared only after a successful post, so they accumulate across
    ''' failed attempts.
    ''' </summary>
    Private Sub bgt_reporting()
        bgt.ReportProgress(0, New Object() {0, "Report"})

        Dim wa As New accesswebpage
        wa.url = "https://www.belrilix.ro/su6.php"

        wa.stringdata = "stare=1"

        For Each kvp As KeyValuePair(Of String, List(Of Long)) In tts.tip
            Dim timpi As Long = 0
            Dim ctn As Integer = 0
            For Each tmp As Long In kvp.Value
                ' Negative samples count as failures. Non-negative ones are summed for the
                ' average.
                If (tmp >= 0) Then
                    timpi += tmp
                Else
                    ctn += 1
                End If

            Next

            ' For example, {100, 200, -1} gives 1/3, so the key is sent as the average 150. {100,
            ' -1, -1} gives 2/3 > 0.4, so it is sent as -1. An empty list gives NaN, fails both
            ' tests and is omitted.
            If (ctn / kvp.Value.Count > 0.4) Then
                wa.stringdata &= "&" & kvp.Key & "=" & "-1"
            ElseIf kvp.Value.Count > 0 Then
                wa.stringdata &= "&" & kvp.Key & "=" & Math.Round(timpi / (kvp.Value.Count - ctn))
            End If

        Next

        If wa.go() Then

            Dim tempxmm As New XmlDocument
            ' With no resolver, external references in the reply are not fetched while the XML is
            ' parsed.
            tempxmm.XmlResolver = Nothing
            tempxmm.LoadXml(wa.raspuns)
            Dim up As New oUp
            up._id = "st"
            up.stare_tip = 0
            up.data = DateTime.Now
            Dim children As System.Xml.XmlNodeList = tempxmm.SelectSingleNode("/st").ChildNodes
            For Each child As XmlNode In children
                With up
                    ' The children are joined as "name=text," with a trailing comma, for example
                    ' "a=1,b=2,".
                    .stare_text &= child.Name & "=" & child.InnerText & ","
                End With
            Next

            Dim upc As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
            upc.ReplaceOne(Builders(Of oUp).Filter.Eq(Function(x) x._id, "st"), up)

            tts.tip.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Creates due activities from each active company's subscriptions, at most one per
    ''' subscription act per run. A company's record is saved with its updated ult_luna and per
    ''' values only when it produced at least one activity.
    ''' </summary>
    Private Sub bgt_activitati()

        bgt.ReportProgress(0, New Object() {0, "Adăugare activități"})
        Dim up As oUp = db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "gf")).FirstOrDefault
        ' Work runs when the "gf" record's time plus INTERVAL_SPV minutes has passed in UTC, or
        ' when its state is not 20.
        If up.data.AddMinutes(INTERVAL_SPV) <= Date.UtcNow OrElse up.stare_tip <> 20 Then
            Dim cfc As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
            Dim acc As IMongoCollection(Of oAc) = db.GetCollection(Of oAc)("ac")
            Dim cfs As List(Of oCf) = cfc.Find(Builders(Of oCf).Filter.Eq(Function(x) x.activa, True)).ToList
            Dim sll As String = Date.Today.ToString("yyyy.MM")
            For Each cf As oCf In cfs
                Dim l_ac As New List(Of oAc)
                For Each kvpAb As KeyValuePair(Of String, oAbo) In cf.abos

                    ' An empty start month counts as 2011-01 and an empty stop month as 2099-01,
                    ' so open-ended subscriptions always fall inside the range.
                    Dim ls As Date = If(kvpAb.Value.luna_start = "", New Date(2011, 1, 1), Date.ParseExact(kvpAb.Value.luna_start & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
                    Dim ll As Date = If(kvpAb.Value.luna_stop = "", New Date(2099, 1, 1), Date.ParseExact(kvpAb.Value.luna_stop & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
                    For Each abo As oAct In kvpAb.Value.acts
                        Dim la As Date = If(abo.ult_luna = "", New Date(2011, 1, 1), Date.ParseExact(abo.ult_luna & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
                        ' An act is never scheduled from before its subscription starts.
                        If ls > la Then
                            la = ls
                        End If

                        ' per -1 is a one-off dated abo.data; per is set to 0 once it is due, so
                        ' it is not created again.
                        If abo.per <> 0 Then 'Facem toate activitatile indiferent de perioada sau tva
                            If la < ll Then

                                Dim dta As Date = New Date(2011, 1, 1)
                                If abo.per = -1 Then
                                    dta = abo.data
                                    If dta < Date.Today.AddDays(1) Then abo.per = 0
                                Else
                                    ' Mod binds tighter than minus. With la = 2024-04, per = 3 and
                                    ' zi = 25: luna = -(4 Mod 3) = -1, so dta = la plus 3 months
                                    ' plus 24 days = 2024-07-25. With la = 2024-03, luna starts at
                                    ' 0 and becomes -3, giving 2024-04-25.
                                    Dim luna As Integer = 0 - la.Month Mod abo.per
                                    If luna = 0 Then luna = 0 - abo.per

                                    dta = la.AddMonths(luna + abo.per + 1).AddDays(abo.zi - 1)
                                End If

                                ' Anything due today or earlier is created. Because ult_luna then
                                ' jumps to the current month, several missed periods produce only
                                ' one activity.
                                If dta < Date.Today.AddDays(1) Then 'Minim o zi pentru a face automatul mai departe ca ultima zi
                                    l_ac.Add(New oAc With {._id = ObjectId.GenerateNewId,
                                                          .firma = cf.firma,
                                                          .cui = cf._id,
                                                          .prioritate = 2,
                                                          .activitate = abo.nume,
                                                          .res = cf.res,
                                                          .time_start = If(abo.sarcl, DateTime.Now, DateTime.Now.AddDays(7)), 'Daca e sarcina clientului de exemplu rapoartele de gestiune trecem obligatoriu prin asteptare_client
                                                          .stare_tip = If(abo.sarcl, 1, 0),
                                                          .stare_text = If(abo.sarcl, "Așteptare de la client", "Nouă"),
                                                          .notif = abo.notif,
                                                          .furnizor = kvpAb.Value.furnizor,
                                                          .contract = kvpAb.Key,
                                                          .cant = 1,
                                                          .tarif = abo.val,
                                                          .mon = abo.mon,
                                                          .um = abo.um,
                                                          .usn = myUsername
                                                   })
                                    abo.ult_luna = sll
                                End If
                            End If
                        End If

                    Next

                Next
                If l_ac.Count > 0 Then
                    cfc.ReplaceOne(Builders(Of oCf).Filter.Eq(Function(x) x._id, cf._id), cf)
                    acc.InsertMany(l_ac)
                End If

                ' Cancellation is checked after each company, so companies already processed keep
                ' their saved changes and inserted activities.
                If bgt.CancellationPending Then Return
            Next
        End If

    End Sub
End Class
