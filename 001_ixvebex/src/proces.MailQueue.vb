' Creates outgoing message records for companies and imports documents received by IMAP, using one
' MongoDB database and its GridFS bucket. The first half runs only when a sender user exists and
' trez_cdb has entries. Most of its sections query one collection for records not yet linked to a
' message, group or handle them per company, fill a subject and body template through that
' company's dvBaza entry, insert the message into "et" and write the new message id back onto the
' source records so later runs skip them. The plăți section must run first, because it fills
' disufDict and dvBaza for every active "cf" record and every later section looks companies up
' there. The second half reads new mail in each configured inbox, unpacks and analyses
' attachments, inserts "de", "fa" or "tr" records, logs each outcome in "em", and finally writes
' the last IMAP error, or an empty text, to the "em" document of "up".
Imports IO = System.IO
Imports ixvebex.Form1
Imports WK.Libraries.BetterFolderBrowserNS
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Drawing.Chart
Imports SharpCompress
Imports SharpCompress.Common.Zip
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common
Imports SharpCompress.Archives
Imports SharpCompress.Readers
Imports System.Security.Permissions
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Net.Mail
Imports MailKit
Imports MailKit.Net
Imports MailKit.Search
Imports MailKit.Security
Imports MongoDB.Bson.IO

Imports MimeKit

Partial Public Class proces
    ''' <summary>
    ''' Runs on the background worker bgt and takes no arguments: it works only from the fields db,
    ''' mySet, trez_cdb, decl_cdb, myUsername, Object0 and AppData. Progress reports always carry
    ''' percentage 0 and a label naming the current section. The method only inserts message records
    ''' into "et"; nothing in it opens an SMTP connection.
    ''' </summary>
    Private Sub bgt_emailing()

        bgt.ReportProgress(0, {0, "Email-uri"})
        ' With no users there is no sender for the outgoing part and no inbox for the IMAP part,
        ' so the method returns at once, and in that case the status document in "up" is not
        ' touched either.
        If mySet.users.Count = 0 Then Exit Sub

        ' One bucket serves the whole run. Generated PDFs and copied local files are uploaded
        ' here, and the messages refer to attachments only by GridFS id and display file name.
        Dim bucket As New GridFSBucket(db)
        Dim myde As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        Dim myfa As IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
        Dim mytr As IMongoCollection(Of oTr) = db.GetCollection(Of oTr)("tr")
        Dim mycf As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim mysp As IMongoCollection(Of oSp) = db.GetCollection(Of oSp)("sp")
        Dim myac As IMongoCollection(Of oAc) = db.GetCollection(Of oAc)("ac")
        Dim myetc As IMongoCollection(Of oEt) = db.GetCollection(Of oEt)("et")

        'identificam expeditorul
        Dim expeuser As String = ""
        ' Both sender keys are tested below only for being empty or not. expeuser gates every
        ' e-mail section and expeuseradmin gates the SMS section.
        Dim expeuseradmin As String = ""
        Dim p1 As String = ""
        Dim s1 As String = ""
        Dim emaila As String = ""
        ' No exit happens on the first match, so when several users have smtp (or smsgw) set, the
        ' key seen last in the enumeration of mySet.users is the one kept.
        For Each kvp As KeyValuePair(Of String, oUser) In mySet.users
            If kvp.Value.smtp <> "" Then expeuser = kvp.Key
            If kvp.Value.smsgw <> "" Then expeuseradmin = kvp.Key
        Next

        ' These three dictionaries hold one template per category (cat): subject, message body and
        ' whether a template marked imp has already been stored. Later sections test
        ' dSub.ContainsKey for their category to decide whether they run at all.
        Dim dSub As New Dictionary(Of String, String)
        Dim dMsg As New Dictionary(Of String, String)
        Dim dImp As New Dictionary(Of String, Boolean)
        For Each kvp As KeyValuePair(Of String, oHtm) In mySet.htmsg
            Dim ss As String = kvp.Value.cat
            If Not dSub.ContainsKey(ss) Then
                dSub.Add(ss, "")
                dMsg.Add(ss, "")
                dImp.Add(ss, False)
            End If
            ' Templates keep overwriting each other until one with imp set is stored, and then
            ' that one is kept. Example: in one category, A (imp False), B (imp True), C (imp
            ' False) in enumeration order give A, then B, then C is skipped, so B wins. With no
            ' imp template, the last one in the category wins.
            If Not dImp(kvp.Value.cat) Then
                dSub(ss) = kvp.Value.subject
                dMsg(ss) = kvp.Value.message
                dImp(ss) = kvp.Value.imp
            End If
        Next

        ' These four variables are assigned only inside the block below and are only read there,
        ' so leaving them without a value when the block is skipped is harmless.
        Dim lstcf As List(Of oCf)
        Dim disufDict As Dictionary(Of Long, oCf)
        Dim dvBaza As Dictionary(Of Long, Dialog22.vars2vals)
        Dim str_luna As String

        'plati
        If (expeuser <> "" Or expeuseradmin <> "") AndAlso trez_cdb.Count > 0 Then
            ' This whole block runs only when at least one sender user exists and trez_cdb has
            ' entries. disufDict maps a company _id to its "cf" record, and dvBaza maps the same
            ' _id to the template-variable object that every section fills and reads.
            disufDict = New Dictionary(Of Long, oCf)
            dvBaza = New Dictionary(Of Long, Dialog22.vars2vals)

            ' Month stamp in the form yyyy.MM. The payment and SMS sections compare it with
            ' epl_luna and stp_luna to act at most once per calendar month.
            str_luna = DateTime.Today.ToString("yyyy.MM")
            ' The ro-RO culture formats amounts with "." between thousands and "," before
            ' decimals, so "#,##0.00" turns 1234.5 into "1.234,50".
            Dim cul As CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("ro-RO")

            ' Only companies with activa set are loaded. Because disufDict is filled from this
            ' list, a record belonging to an inactive company is skipped by every later section.
            lstcf = mycf.Find(Builders(Of oCf).Filter.Eq("activa", True)).ToList
            ' Today's local midnight converted to UTC, so it can be compared with dates the
            ' MongoDB driver stores as UTC.
            Dim azi As Date = DateTime.Today.ToUniversalTime
            Dim azi1 As Date = azi.AddDays(1)
            ' Most later queries take records with a date strictly before azi1. Normally that
            ' includes everything up to the end of today. With etcumul set to 2, azi1 equals azi,
            ' so only records dated before today's midnight are taken.
            If mySet.etcumul = 2 Then azi1 = azi

            'email procesare plati
            p1 = "Email plăți"
            ' s1 is the key looked up in the company's emailfi map. When a company has an address
            ' for that key it overrides the default address in email.
            s1 = "PLATA"
            bgt.ReportProgress(0, {0, p1})
            For Each dosub As oCf In lstcf
                ' Both dictionaries are filled for every active company before any condition is
                ' tested, because all later sections rely on finding each active company here. The
                ' _id values come from the collection key, so the Add calls do not meet a
                ' duplicate.
                disufDict.Add(dosub._id, dosub)
                dvBaza.Add(dosub._id, New Dialog22.vars2vals(Me, dosub))

                ' Uses the per-category address from emailfi when there is one, otherwise the
                ' company's default email. The same pattern repeats in every section.
                emaila = If(dosub.emailfi.ContainsKey(s1), dosub.emailfi(s1), dosub.email)
                ' Payment mail needs a stored template, a sender, the epl flag, a recipient
                ' address, a non-empty trez, and an epl_luna that does not already start with this
                ' month's stamp.
                If dSub.ContainsKey(p1) AndAlso expeuser <> "" AndAlso dosub.epl AndAlso emaila <> "" AndAlso dosub.trez <> "" AndAlso Not dosub.epl_luna.StartsWith(str_luna) Then
                    ' When vectorcomplet is false nothing is written back, so the company is
                    ' checked again on the next run until its data is complete.
                    Dim myds As New obligsVector(db, dosub, Nothing)
                    If myds.vectorcomplet Then
                        ' opfvls gathers every record from myds.des through add. Its total decides
                        ' between sending and stamping the zero case, and after genereaza its vars
                        ' and fls feed the template and the attachments.
                        Dim myvals As New opfvls(Me, dosub)
                        For Each oz As oDe In myds.des
                            myvals.add(oz)
                        Next
                        ' When plnozero is off, a message is produced even for a total of 0. When
                        ' it is on, a zero total goes to the Else branch instead.
                        If mySet.plnozero = False Or myvals.total <> 0 Then
                            ' For documents of type OP or FV, dataazi is cleared before genereaza
                            ' runs, so generation does not use that value for these types.
                            If myvals.tipdoc = "OP" Or myvals.tipdoc = "FV" Then myvals.dataazi = Nothing
                            myvals.genereaza()
                            ' Variables are added before the subject and body are filled, so
                            ' placeholders that refer to payment values can be replaced.
                            dvBaza(dosub._id).addvars(myvals.vars) 'adaug vbls de situatie
                            ' The subject is filled with False as the second argument of replace
                            ' and the body with True. Every section follows the same pattern.
                            Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = dosub.firma, .cui = dosub._id, .tip = dvBaza(dosub._id).replace(dSub(p1), False), .mesaj = dvBaza(dosub._id).replace(dMsg(p1), True), .usn = myUsername}
                            For Each s In myvals.fls
                                ' Each generated local file is copied into GridFS under a new
                                ' unique name that keeps its extension. The attachment keeps the
                                ' original file name for display.
                                Using stream As FileStream = New FileStream(s, FileMode.Open, FileAccess.Read) 'using dispose
                                    Dim fid = bucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_plati" & System.IO.Path.GetExtension(s), stream)
                                    stream.Close()
                                    myet.attas.Add(New oAtt() With {._id = fid, .file = System.IO.Path.GetFileName(s)})
                                End Using
                            Next
                            ' The message is inserted before any stamps are written. The month
                            ' stamp and the email_pl_id links mark this company and its records as
                            ' handled.
                            myetc.InsertOne(myet)
                            mycf.UpdateOne(Builders(Of oCf).Filter.Eq("_id", dosub._id), Builders(Of oCf).Update.Set("epl_luna", str_luna))
                            myde.UpdateMany(Builders(Of oDe).Filter.In("_id", myds.ids), Builders(Of oDe).Update.Set("email_pl_id", myet._id))

                        Else 'valoare zero in plati
                            ' A stamp such as yyyy.MM followed by X still starts with the month
                            ' prefix, so a zero-total company is also skipped for the rest of the
                            ' month without any message being created.
                            mycf.UpdateOne(Builders(Of oCf).Filter.Eq("_id", dosub._id), Builders(Of oCf).Update.Set("epl_luna", str_luna & "X"))
                        End If
                    End If
                End If
            Next

            'email procesare plati SMS
            p1 = "SMS plăți"
            bgt.ReportProgress(0, {0, p1})
            For Each dosub As oCf In lstcf
                ' Same gate as the payment e-mail, but it uses the SMS sender key, the stp flag,
                ' the phone number in tel and the separate stp_luna stamp. The two channels
                ' therefore run independently within a month.
                If dSub.ContainsKey(p1) AndAlso expeuseradmin <> "" AndAlso dosub.stp AndAlso dosub.tel <> "" AndAlso dosub.trez <> "" AndAlso Not dosub.stp_luna.StartsWith(str_luna) Then
                    Dim myds As New obligsVector(db, dosub, Nothing)
                    If myds.vectorcomplet Then
                        Dim myvals As New opfvls(Me, dosub)
                        For Each oz As oDe In myds.des
                            myvals.add(oz)
                        Next
                        If mySet.plnozero = False Or myvals.total <> 0 Then
                            myvals.genereaza()
                            ' dvBaza entries already exist for every company in lstcf, so this
                            ' lookup cannot miss even when the payment e-mail loop produced
                            ' nothing for the company.
                            dvBaza(dosub._id).addvars(myvals.vars) 'adaug vbls de situatie
                            ' An SMS record has the phone number as destination and the fixed type
                            ' "SMS". Its text comes from the subject template dSub of the
                            ' category; the body template is not used.
                            Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = dosub.tel, .firma = dosub.firma, .cui = dosub._id, .tip = "SMS", .mesaj = dvBaza(dosub._id).replace(dSub(p1), False), .usn = myUsername}
                            myetc.InsertOne(myet)
                            mycf.UpdateOne(Builders(Of oCf).Filter.Eq("_id", dosub._id), Builders(Of oCf).Update.Set("stp_luna", str_luna))
                            ' The records are linked through email_pl_id, the same field the
                            ' e-mail loop writes. For any record both loops mark in one run, the
                            ' SMS message id replaces the e-mail one.
                            myde.UpdateMany(Builders(Of oDe).Filter.In("_id", myds.ids), Builders(Of oDe).Update.Set("email_pl_id", myet._id))
                        Else 'valoare zero in plati
                            mycf.UpdateOne(Builders(Of oCf).Filter.Eq("_id", dosub._id), Builders(Of oCf).Update.Set("stp_luna", str_luna & "X"))
                        End If
                    End If
                End If
            Next

            'Facturi sumar
            p1 = "Email facturi sumar"
            s1 = "FACTURI SUMAR"
            bgt.ReportProgress(0, {0, p1})
            For Each dosub As oCf In lstcf
                ' Progress is reported for every company here, so the label is refreshed once per
                ' loop pass.
                emaila = If(dosub.emailfi.ContainsKey(s1), dosub.emailfi(s1), dosub.email)
                bgt.ReportProgress(0, {0, p1})
                Dim myrow As Date = Date.Now
                ' Needs a template, a sender, the "FACTURI SUMAR" key in emls and an address.
                ' efa_ult must be today or later and the last summary time sfa_ult must be before
                ' today, so at most one summary goes out per company per day.
                If dSub.ContainsKey(p1) AndAlso expeuser <> "" AndAlso disufDict(dosub._id).emls.Contains(s1) AndAlso emaila <> "" AndAlso
                   dosub.efa_ult >= azi AndAlso dosub.sfa_ult < azi Then
                    ' Limits the reporting window to one month. Example: if the last summary is
                    ' three months old, the window starts one month before today's midnight. The
                    ' change is made only on the in-memory record.
                    If dosub.sfa_ult < myrow.AddMonths(-1) Then dosub.sfa_ult = azi.AddMonths(-1)
                    ' The window starts at the midnight of sfa_ult's calendar date, converted to
                    ' UTC as local time. It ends one second before today's midnight, so it covers
                    ' complete days up to yesterday.
                    Dim de1 As Date = New Date(dosub.sfa_ult.Year, dosub.sfa_ult.Month, dosub.sfa_ult.Day).ToUniversalTime
                    Dim de2 As Date = azi.AddSeconds(-1)

                    ' Loads records in stare_tip 20 whose recip_data falls in the window. They are
                    ' sorted by tip first, then by date, supplier and number.
                    Dim lstfa As List(Of oFa) = myfa.Find(Builders(Of oFa).Filter.And(Builders(Of oFa).Filter.Eq("cui", dosub._id),
                                                                                       Builders(Of oFa).Filter.Gte("recip_data", de1),
                                                                                       Builders(Of oFa).Filter.Lte("recip_data", de2),
                                                                                       Builders(Of oFa).Filter.Eq("stare_tip", 20))) _
                                         .Sort(Builders(Of oFa).Sort.Ascending("tip").Ascending("fact_data").Ascending("firma_f").Ascending("fact_id")) _
                                         .ToList
                    'concatenez htm table efactura-toate, primite, trimise
                    Dim htm_primite As String = ""
                    Dim htm_trimise As String = ""
                    Dim ip As Integer = 0
                    Dim it As Integer = 0
                    Dim val_primite As Double = 0
                    Dim val_trimise As Double = 0
                    ' Builds one table row per record. The {ROW} placeholder is filled later with
                    ' the type letter and a running counter kept separately per type, giving
                    ' labels such as P1, P2 and T1.
                    For Each efa As oFa In lstfa
                        Dim htm_rand As String =
                            "<tr style=""border-bottom:1px solid lightgray;""><td>{ROW}</td><td>" &
                                efa.firma_f & "</td><td>" &
                                efa.firma_c & "</td><td>" &
                                efa.fact_id & "</td><td>" &
                                efa.fact_data.toRomanianTime.ToString("dd.MM.yyyy") & "</td><td>" &
                                efa.fact_sum.ToString("#,##0.00", cul) & " " & efa.fact_mon & "</td><td>" &
                                efa.recip_id & "</td><td>" &
                                efa.recip_data.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & "</td></tr>"
                        ' Only tip T and tip P records are listed and counted. Any other tip is
                        ' left out of both the table and the totals.
                        Select Case efa.tip
                            Case "T"
                                it += 1
                                htm_trimise &= htm_rand.Replace("{ROW}", efa.tip & it)
                                ' Only amounts in RON are added to the totals. Records in other
                                ' currencies still get a row but do not change the sums.
                                If efa.fact_mon = "RON" Then val_trimise += efa.fact_sum
                            Case "P"
                                ip += 1
                                htm_primite &= htm_rand.Replace("{ROW}", efa.tip & ip)
                                If efa.fact_mon = "RON" Then val_primite += efa.fact_sum
                        End Select

                    Next
                    ' With no rows, sfa_ult is not updated, so the same window is checked again on
                    ' the next run.
                    If ip > 0 Or it > 0 Then
                        ' Received rows are placed before sent rows, followed by one total line
                        ' for each group showing its count, the window bounds in Romanian time and
                        ' the RON sum.
                        Dim txt As String = "<table style=""border-collapse:collapse;width:96%;font-size:1em;"" " & "cellpadding=""5""><thead style=""text-align:left;background:#EEE;" & "border-bottom:1px solid black;""><tr><th>#</th><th>Furnizor</th><th>Cumpărător</th>" & "<th>Nr.Fact</th><th>Data.Fact</th><th>Sumă</th><th>ID încărcare</th><th>Data ANAF</th></tr></thead><tbody>" & htm_primite & htm_trimise & "<tr style=""border-bottom:1px solid lightgray;""><td><b>" & ip & "</b></td><td colspan=4>Total facturi primite, încărcate în perioada " & de1.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & " - " & de2.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & "</td><td><b>" & val_primite.ToString("#,##0.00", cul) & " RON</b></td><td colspan=2>&nbsp;</td></tr>" & "<tr style=""border-bottom:1px solid lightgray;""><td><b>" & it & "</b></td><td colspan=4>Total facturi trimise, încărcate în perioada " & de1.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & " - " & de2.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & "</td><td><b>" & val_trimise.ToString("#,##0.00", cul) & " RON</b></td><td colspan=2>&nbsp;</td></tr></tbody></table>"
                        Dim dv As New Dictionary(Of String, String) From {{"DESCRIERE", txt}}
                        dvBaza(dosub._id).addvars(dv)
                        Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = dosub.firma, .cui = dosub._id, .tip = dvBaza(dosub._id).replace(dSub(p1), False), .mesaj = dvBaza(dosub._id).replace(dMsg(p1), True), .usn = myUsername}
                        myetc.InsertOne(myet)
                        ' sfa_ult is set to the local time captured when this company's pass
                        ' began, which starts the next day's window.
                        mycf.UpdateOne(Builders(Of oCf).Filter.Eq("_id", dosub._id), Builders(Of oCf).Update.Set("sfa_ult", myrow))
                    End If
                End If
            Next

            'emailuri declaratii
            p1 = "Email declarații"
            bgt.ReportProgress(0, {0, p1})
            ' The four dictionaries share one key per outgoing message. dets holds the message,
            ' dtips and dluns the distinct tip and luna values, and dids the records to link.
            If dSub.ContainsKey(p1) Then
                Dim dets As New Dictionary(Of String, oEt)
                Dim dtips As New Dictionary(Of String, List(Of String))
                Dim dluns As New Dictionary(Of String, List(Of String))
                Dim dids As New Dictionary(Of String, List(Of ObjectId))

                ' Takes records not yet linked (email_de_id still Object0), in stare_tip 20 or 21,
                ' with recip_data in the last 30 days and before azi1.
                Dim ayde As List(Of oDe) = myde.Find(Builders(Of oDe).Filter.And(
                                        Builders(Of oDe).Filter.Eq("email_de_id", Object0),
                                        Builders(Of oDe).Filter.Lt("recip_data", azi1),
                                        Builders(Of oDe).Filter.Gte("recip_data", Date.UtcNow.AddDays(-30)),
                                        Builders(Of oDe).Filter.In("stare_tip", {20, 21}))).ToList

                ' Each record can feed two messages: one for the declaration and one for the
                ' receipt. When both categories resolve to the same address, they share one key
                ' and so one message.
                For Each dosub As oDe In ayde
                    If disufDict.ContainsKey(dosub.cui) Then

                        'DECLARATIE
                        s1 = "DECLARATIE"
                        emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        If disufDict(dosub.cui).emls.Contains(s1) AndAlso emaila <> "" Then
                            ' The key is the company cui and the address joined by ":", which
                            ' groups all records of a company going to one address into one
                            ' message. With etcumul 1 the record id is appended, so each record
                            ' gets a message of its own.
                            Dim dk As String = dosub.cui & ":" & emaila
                            If mySet.etcumul = 1 Then dk &= ":" & dosub._id.ToString
                            If Not dets.ContainsKey(dk) Then
                                Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername}
                                dets.Add(dk, myet)
                                dids.Add(dk, New List(Of ObjectId))
                            End If
                            ' Once a message holds 100 attachments, further records are neither
                            ' attached nor added to dids. They stay unlinked and are picked up by
                            ' the next run.
                            If dets(dk).attas.Count < 100 Then
                                ' The declaration PDF is attached only when file_PDF is set. A
                                ' verification PDF in file_vtva is added whenever it is set.
                                If disufDict(dosub.cui).emls.Contains("DECLARATIE") AndAlso dosub.file_PDF <> Object0 Then dets(dk).attas.Add(New oAtt With {._id = dosub.file_PDF, .file = filepath_de(dosub, mySet, "-") & ".pdf"})
                                If dosub.file_vtva <> Object0 Then dets(dk).attas.Add(New oAtt With {._id = dosub.file_vtva, .file = filepath_de(dosub, mySet, "-") & "_Verificare.pdf"})
                                If Not dtips.ContainsKey(dk) Then dtips.Add(dk, New List(Of String))
                                If Not dluns.ContainsKey(dk) Then dluns.Add(dk, New List(Of String))
                                ' Types and months are kept without duplicates, in first-seen
                                ' order, for the TIP and LUNA variables.
                                If Not dtips(dk).Contains(dosub.tip) Then dtips(dk).Add(dosub.tip)
                                If Not dluns(dk).Contains(dosub.luna) Then dluns(dk).Add(dosub.luna)
                                dids(dk).Add(dosub._id)
                            End If
                        End If

                        'RECIPISA
                        s1 = "RECIPISA"
                        emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        If disufDict(dosub.cui).emls.Contains(s1) AndAlso emaila <> "" Then
                            Dim dk As String = dosub.cui & ":" & emaila
                            If mySet.etcumul = 1 Then dk &= ":" & dosub._id.ToString
                            If Not dets.ContainsKey(dk) Then
                                Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername}
                                dets.Add(dk, myet)
                                dids.Add(dk, New List(Of ObjectId))
                            End If
                            If dets(dk).attas.Count < 100 Then
                                ' The receipt is attached only when file_recip is set. Its file
                                ' name comes from filepath_rc, while the declaration uses
                                ' filepath_de.
                                If disufDict(dosub.cui).emls.Contains("RECIPISA") AndAlso dosub.file_recip <> Object0 Then dets(dk).attas.Add(New oAtt With {._id = dosub.file_recip, .file = filepath_rc(dosub, mySet, "-") & ".pdf"})
                                If Not dtips.ContainsKey(dk) Then dtips.Add(dk, New List(Of String))
                                If Not dluns.ContainsKey(dk) Then dluns.Add(dk, New List(Of String))
                                If Not dtips(dk).Contains(dosub.tip) Then dtips(dk).Add(dosub.tip)
                                If Not dluns(dk).Contains(dosub.luna) Then dluns(dk).Add(dosub.luna)
                                dids(dk).Add(dosub._id)
                            End If
                        End If

                    End If
                Next

                ' A message is inserted only when it has at least one attachment. Its records are
                ' linked in every case, so a record with no file is marked with the id of a
                ' message that was never inserted and is not picked up again.
                For Each kvp As KeyValuePair(Of String, oEt) In dets
                    If kvp.Value.attas.Count > 0 Then
                        Dim dv As New Dictionary(Of String, String)
                        dv.Add("TIP", String.Join(", ", dtips(kvp.Key)))
                        dv.Add("LUNA", String.Join(", ", dluns(kvp.Key)))
                        Dim txt As String = ""
                        For Each s In dtips(kvp.Key)
                            ' Each distinct type becomes a list item with its description from
                            ' decl_cdb. A type missing from decl_cdb gets an empty description.
                            txt &= "<li>" & s & " - " & If(decl_cdb.ContainsKey(s), decl_cdb(s), "") & ";</li>" & Environment.NewLine
                        Next
                        dv.Add("DESCRIERE", "<ul>" & Environment.NewLine & txt & "</ul>")

                        dvBaza(kvp.Value.cui).addvars(dv)
                        kvp.Value.tip = dvBaza(kvp.Value.cui).replace(dSub(p1), False)
                        kvp.Value.mesaj = dvBaza(kvp.Value.cui).replace(dMsg(p1), True)
                        myetc.InsertOne(kvp.Value)
                    End If
                    ' The records are linked through email_de_id after the message is inserted.
                    myde.UpdateMany(Builders(Of oDe).Filter.In("_id", dids(kvp.Key)), Builders(Of oDe).Update.Set("email_de_id", kvp.Value._id))
                Next
            End If

            'emailuri somatii
            p1 = "Email somații"
            s1 = "SOMATII"
            bgt.ReportProgress(0, {0, p1})
            ' One message per matching record, with no grouping. Records must have a PDF, no link
            ' yet, tip "SOMATII", stare_tip 20 and a date in the last 30 days before azi1.
            If dSub.ContainsKey(p1) Then
                Dim myets As New List(Of oEt)
                Dim atxt As List(Of oSp) = mysp.Find(Builders(Of oSp).Filter.And(
                                        Builders(Of oSp).Filter.Ne("file_PDF", Object0),
                                        Builders(Of oSp).Filter.Eq("email_sp_id", Object0),
                                        Builders(Of oSp).Filter.Eq("tip", "SOMATII"),
                                        Builders(Of oSp).Filter.Lt("data", azi1),
                                        Builders(Of oSp).Filter.Gte("data", Date.Now.AddDays(-30)),
                                        Builders(Of oSp).Filter.Eq("stare_tip", 20))).ToList
                For Each dosub As oSp In atxt
                    ' Needs the "SOMATII" key in emls and a non-empty trez. Records of companies
                    ' that fail this check stay unlinked, so the "Email spv" section below can
                    ' still take them.
                    If disufDict.ContainsKey(dosub.cui) AndAlso disufDict(dosub.cui).emls.Contains(s1) AndAlso disufDict(dosub.cui).trez <> "" Then
                        emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        If emaila <> "" Then
                            ' A fresh opfvls is built from this single record through addsp. Its
                            ' generated variables fill the template and its generated files are
                            ' copied into GridFS as extra attachments.
                            Dim myvals As New opfvls(Me, disufDict(dosub.cui))
                            myvals.addsp(dosub)
                            myvals.genereaza()
                            dvBaza(dosub.cui).addvars(myvals.vars) 'adaug vbls de situatie
                            Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .tip = dvBaza(dosub.cui).replace(dSub(p1), False), .mesaj = dvBaza(dosub.cui).replace(dMsg(p1), True), .usn = myUsername}

                            For Each s In myvals.fls
                                Using stream As FileStream = New FileStream(s, FileMode.Open, FileAccess.Read) 'using dispose
                                    Dim fid = bucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_plati" & System.IO.Path.GetExtension(s), stream)
                                    stream.Close()
                                    myet.attas.Add(New oAtt() With {._id = fid, .file = System.IO.Path.GetFileName(s)})
                                End Using
                            Next

                            ' The record's own PDF is attached last, by its existing GridFS id, so
                            ' nothing is uploaded again.
                            myet.attas.Add(New oAtt() With {._id = dosub.file_PDF, .file = filepath_sp(dosub, mySet, "-") & ".pdf"})
                            myetc.InsertOne(myet)
                            ' Linking through email_sp_id happens before the "Email spv" query
                            ' runs, so records handled here are not sent a second time by that
                            ' section.
                            mysp.UpdateOne(Builders(Of oSp).Filter.Eq("_id", dosub._id), Builders(Of oSp).Update.Set("email_sp_id", myet._id))
                        End If
                    End If
                Next
            End If

            'emailuri decizii contabilitate
            p1 = "Email decizii accesorii"
            s1 = "Decizii de calcul accesorii"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                Dim myets As New List(Of oEt)
                ' Same rules as the previous section, except that records are chosen by a regular
                ' expression on detalii matching "Decizii de calcul accesorii" instead of by tip.
                Dim atxt As List(Of oSp) = mysp.Find(Builders(Of oSp).Filter.And(
                                        Builders(Of oSp).Filter.Ne("file_PDF", Object0),
                                        Builders(Of oSp).Filter.Eq("email_sp_id", Object0),
                                        Builders(Of oSp).Filter.Regex("detalii", New BsonRegularExpression("Decizii de calcul accesorii")),
                                        Builders(Of oSp).Filter.Lt("data", azi1),
                                        Builders(Of oSp).Filter.Gte("data", Date.Now.AddDays(-30)),
                                        Builders(Of oSp).Filter.Eq("stare_tip", 20))).ToList
                For Each dosub As oSp In atxt
                    ' The emls and emailfi key here is the full text "Decizii de calcul
                    ' accesorii", not a short code.
                    If disufDict.ContainsKey(dosub.cui) AndAlso disufDict(dosub.cui).emls.Contains(s1) AndAlso disufDict(dosub.cui).trez <> "" Then
                        emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        If emaila <> "" Then
                            Dim myvals As New opfvls(Me, disufDict(dosub.cui))
                            myvals.addsp(dosub)
                            myvals.genereaza()
                            dvBaza(dosub.cui).addvars(myvals.vars) 'adaug vbls de situatie
                            Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .tip = dvBaza(dosub.cui).replace(dSub(p1), False), .mesaj = dvBaza(dosub.cui).replace(dMsg(p1), True), .usn = myUsername}

                            For Each s In myvals.fls
                                Using stream As FileStream = New FileStream(s, FileMode.Open, FileAccess.Read) 'using dispose
                                    Dim fid = bucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_plati" & System.IO.Path.GetExtension(s), stream)
                                    stream.Close()
                                    myet.attas.Add(New oAtt() With {._id = fid, .file = System.IO.Path.GetFileName(s)})
                                End Using
                            Next

                            myet.attas.Add(New oAtt() With {._id = dosub.file_PDF, .file = filepath_sp(dosub, mySet, "-") & ".pdf"})
                            myetc.InsertOne(myet)
                            mysp.UpdateOne(Builders(Of oSp).Filter.Eq("_id", dosub._id), Builders(Of oSp).Update.Set("email_sp_id", myet._id))
                        End If
                    End If
                Next
            End If

            'emailuri spv
            p1 = "Email spv"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                Dim dets As New Dictionary(Of String, oEt)
                Dim dtips As New Dictionary(Of String, List(Of String))
                Dim dtxts As New Dictionary(Of String, String)
                Dim dids As New Dictionary(Of String, List(Of ObjectId))

                ' Takes every remaining record of any tip with a PDF and no link. It runs after
                ' the two sections above, so what it sees is only what they did not link.
                Dim ayde As List(Of oSp) = mysp.Find(Builders(Of oSp).Filter.And(
                                        Builders(Of oSp).Filter.Ne("file_PDF", Object0),
                                        Builders(Of oSp).Filter.Eq("email_sp_id", Object0),
                                        Builders(Of oSp).Filter.Lt("data", azi1),
                                        Builders(Of oSp).Filter.Gte("data", Date.Now.AddDays(-30)),
                                        Builders(Of oSp).Filter.Eq("stare_tip", 20))).ToList

                For Each dosub As oSp In ayde
                    ' The record's own tip is the category key, both for emls and for the emailfi
                    ' address lookup.
                    s1 = dosub.tip
                    If disufDict.ContainsKey(dosub.cui) Then

                        ' A record also qualifies when its detalii contain "AMEF" and the
                        ' company's emls has "AMEF". The address is still looked up under the
                        ' record's tip.
                        If disufDict(dosub.cui).emls.Contains(s1) Or (dosub.detalii.Contains("AMEF") AndAlso disufDict(dosub.cui).emls.Contains("AMEF")) Then
                            emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                            If emaila <> "" Then
                                Dim dk As String = dosub.cui & ":" & emaila
                                If mySet.etcumul = 1 Then dk &= ":" & dosub._id.ToString
                                If Not dets.ContainsKey(dk) Then
                                    Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername}
                                    dets.Add(dk, myet)
                                    dids.Add(dk, New List(Of ObjectId))
                                End If
                                If dets(dk).attas.Count < 100 Then
                                    dets(dk).attas.Add(New oAtt With {._id = dosub.file_PDF, .file = filepath_sp(dosub, mySet, "-") & ".pdf"})
                                    If Not dtips.ContainsKey(dk) Then dtips.Add(dk, New List(Of String))
                                    ' dtxts collects one list item per record, duplicates
                                    ' included, with the record's detalii as text. Only the type
                                    ' list is kept without duplicates.
                                    If Not dtxts.ContainsKey(dk) Then dtxts.Add(dk, "")
                                    If Not dtips(dk).Contains(dosub.tip) Then dtips(dk).Add(dosub.tip)
                                    dtxts(dk) &= "<li>" & dosub.detalii & "</li>"
                                    dids(dk).Add(dosub._id)
                                End If
                            End If
                        End If
                    End If
                Next

                ' As in the declarations section, records of a message without attachments are
                ' linked without a message being inserted.
                For Each kvp As KeyValuePair(Of String, oEt) In dets
                    If kvp.Value.attas.Count > 0 Then
                        Dim dv As New Dictionary(Of String, String)
                        dv.Add("TIP", String.Join(", ", dtips(kvp.Key)))
                        dv.Add("DESCRIERE", "<ul>" & dtxts(kvp.Key) & "</ul>")

                        dvBaza(kvp.Value.cui).addvars(dv)
                        kvp.Value.tip = dvBaza(kvp.Value.cui).replace(dSub(p1), False)
                        kvp.Value.mesaj = dvBaza(kvp.Value.cui).replace(dMsg(p1), True)
                        myetc.InsertOne(kvp.Value)
                    End If
                    mysp.UpdateMany(Builders(Of oSp).Filter.In("_id", dids(kvp.Key)), Builders(Of oSp).Update.Set("email_sp_id", kvp.Value._id))
                Next
            End If

            'emailuri transporturi
            p1 = "Email transporturi"
            s1 = "TRANSPORTURI"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                Dim dets As New Dictionary(Of String, oEt)
                Dim dps As New Dictionary(Of String, List(Of String))
                Dim dts As New Dictionary(Of String, List(Of String))
                Dim dids As New Dictionary(Of String, List(Of ObjectId))

                ' Takes records that have an XML file and no link, in stare_tip 20, 21 or 22, with
                ' recip_data in the last 30 days before azi1.
                Dim ayde As List(Of oTr) = mytr.Find(Builders(Of oTr).Filter.And(
                                        Builders(Of oTr).Filter.Ne("file_XML", Object0),
                                        Builders(Of oTr).Filter.Eq("email_tr_id", Object0),
                                        Builders(Of oTr).Filter.Lt("recip_data", azi1),
                                        Builders(Of oTr).Filter.Gte("recip_data", Date.Now.AddDays(-30)),
                                        Builders(Of oTr).Filter.In("stare_tip", {20, 22, 21}))).ToList

                For Each dosub As oTr In ayde
                    If disufDict.ContainsKey(dosub.cui) AndAlso disufDict(dosub.cui).emls.Contains(s1) Then
                        emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        If emaila <> "" Then
                            Dim dk As String = dosub.cui & ":" & emaila
                            If mySet.etcumul = 1 Then dk &= ":" & dosub._id.ToString
                            Dim myfls As String
                            If Not dets.ContainsKey(dk) Then
                                Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername}
                                dets.Add(dk, myet)
                                dids.Add(dk, New List(Of ObjectId))
                            End If
                            ' The display name is built before the cap check; it is used only when
                            ' the record is accepted.
                            myfls = filepath_tr(dosub, mySet, "-") & ".xml"
                            ' Each accepted record adds two attachments after the check, so a
                            ' message at 99 grows to 101.
                            If dets(dk).attas.Count < 100 Then
                                dets(dk).attas.Add(New oAtt() With {._id = dosub.file_XML, .file = myfls})
                                ' Swaps the last three characters for "pdf", so a name ending in
                                ' ".xml" ends in ".pdf" and the PDF pairs with its XML by name.
                                myfls = myfls.Substring(0, myfls.Length - 3) & "pdf"
                                ' exml renders a PDF from the stored XML into its stream ms, which
                                ' is then uploaded under the message id and closed. The PDF is
                                ' generated again for every record on every run.
                                Dim xmlt As New exml(dosub.file_XML, db)
                                xmlt.myTr = dosub
                                xmlt.buildTransportPDF("")
                                Dim fas As New ObjectId

                                fas = bucket.UploadFromStream(dets(dk)._id.ToString & "_transport.pdf", xmlt.ms)
                                xmlt.ms.Close()
                                dets(dk).attas.Add(New oAtt() With {._id = fas, .file = myfls})
                                If Not dps.ContainsKey(dk) Then dps.Add(dk, New List(Of String))
                                If Not dts.ContainsKey(dk) Then dts.Add(dk, New List(Of String))
                                ' Partner and carrier names are collected without duplicates for
                                ' the PARTENER and TRANSPORTATOR variables.
                                If Not dps(dk).Contains(dosub.firma_p) Then dps(dk).Add(dosub.firma_p)
                                If Not dts(dk).Contains(dosub.firma_t) Then dts(dk).Add(dosub.firma_t)
                                dids(dk).Add(dosub._id)
                            End If
                        End If
                    End If
                Next

                For Each kvp As KeyValuePair(Of String, oEt) In dets
                    If kvp.Value.attas.Count > 0 Then
                        Dim dv As New Dictionary(Of String, String)
                        dv.Add("PARTENER", String.Join(", ", dps(kvp.Key)))
                        dv.Add("TRANSPORTATOR", String.Join(", ", dts(kvp.Key)))
                        dvBaza(kvp.Value.cui).addvars(dv)
                        kvp.Value.tip = dvBaza(kvp.Value.cui).replace(dSub(p1), False)
                        kvp.Value.mesaj = dvBaza(kvp.Value.cui).replace(dMsg(p1), True)
                        myetc.InsertOne(kvp.Value)
                    End If
                    ' Records are linked through email_tr_id after the message is inserted.
                    mytr.UpdateMany(Builders(Of oTr).Filter.In("_id", dids(kvp.Key)), Builders(Of oTr).Update.Set("email_tr_id", kvp.Value._id))
                Next
            End If

            'email reamintiri
            p1 = "Email reamintiri"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                ' Takes records with notif set, data_init in the last 30 days, time_start not
                ' later than now and stare_tip 0, 1 or 2. No email_ac_id filter is used, so a
                ' record is chosen again whenever its time_start comes due.
                Dim actxt As List(Of oAc) = myac.Find(Builders(Of oAc).Filter.And(
                                        Builders(Of oAc).Filter.Eq("notif", True),
                                        Builders(Of oAc).Filter.Gte("data_init", Date.Now.AddDays(-30)),
                                        Builders(Of oAc).Filter.Lte("time_start", Date.Now.ToUniversalTime),
                                        Builders(Of oAc).Filter.In("stare_tip", {0, 1, 2}))).ToList
                For Each dosub As oAc In actxt
                    If disufDict.ContainsKey(dosub.cui) Then
                        ' The recipient is the address in res, except for stare_tip 1, where the
                        ' company's default email is used. With an empty result the record is
                        ' skipped and left unchanged.
                        emaila = dosub.res
                        If dosub.stare_tip = 1 Then emaila = disufDict(dosub.cui).email
                        If emaila <> "" Then
                            Dim dbla As New Dictionary(Of String, String)
                            Dim sb1 As String = ""
                            Dim sb2 As String = ""
                            dbla.Add("ACTIVITATE", dosub.activitate)
                            dbla.Add("SOLICITARE", dosub.solicitare)
                            ' The amount is quantity times rate with two decimals in the thread
                            ' culture, followed by the currency. Example: cant 2 and tarif 150
                            ' give 300 with two decimals, then mon.
                            dbla.Add("SUM", (dosub.cant * dosub.tarif).ToString("N2") & " " & dosub.mon)
                            dvBaza(dosub.cui).addvars(dbla) 'adaug vbls de situatie
                            sb1 = dSub(p1)
                            sb2 = dMsg(p1)
                            ' A template in this category whose nume equals the record's
                            ' activitate and whose imp is not set replaces the general one. With
                            ' several matches, the last one enumerated wins.
                            For Each kvp As KeyValuePair(Of String, oHtm) In mySet.htmsg
                                If kvp.Value.cat = p1 AndAlso kvp.Value.imp = False AndAlso kvp.Value.nume = dosub.activitate Then
                                    sb1 = kvp.Value.subject
                                    sb2 = kvp.Value.message
                                End If
                            Next
                            Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername, .tip = dvBaza(dosub.cui).replace(sb1, False), .mesaj = dvBaza(dosub.cui).replace(sb2, True)}
                            myetc.InsertOne(myet)
                            ' Besides linking the message, time_start is moved seven days ahead,
                            ' so the reminder repeats weekly while the record stays in stare_tip 0
                            ' to 2.
                            myac.UpdateOne(Builders(Of oAc).Filter.Eq("_id", dosub._id), Builders(Of oAc).Update.Set("email_ac_id", myet._id).Set("time_start", Date.Now.AddDays(7)))
                        End If
                    End If
                Next
            End If

            'emailuri solicitari noi
            p1 = "Email solicitări"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                ' Takes records with notif set and no link yet, data_final in the last 30 days,
                ' and stare_tip 20, 21 or 22. Each record gets one message.
                Dim actxt As List(Of oAc) = myac.Find(Builders(Of oAc).Filter.And(
                                        Builders(Of oAc).Filter.Eq("notif", True),
                                        Builders(Of oAc).Filter.Eq("email_ac_id", Object0),
                                        Builders(Of oAc).Filter.Gte("data_final", Date.Now.AddDays(-30)),
                                        Builders(Of oAc).Filter.In("stare_tip", {20, 22, 21}))).ToList
                For Each dosub As oAc In actxt
                    If disufDict.ContainsKey(dosub.cui) Then
                        Dim dbla As New Dictionary(Of String, String)
                        Dim sb1 As String = ""
                        Dim sb2 As String = ""
                        dbla.Add("ACTIVITATE", dosub.activitate)
                        dbla.Add("SOLICITARE", dosub.solicitare)
                        dbla.Add("RASPUNS", dosub.raspuns)
                        dbla.Add("SUM", (dosub.cant * dosub.tarif).ToString("N2") & " " & dosub.mon)
                        dvBaza(dosub.cui).addvars(dbla) 'adaug vbls de situatie
                        sb1 = dSub(p1)
                        sb2 = dMsg(p1)
                        For Each kvp As KeyValuePair(Of String, oHtm) In mySet.htmsg
                            If kvp.Value.cat = p1 AndAlso kvp.Value.imp = False AndAlso kvp.Value.nume = dosub.activitate Then
                                sb1 = kvp.Value.subject
                                sb2 = kvp.Value.message
                            End If
                        Next
                        ' The destination is always the company's default email. No emailfi
                        ' override and no empty-address check are applied here.
                        Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = disufDict(dosub.cui).email, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername, .tip = dvBaza(dosub.cui).replace(sb1, False), .mesaj = dvBaza(dosub.cui).replace(sb2, True)}
                        ' The response file, when set, is attached by its GridFS id under the
                        ' fixed name "raspuns.zip".
                        If dosub.file_ras <> My.Forms.Form1.pr.Object0 Then
                            myet.attas.Add(New oAtt With {._id = dosub.file_ras, .file = "raspuns.zip"})
                        End If
                        myetc.InsertOne(myet)
                        myac.UpdateOne(Builders(Of oAc).Filter.Eq("_id", dosub._id), Builders(Of oAc).Update.Set("email_ac_id", myet._id))
                    End If
                Next
            End If

            'emailuri facturi
            p1 = "Email facturi"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                ' Per message key this section keeps the summed amount, the distinct supplier,
                ' buyer and type lists, and the records to link.
                Dim dets As New Dictionary(Of String, oEt)
                Dim dsum As New Dictionary(Of String, Decimal)
                Dim dfur As New Dictionary(Of String, List(Of String))
                Dim dcum As New Dictionary(Of String, List(Of String))
                Dim dtip As New Dictionary(Of String, List(Of String))
                Dim dids As New Dictionary(Of String, List(Of ObjectId))
                ' Takes records that have an XML file and no link, in stare_tip 20 or 21, with
                ' recip_data in the last 30 days before azi1.
                Dim otxt As List(Of oFa) = myfa.Find(Builders(Of oFa).Filter.And(
                                    Builders(Of oFa).Filter.Ne("file_XML", Object0),
                                    Builders(Of oFa).Filter.Eq("email_fa_id", Object0),
                                    Builders(Of oFa).Filter.Lt("recip_data", azi1),
                                    Builders(Of oFa).Filter.Gte("recip_data", Date.Now.AddDays(-30)),
                                    Builders(Of oFa).Filter.In("stare_tip", {20, 21}))).ToList


                For Each dosub As oFa In otxt
                    ' T and P are renamed in memory to "Trimise" and "Primite". The new text
                    ' builds the category key, such as "FACTURI TRIMISE", and is what appears in
                    ' the TIP variable.
                    Select Case dosub.tip
                        Case "T"
                            dosub.tip = "Trimise"
                        Case "P"
                            dosub.tip = "Primite"
                    End Select
                    s1 = "FACTURI " & dosub.tip.ToUpper
                    ' A company qualifies through the category key in emls, or simply by having
                    ' any contract in ctrs.
                    If disufDict.ContainsKey(dosub.cui) AndAlso (disufDict(dosub.cui).emls.Contains(s1) Or disufDict(dosub.cui).ctrs.Count > 0) Then
                        'gasesc contractul daca exista
                        emaila = ""
                        ' When contracts exist, the first one that matches decides the address.
                        ' Without a match the address stays empty and the record is skipped, even
                        ' if emls or emailfi would have given one.
                        If disufDict(dosub.cui).ctrs.Count > 0 Then
                            For Each itctr As oCtr In disufDict(dosub.cui).ctrs
                                ' Empty tip, ctr or ord and a cui_p of 0 act as wildcards.
                                ' Example: a contract with tip "Primite", cui_p 0 and empty ctr
                                ' and ord matches every received invoice of the company.
                                If (itctr.tip = dosub.tip Or itctr.tip = "") AndAlso
                                   (itctr.cui_p = dosub.cui_c Or itctr.cui_p = dosub.cui_f Or itctr.cui_p = 0) AndAlso
                                   (dosub.fact_ctr = itctr.ctr Or itctr.ctr = "") AndAlso
                                   (dosub.fact_ord = itctr.ord Or itctr.ord = "") Then
                                    emaila = itctr.email
                                    Exit For
                                End If
                            Next
                        Else
                            emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        End If

                        If emaila <> "" Then
                            Dim dk As String = dosub.cui & ":" & emaila
                            Dim myfls As String = ""
                            Dim myfla As String = ""
                            If mySet.etcumul = 1 Then dk &= ":" & dosub._id.ToString
                            If Not dets.ContainsKey(dk) Then
                                Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername}
                                dets.Add(dk, myet)
                                dids.Add(dk, New List(Of ObjectId))
                                dsum.Add(dk, 0)
                                dfur.Add(dk, New List(Of String))
                                dcum.Add(dk, New List(Of String))
                                dtip.Add(dk, New List(Of String))
                            End If
                            If dets(dk).attas.Count < 100 Then
                                ' The sum adds fact_sum of every accepted invoice regardless of
                                ' currency.
                                dsum(dk) += dosub.fact_sum
                                If Not dfur(dk).Contains(dosub.firma_f) Then dfur(dk).Add(dosub.firma_f)
                                If Not dcum(dk).Contains(dosub.firma_c) Then dcum(dk).Add(dosub.firma_c)
                                If Not dtip(dk).Contains(dosub.tip) Then dtip(dk).Add(dosub.tip)
                                myfla = filepath_fa(dosub, mySet, "-") & ".pdf"
                                ' A stored ZIP is attached under the invoice's PDF name with its
                                ' extension changed to "zip".
                                If dosub.file_ZIP <> Object0 Then
                                    myfls = myfla.Substring(0, myfla.Length - 3) & "zip"
                                    dets(dk).attas.Add(New oAtt With {._id = dosub.file_ZIP, .file = myfls})
                                End If
                                ' A PDF is rendered from the stored XML for every invoice,
                                ' uploaded under the message id and attached by name.
                                Dim xmlf As New exml(dosub.file_XML, db)
                                xmlf.myFa = dosub
                                xmlf.buildFacturaPDF("")
                                Dim faz As New ObjectId
                                faz = bucket.UploadFromStream(dets(dk)._id.ToString & "_factura.pdf", xmlf.ms)
                                xmlf.ms.Close()
                                dets(dk).attas.Add(New oAtt() With {._id = faz, .file = myfla})
                                dids(dk).Add(dosub._id)
                            End If
                        End If
                    End If
                Next

                For Each kvp As KeyValuePair(Of String, oEt) In dets
                    If kvp.Value.attas.Count > 0 Then
                        Dim dv As New Dictionary(Of String, String)
                        dv.Add("FURNIZOR", String.Join(", ", dfur(kvp.Key)))
                        dv.Add("CUMPARATOR", String.Join(", ", dcum(kvp.Key)))
                        dv.Add("TIP", String.Join(", ", dtip(kvp.Key)))
                        dv.Add("SUM", dsum(kvp.Key).ToString("N2"))
                        dvBaza(kvp.Value.cui).addvars(dv)
                        kvp.Value.tip = dvBaza(kvp.Value.cui).replace(dSub(p1), False)
                        kvp.Value.mesaj = dvBaza(kvp.Value.cui).replace(dMsg(p1), True)
                        myetc.InsertOne(kvp.Value)
                    End If
                    ' Records are linked through email_fa_id. Records of a message without
                    ' attachments are linked too.
                    myfa.UpdateMany(Builders(Of oFa).Filter.In("_id", dids(kvp.Key)), Builders(Of oFa).Update.Set("email_fa_id", kvp.Value._id))
                Next
            End If

            'emailuri facturi erori
            p1 = "Email facturi erori"
            s1 = "FACTURI ERORI"
            bgt.ReportProgress(0, {0, p1})
            If dSub.ContainsKey(p1) Then
                Dim dets As New Dictionary(Of String, oEt)
                Dim dtxts As New Dictionary(Of String, String)
                Dim dids As New Dictionary(Of String, List(Of ObjectId))
                ' Takes error states 12, 14 and 22 through the same email_fa_id link as the
                ' section above, whose states differ, so an invoice is not taken by both.
                Dim otxt As List(Of oFa) = myfa.Find(Builders(Of oFa).Filter.And(
                                    Builders(Of oFa).Filter.Ne("file_XML", Object0),
                                    Builders(Of oFa).Filter.Eq("email_fa_id", Object0),
                                    Builders(Of oFa).Filter.Lt("recip_data", azi1),
                                    Builders(Of oFa).Filter.Lte("recip_data", Date.UtcNow.AddMinutes(-10)),
                                    Builders(Of oFa).Filter.Gte("recip_data", Date.Now.AddDays(-30)),
                                    Builders(Of oFa).Filter.In("stare_tip", {12, 14, 22}))).ToList

                For Each dosub As oFa In otxt
                    If disufDict.ContainsKey(dosub.cui) AndAlso disufDict(dosub.cui).emls.Contains(s1) Then
                        emaila = If(disufDict(dosub.cui).emailfi.ContainsKey(s1), disufDict(dosub.cui).emailfi(s1), disufDict(dosub.cui).email)
                        If emaila <> "" Then
                            Dim dk As String = dosub.cui & ":" & emaila
                            Dim myfla As String = ""
                            If mySet.etcumul = 1 Then dk &= ":" & dosub._id.ToString
                            If Not dets.ContainsKey(dk) Then
                                Dim myet = New oEt() With {._id = ObjectId.GenerateNewId, .dest = emaila, .firma = disufDict(dosub.cui).firma, .cui = dosub.cui, .usn = myUsername}
                                dets.Add(dk, myet)
                                dids.Add(dk, New List(Of ObjectId))
                                dtxts.Add(dk, "")
                            End If
                            If dets(dk).attas.Count < 100 Then
                                ' Each invoice adds a table row with supplier, buyer, number,
                                ' date, amount in ro-RO format and its state text.
                                dtxts(dk) &= "<tr style=""border-bottom:1px solid lightgray;""><td>" &
                                                dosub.firma_f & "</td><td>" &
                                                dosub.firma_c & "</td><td>" &
                                                dosub.fact_id & "</td><td>" &
                                                dosub.fact_data.toRomanianTime.ToString("dd.MM.yyyy") & "</td><td>" &
                                                dosub.fact_sum.ToString("#,##0.00", cul) & " " & dosub.fact_mon & "</td><td>" &
                                                dosub.stare_text & "</td></tr>"
                                myfla = filepath_fa(dosub, mySet, "-") & ".pdf"
                                Dim xmlf As New exml(dosub.file_XML, db)
                                xmlf.myFa = dosub
                                xmlf.buildFacturaPDF("")
                                Dim faz As New ObjectId
                                faz = bucket.UploadFromStream(dets(dk)._id.ToString & "_factura.pdf", xmlf.ms)
                                xmlf.ms.Close()
                                dets(dk).attas.Add(New oAtt() With {._id = faz, .file = myfla})
                                dids(dk).Add(dosub._id)
                            End If
                        End If
                    End If
                Next

                For Each kvp As KeyValuePair(Of String, oEt) In dets
                    If kvp.Value.attas.Count > 0 Then
                        ' The rows are wrapped in a table with a header. The full table becomes
                        ' the DESCRIERE variable of the template.
                        Dim sbd As String = "<table style=""border-collapse:collapse;width:96%;font-size:1em;"" " & "cellpadding=""5""><thead style=""text-align:left;background:#EEE;" & "border-bottom:1px solid black;""><tr><th>Furnizor</th><th>Cumpărător</th>" & "<th>Nr.Fact</th><th>Data.Fact</th><th>Sumă</th><th>Stare</th></tr></thead><tbody>" & dtxts(kvp.Key) & "</tbody></table>"
                        Dim dv As New Dictionary(Of String, String) From {{"DESCRIERE", sbd}}
                        dvBaza(kvp.Value.cui).addvars(dv)
                        kvp.Value.tip = dvBaza(kvp.Value.cui).replace(dSub(p1), False)
                        kvp.Value.mesaj = dvBaza(kvp.Value.cui).replace(dMsg(p1), True)
                        myetc.InsertOne(kvp.Value)
                    End If
                    myfa.UpdateMany(Builders(Of oFa).Filter.In("_id", dids(kvp.Key)), Builders(Of oFa).Update.Set("email_fa_id", kvp.Value._id))
                Next
            End If
        End If

        'IMAP
        bgt.ReportProgress(0, {0, "Email IMAP"})

        ' Holds only the latest error of the IMAP part. Any later failure overwrites it, and it is
        ' written to "up" at the end.
        Dim sterr As String = ""

        ' Only users with both an IMAP host and a mailbox address are polled.
        For Each kvp As KeyValuePair(Of String, oUser) In mySet.users
            If kvp.Value.imap <> "" AndAlso kvp.Value.email <> "" Then
                ' The client is kept on the user object, so an authenticated connection is reused
                ' by later calls as long as that object lives, and connect and login happen only
                ' when needed.
                If IsNothing(kvp.Value.imapclient) Then kvp.Value.imapclient = New MailKit.Net.Imap.ImapClient()
                If Not kvp.Value.imapclient.IsAuthenticated Then
                    Try
                        ' SecureSocketOptions.Auto lets MailKit choose SSL or STARTTLS from the
                        ' port and what the server offers.
                        If Not kvp.Value.imapclient.IsConnected Then kvp.Value.imapclient.Connect(kvp.Value.imap, CInt(kvp.Value.imapport), SecureSocketOptions.Auto)
                        Dim uses As String = kvp.Value.email
                        ' The login name is emailuser when set, otherwise the mailbox address.
                        If kvp.Value.emailuser <> "" Then uses = kvp.Value.emailuser
                        kvp.Value.imapclient.Authenticate(uses, kvp.Value.emailpass)
                    Catch ex As Exception
                        ' A failed connect or login is only recorded. The authentication test
                        ' below then skips this user, and the loop goes on with the next one.
                        sterr = "(" & kvp.Value.imap & ":" & kvp.Value.imapport & ") " & ex.Message
                    End Try
                End If
                If kvp.Value.imapclient.IsAuthenticated Then
                    Dim myem As IMongoCollection(Of oEm) = db.GetCollection(Of oEm)("em")
                    Dim mar As New List(Of oEm)
                    Try
                        ' Closing and reopening the Inbox read-only gives a fresh view of the
                        ' folder on every run and leaves the messages' flags unchanged.
                        If kvp.Value.imapclient.Inbox.IsOpen Then kvp.Value.imapclient.Inbox.Close(False)
                        kvp.Value.imapclient.Inbox.Open(MailKit.FolderAccess.ReadOnly)
                        ' SentSince matches on the message's Date header, so only mail dated in
                        ' the last 30 days is considered.
                        Dim uid As IList(Of MailKit.UniqueId) = kvp.Value.imapclient.Inbox.Search(MailKit.Search.SearchQuery.SentSince(Date.Now.AddDays(-30)))
                        Dim uir As New List(Of Integer)
                        ' Messages already logged in "em" for this mailbox are removed from the
                        ' search result. The log query reaches back 31 days, one day more than the
                        ' search, so messages near the boundary are still recognised.
                        Dim lmi As List(Of oEm) = myem.Find(Builders(Of oEm).Filter.And(
                            Builders(Of oEm).Filter.Eq("dest", kvp.Value.email),
                            Builders(Of oEm).Filter.Gte("data", Date.Now.AddDays(-31).ToUniversalTime))).ToList
                        For Each oz As oEm In lmi
                            Dim mkvu As New MailKit.UniqueId(CUInt(oz.uid))
                            If uid.Contains(mkvu) Then uid.Remove(mkvu)
                        Next
                        If uid.Count > 0 Then
                            ' Only the envelope and the body structure are fetched. Attachment
                            ' content is downloaded later, part by part, only for the accepted
                            ' types.
                            Dim uil As IList(Of MailKit.IMessageSummary) = kvp.Value.imapclient.Inbox.Fetch(uid, MailKit.MessageSummaryItems.Envelope Or MailKit.MessageSummaryItems.BodyStructure)
                            For Each msm As MailKit.IMessageSummary In uil
                                ' The UID's text form is its number. It is stored as uid on every
                                ' log row and is used for the comparison above on later runs.
                                Dim iduid As Integer = Integer.Parse(msm.UniqueId.ToString)
                                Dim mydata As Date = Nothing
                                Dim myexpe As String = ""
                                Dim mydirs As New List(Of String)
                                Dim myerr As String = ""
                                Dim myrep As String = ""
                                Dim mybun As Boolean = False
                                Dim myind As Integer = 0

                                Dim iddir As ObjectId = ObjectId.GenerateNewId
                                ' Each message gets its own new temporary folder under AppData, so
                                ' files from different messages never mix.
                                Dim dest As String = AppData & "temp\" & iddir.ToString & "\"
                                'Envelope
                                If Not IsNothing(msm.Envelope.Date) Then
                                    ' Messages without a Date in their envelope are neither
                                    ' processed nor logged, so they are fetched again on every
                                    ' run. DateTimeOffset.DateTime keeps the clock time of the
                                    ' sender's offset without converting it.
                                    mydata = msm.Envelope.Date.Value.DateTime
                                    ' When the From header holds several mailboxes, the last one
                                    ' is kept. It is lowercased so the later comparisons ignore
                                    ' case.
                                    For Each mbx As MimeKit.MailboxAddress In msm.Envelope.From.Mailboxes
                                        myexpe = mbx.Address.ToLower
                                    Next
                                    Try
                                        ' Attachments without a file name are skipped.
                                        For Each smt As BodyPartBasic In msm.Attachments
                                            If Not IsNothing(smt.FileName) Then
                                                'extragere
                                                Dim f1 As String = smt.FileName
                                                ' Every character that Windows does not allow in a
                                                ' file name is replaced with "_".
                                                For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
                                                    f1 = f1.Replace(c, "_")
                                                Next
                                                Dim ext As String = System.IO.Path.GetExtension(f1).ToLower
                                                ' Only XML, PDF, RAR, ZIP and 7z files and any
                                                ' extension starting with ".p7" are downloaded.
                                                ' Everything else is ignored without an error.
                                                If ext = ".xml" Or ext = ".pdf" Or ext = ".rar" Or ext = ".zip" Or ext = ".7z" Or ext.StartsWith(".p7") Then
                                                    Dim att As MimeKit.MimePart = kvp.Value.imapclient.Inbox.GetBodyPart(msm.UniqueId, smt)
                                                    If Not IsNothing(att.Content) Then
                                                        ' myind counts only attachments that had content. It
                                                        ' decides later between processing and the "Fără
                                                        ' atașamente" error.
                                                        myind += 1
                                                        If Not Directory.Exists(dest) Then Directory.CreateDirectory(dest)
                                                        Dim cfis As String = str_maxpath(dest & f1)
                                                        Dim fs As FileStream = File.Create(cfis)
                                                        ' DecodeTo writes the decoded bytes, such as base64
                                                        ' already undone, into the new file.
                                                        att.Content.DecodeTo(fs)
                                                        fs.Close()

                                                        ' Archives are unpacked into their own subfolder,
                                                        ' and only entries with a .p7 type are extracted.
                                                        ' Other entries are ignored.
                                                        If ext = ".rar" Or ext = ".zip" Or ext = ".7z" Then
                                                            ' gr starts as an error text. It is cleared only
                                                            ' when at least one entry is extracted, so an
                                                            ' archive without any such entry is reported with
                                                            ' this text.
                                                            Dim gr As String = "Arhivă fără P7*"
                                                            Try
                                                                Dim fold As String = dest & "\" & ObjectId.GenerateNewId.ToString
                                                                ' ReaderFactory detects the archive format from the
                                                                ' stream. Because LeaveStreamOpen is False, the file
                                                                ' is closed with the reader, which allows it to be
                                                                ' deleted below.
                                                                Using reader As IReader = ReaderFactory.Open(File.OpenRead(cfis), New ReaderOptions With {.LeaveStreamOpen = False})
                                                                    Do While reader.MoveToNextEntry()
                                                                        If Not reader.Entry.IsDirectory Then
                                                                            Dim rfl As String = reader.Entry.Key
                                                                            ' The last four characters must begin with ".p7".
                                                                            ' Example: "a.p7s" ends in ".p7s" and is taken,
                                                                            ' "a.p7m" too, while "x.p7" has no character before
                                                                            ' the dot in that span and is skipped.
                                                                            If rfl.Length > 4 AndAlso rfl.Substring(rfl.Length - 4).ToLower.StartsWith(".p7") Then
                                                                                ' The entry path is combined with the subfolder and
                                                                                ' normalised, and the result must begin with the
                                                                                ' subfolder path plus a separator. An entry such as
                                                                                ' "..\x.p7s", which resolves outside the subfolder,
                                                                                ' is skipped.
                                                                                Dim fn As String = str_maxpath(System.IO.Path.GetFullPath(System.IO.Path.Combine(fold, rfl)))
                                                                                Dim foldfull As String = System.IO.Path.GetFullPath(fold).TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
                                                                                If fn.StartsWith(foldfull, StringComparison.OrdinalIgnoreCase) Then
                                                                                    gr = ""
                                                                                    Dim fd As String = System.IO.Path.GetDirectoryName(fn)
                                                                                    If Not Directory.Exists(fd) Then Directory.CreateDirectory(fd)
                                                                                    Dim str1 As EntryStream = reader.OpenEntryStream
                                                                                    fs = File.Create(fn)
                                                                                    str1.CopyTo(fs)
                                                                                    fs.Close()
                                                                                    str1.Close()
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Loop
                                                                End Using
                                                                ' The archive file is removed only after a
                                                                ' successful read. A failed archive stays in the
                                                                ' folder, and its error is recorded in gr.
                                                                File.Delete(cfis)
                                                            Catch ex As Exception
                                                                gr = "Dezarhivarea a eșuat (" & smt.FileName & "): " & ex.Message
                                                            End Try
                                                            If gr <> "" Then
                                                                ' A later attachment of the same message can
                                                                ' overwrite myerr, so only the last archive or
                                                                ' content error is logged.
                                                                myerr = gr
                                                            End If
                                                        End If
                                                    Else
                                                        myerr = "Atașament vid (" & smt.FileName & ")"
                                                    End If
                                                End If
                                            End If
                                        Next
                                        'procesare
                                        If myind > 0 Then
                                            'existenta directoarelor
                                            If Directory.Exists(dest) Then
                                                ' Every folder holding files becomes one processing
                                                ' unit: the message folder itself and each archive
                                                ' subfolder at any depth.
                                                If New IO.DirectoryInfo(dest).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly).Length > 0 Then
                                                    mydirs.Add(dest)
                                                End If
                                                For Each dir As DirectoryInfo In New IO.DirectoryInfo(dest).GetDirectories("*", IO.SearchOption.AllDirectories)
                                                    If dir.GetFiles("*.*", IO.SearchOption.TopDirectoryOnly).Length > 0 Then
                                                        mydirs.Add(dir.FullName)
                                                    End If
                                                Next
                                            End If

                                            For Each fold As String In mydirs
                                                If Directory.Exists(fold) Then
                                                    Dim lfid As String = ""
                                                    ' iars is the state code written to the log row. It
                                                    ' starts at 20 and is lowered or raised only when a
                                                    ' check fails.
                                                    Dim iars As Integer = 20
                                                    Dim firma As String = ""
                                                    Dim extragere As String = ""
                                                    Dim ind As Long = 0
                                                    Dim att As String = ""
                                                    Dim emrow As New oEm
                                                    ' One ZIP per folder collects the accepted .p7
                                                    ' files. It is stored only when the whole folder
                                                    ' passes without any other result.
                                                    Dim zipStream As ZipArchive = ZipArchive.Create
                                                    For Each fs As IO.FileInfo In New IO.DirectoryInfo(fold).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                                                        Dim ext As String = System.IO.Path.GetExtension(fs.Name).ToLower
                                                        Dim xml As String = ""
                                                        Dim xmld As New XmlDocument
                                                        Dim de As oDe = Nothing
                                                        Dim fa As oFa = Nothing
                                                        Dim tr As oTr = Nothing
                                                        ' extragere holds the name of the file being
                                                        ' processed. After the loop it holds the last file's
                                                        ' name, which names the stored ZIP.
                                                        extragere = System.IO.Path.GetFileNameWithoutExtension(fs.Name)
                                                        If ext.StartsWith(".p7") Then
                                                            Try
                                                                Dim enc1 As Byte() = File.ReadAllBytes(fs.FullName)
                                                                xml = extract_xmlpkcs(enc1)
                                                                ' The extract helpers return text starting with "!"
                                                                ' when they fail. That text stays in xml and sends
                                                                ' the file to the unknown-attachment branch, while a
                                                                ' success is parsed and xml is cleared.
                                                                If Not xml.StartsWith("!") Then
                                                                    xmld.LoadXml(xml)
                                                                    xml = ""
                                                                End If
                                                            Catch ex As Exception
                                                                xml = ex.Message
                                                            End Try
                                                        ElseIf ext = ".pdf" Then
                                                            Try
                                                                Dim pdfReader As New PdfReader(fs.FullName)
                                                                xml = extract_xml(pdfReader)
                                                                pdfReader.Close()
                                                                If Not xml.StartsWith("!") Then
                                                                    xmld.LoadXml(xml)
                                                                    xml = ""
                                                                End If
                                                            Catch ex As Exception
                                                                xml = ex.Message
                                                            End Try
                                                        ElseIf ext = ".xml" Then
                                                            Try
                                                                Using xs As MemoryStream = New MemoryStream(File.ReadAllBytes(fs.FullName)) 'using dispose
                                                                    ' For XML files the document comes straight from
                                                                    ' loadxmlfromstream. Only an exception leaves text
                                                                    ' in xml.
                                                                    xmld = loadxmlfromstream(xs, Nothing, Nothing, Nothing)
                                                                End Using
                                                            Catch ex As Exception
                                                                xml = ex.Message
                                                            End Try
                                                        End If
                                                        If xml = "" Then
                                                            Try
                                                                de = New oDe
                                                                ' Every readable file is first analysed as a
                                                                ' declaration into a new oDe. For XML files its
                                                                ' stare_text then decides whether the file is
                                                                ' re-read as a "»Factură" or a "»Transport".
                                                                analyse_xml(xmld, de)
                                                                If ext = ".xml" Then
                                                                    If de.stare_text = "»Factură" Then
                                                                        fa = New oFa
                                                                        lfid = analyse_faxml(xmld, fa)
                                                                        ind = fa.cui
                                                                        firma = "Factura " & fa.fact_id & " / " & fa.fact_data.toRomanianTime.ToString("dd.MM.yyyy")
                                                                    ElseIf de.stare_text = "»Transport" Then 'transport xml
                                                                        tr = New oTr
                                                                        lfid = analyse_trxml(xmld, tr)
                                                                        ind = tr.cui
                                                                        firma = "Transport " & tr.tr_ref & " / " & tr.tr_data.toRomanianTime.ToString("dd.MM.yyyy")
                                                                    End If
                                                                End If
                                                                If IsNothing(fa) AndAlso IsNothing(tr) Then
                                                                    ' An A4200 declaration takes its company from
                                                                    ' de.cui. Its amef value counts as a duplicate when
                                                                    ' any "de" record already has it, which sets "Există
                                                                    ' deja" and state 13.
                                                                    If de.tip = "A4200" Then
                                                                        ind = de.cui
                                                                        firma = de.amef
                                                                        If myde.CountDocuments(Builders(Of oDe).Filter.Eq("amef", firma)) > 0 Then
                                                                            lfid = "Există deja"
                                                                            iars = 13
                                                                        End If
                                                                    ElseIf ext = ".pdf" Then
                                                                        lfid = "PDF necunoscut (" & fs.Name & ")"
                                                                        iars = 21
                                                                    ElseIf ext = ".xml" Then
                                                                        lfid = "XML necunoscut (" & fs.Name & ")"
                                                                        iars = 21
                                                                    End If
                                                                End If
                                                                ' lfid is declared per folder, not per file, and
                                                                ' must be empty here or hold "Există deja". A
                                                                ' company is checked only when one was found (ind
                                                                ' above 0).
                                                                If (lfid = "" Or lfid = "Există deja") AndAlso ind > 0 Then
                                                                    Dim sfir As oCf = mycf.Find(Builders(Of oCf).Filter.Eq("_id", ind)).FirstOrDefault
                                                                    If Not IsNothing(sfir) Then
                                                                        att = sfir.firma
                                                                        ' Unless anyeamef is set, the sender must equal one
                                                                        ' entry of the company's comma-split email list, or
                                                                        ' the polled mailbox itself. The parts are not
                                                                        ' trimmed, so an entry written after ", " keeps its
                                                                        ' leading space and does not match.
                                                                        If Not mySet.anyeamef And Array.IndexOf(sfir.email.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries), myexpe) = -1 And Not kvp.Value.email = myexpe Then
                                                                            lfid = "Expeditor neautorizat"
                                                                            iars = 12
                                                                        End If
                                                                    Else
                                                                        lfid = "Firmă neautorizată"
                                                                        iars = 22
                                                                    End If
                                                                End If
                                                            Catch ex As Exception
                                                                lfid = "Analiza a eșuat (" & fs.Name & "): " & ex.Message
                                                                iars = 13
                                                            End Try
                                                        Else 'atasamente necunoscute
                                                            If ext = ".pdf" Then
                                                                lfid = fs.Name & " " & xml
                                                                iars = 21
                                                            Else
                                                                lfid = "Analiza a eșuat (" & fs.Name & "): " & xml
                                                                iars = 13
                                                            End If
                                                        End If
                                                        ' A log row is built for every file, but only the
                                                        ' row of the file that ends the loop, or the last
                                                        ' one, is added below.
                                                        emrow = New oEm() With {._id = ObjectId.GenerateNewId, .uid = iduid, .data = mydata, .expe = myexpe, .dest = kvp.Value.email, .cui = ind, .firma = att, .amef = firma, .stare_text = "Preluat", .stare_tip = iars, .usn = kvp.Key}
                                                        ' Any non-empty lfid, error or earlier success
                                                        ' alike, stops processing the rest of this folder.
                                                        If lfid <> "" Then
                                                            Exit For
                                                        Else 'succes
                                                            ' An accepted .p7 file only goes into the folder
                                                            ' ZIP. It is stored after the loop if nothing else
                                                            ' in the folder set lfid.
                                                            If ext.StartsWith(".p7") Then
                                                                Dim ms As New MemoryStream(File.ReadAllBytes(fs.FullName))
                                                                zipStream.AddEntry(fs.Name, ms)
                                                            ElseIf ext = ".pdf" Or ext = ".xml" Then
                                                                lfid = "Preluat"
                                                                Using ms As New MemoryStream(File.ReadAllBytes(fs.FullName))
                                                                    ms.Position = 0
                                                                    If ext = ".pdf" Then
                                                                        ' An accepted PDF becomes a "de" record pointing to
                                                                        ' the uploaded PDF. Its time_stop is one hour ahead,
                                                                        ' and processing of the folder ends there.
                                                                        With de
                                                                            ._id = ObjectId.GenerateNewId
                                                                            .filename = extragere
                                                                            .amef = firma
                                                                            .stare_text = "Așteaptă analiza declarației AMEF"
                                                                            .time_stop = Date.Now.AddHours(1)
                                                                            .usn = kvp.Key
                                                                            .file_PDF = bucket.UploadFromStream(._id.ToString & "_decl.pdf", ms)
                                                                        End With
                                                                        myde.InsertOne(de)
                                                                        myrep &= Environment.NewLine & att & " (" & ind & ") - " & firma & " - " & lfid
                                                                        mar.Add(emrow)
                                                                        Exit For
                                                                    ElseIf Not IsNothing(fa) Then
                                                                        With fa
                                                                            ' u2access returns an empty text when the user may
                                                                            ' handle invoices for this company. Otherwise its
                                                                            ' text becomes the state text with stare_tip 10.
                                                                            ' With access, noeaprob chooses between state 2 and
                                                                            ' state 1.
                                                                            Dim uns As String = u2access(kvp.Key, .cui, "Facturi", True)
                                                                            ._id = ObjectId.GenerateNewId
                                                                            .filename = extragere
                                                                            .firma = att
                                                                            .time_stop = Date.Now.AddHours(1)
                                                                            .usn = kvp.Key
                                                                            .file_XML = bucket.UploadFromStream(._id.ToString & "_fact.xml", ms)
                                                                            ' gethash works on the same stream after the upload
                                                                            ' has read it. The result is stored as file_hash.
                                                                            .file_hash = gethash(ms)
                                                                            If uns = "" Then
                                                                                If mySet.noeaprob Then
                                                                                    .stare_tip = 2
                                                                                    .stare_text = "Așteaptă verificarea"
                                                                                Else
                                                                                    .stare_tip = 1
                                                                                    .stare_text = "Aprobă?"
                                                                                End If
                                                                            Else
                                                                                .stare_tip = 10
                                                                                .stare_text = uns
                                                                            End If
                                                                        End With
                                                                        ' The stream is passed to loadxmlfromstream together
                                                                        ' with the new record before the record is inserted.
                                                                        xmld = loadxmlfromstream(ms, Nothing, fa, Nothing)
                                                                        myfa.InsertOne(fa)
                                                                    ElseIf Not IsNothing(tr) Then
                                                                        With tr
                                                                            Dim uns As String = u2access(kvp.Key, .cui, "Transporturi", True)
                                                                            ._id = ObjectId.GenerateNewId
                                                                            .filename = extragere
                                                                            .firma = att
                                                                            ' Transport records get a time_stop 30 days ahead,
                                                                            ' while invoices and declarations get one hour.
                                                                            .time_stop = Date.Now.AddDays(30)
                                                                            .usn = kvp.Key
                                                                            .file_XML = bucket.UploadFromStream(._id.ToString & "_tran.xml", ms)
                                                                            .file_hash = gethash(ms)
                                                                            If uns = "" Then
                                                                                If mySet.noeaprob Then
                                                                                    .stare_tip = 2
                                                                                    .stare_text = "Așteaptă verificarea"
                                                                                Else
                                                                                    .stare_tip = 1
                                                                                    .stare_text = "Aprobă?"
                                                                                End If
                                                                            Else
                                                                                .stare_tip = 10
                                                                                .stare_text = uns
                                                                            End If
                                                                        End With
                                                                        xmld = loadxmlfromstream(ms, Nothing, Nothing, tr)
                                                                        mytr.InsertOne(tr)
                                                                    End If
                                                                    ms.Close()
                                                                End Using
                                                                myrep &= Environment.NewLine & att & " (" & ind & ") - " & firma & " - " & lfid
                                                                mar.Add(emrow)
                                                            End If
                                                        End If
                                                    Next
                                                    ' An empty lfid means every file of the folder was
                                                    ' an accepted .p7. Together they become one "de"
                                                    ' record holding the ZIP.
                                                    If lfid = "" Then
                                                        lfid = "Preluat"
                                                        Using ms As New MemoryStream
                                                            zipStream.SaveTo(ms)
                                                            ms.Position = 0
                                                            Dim dz As New oDe
                                                            With dz
                                                                ._id = ObjectId.GenerateNewId
                                                                .filename = extragere
                                                                .amef = firma
                                                                .stare_text = "Așteaptă analiza export AMEF"
                                                                .time_stop = Date.Now.AddHours(1)
                                                                .usn = kvp.Key
                                                                .file_ZIP = bucket.UploadFromStream(._id.ToString & "_decl.zip", ms) 'redenumire cu timestamp. o aceeasi declaratie poate fi trimisa de mai multe ori
                                                            End With
                                                            myde.InsertOne(dz)
                                                            ms.Close()
                                                        End Using
                                                        myrep &= Environment.NewLine & att & " (" & ind & ") - " & firma & " - " & lfid
                                                        mar.Add(emrow)
                                                    End If
                                                    ' Every outcome other than "Preluat" is logged with
                                                    ' its text and state code. A ZIP stored just above
                                                    ' counts as "Preluat" and is not logged twice.
                                                    If lfid <> "Preluat" Then
                                                        emrow.stare_text = lfid
                                                        emrow.stare_tip = iars
                                                        mar.Add(emrow)
                                                    End If
                                                    zipStream.Dispose()
                                                    ' mybun becomes true once any folder of the message
                                                    ' identified a company. The confirmation below
                                                    ' requires it.
                                                    If ind > 0 Then mybun = True
                                                End If
                                            Next
                                        Else
                                            ' A message whose accepted attachments all lacked
                                            ' content, or that had none of the accepted types, is
                                            ' logged with this error.
                                            myerr = "Fără atașamente"
                                        End If
                                    Catch ex As Exception
                                        ' Any failure while handling this message becomes its
                                        ' single error row. The other messages of the inbox still
                                        ' go on.
                                        myerr = ex.Message
                                    End Try

                                    If myerr <> "" Then
                                        ' Error rows use state 21. Because they are logged with
                                        ' the UID, a failed message is not fetched again.
                                        Dim emrow As New oEm() With {._id = ObjectId.GenerateNewId, .uid = iduid, .data = mydata, .expe = myexpe, .dest = kvp.Value.email, .stare_text = myerr, .stare_tip = 21, .usn = kvp.Key}
                                        mar.Add(emrow)
                                    ElseIf mySet.replamef AndAlso myrep <> "" AndAlso myexpe <> "" Then
                                        If mybun Then
                                            Dim etconf = New oEt() With {._id = ObjectId.GenerateNewId, .data = mydata, .dest = myexpe, .tip = "Fișiere primite", .mesaj = "Bună ziua," & Environment.NewLine & "Am primit următoarele fișiere:" & myrep, .usn = kvp.Key}
                                            myetc.InsertOne(etconf)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure outside the per-message handling, such as in search or fetch,
                        ' stops this mailbox. The rows gathered so far are still inserted below.
                        sterr = ex.Message
                    End Try
                    If mar.Count > 0 Then
                        ' The rows are inserted in reverse order of processing, last handled
                        ' first.
                        mar.Reverse()
                        myem.InsertMany(mar)
                    End If
                End If
            End If
        Next

        Dim myup As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        ' UpdateOne does not upsert by default, so only an existing "em" document in "up" gets the
        ' run time and the last IMAP error. An empty text there means no IMAP error was recorded.
        myup.UpdateOne(Builders(Of oUp).Filter.Eq("_id", "em"), Builders(Of oUp).Update.Set("data", Date.Now).Set("stare_text", sterr))

    End Sub

End Class
