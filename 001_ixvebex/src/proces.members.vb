Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.Xml
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class proces

#Region "tipuri OPFV si expresii PDF"
    ''' <summary>
    ''' The declarations whose payment obligations analyse_xml reads into plati and opfvls turns
    ''' into payment orders. In the vector their obligations are defined directly (category 2), so
    ''' they are refused as declaration entries (Dialog7.Load, Dialog7.Vector) and get no outside-vector
    ''' declaration row (Dialog13.VectorReport).
    ''' </summary>
    Public opfv_tipuri As String() = {"D100", "D101", "D101G", "D108", "D112", "D114", "D212", "D300", "D301", "D307", "D311", "D398", "D710"}

    ''' <summary>
    ''' The text of an ANAF receipt (recipisa), read by proces.AnalyseDeclaration when the text holds "Index " and
    ''' "i depus ". Groups: 1 upload index, 2 date dd.MM.yyyy, 3 form code, 4 "declaratie unica"
    ''' when the form is named so (it becomes D212), 5 "rectificativ" for a correcting filing,
    ''' 6 month or quarter (Q1-Q4), empty for an annual period, 7 year, 8 CUI/CIF.
    ''' </summary>
    Public reo_recip As New Regex("Index\D{0,40}?(\d+).*?(\d{2}\.\d{2}\.\d{4}).*?i depus\s+(?:\S+\s+)??([A-Z][A-Z0-9]*)\b(?:[^\r\n]*?(declaratie unica))?(?:.{0,300}?(rectificativ))?.*?(?i:perioad\w*|luna|anul)\D{0,30}?(?:(Q[1-4]|\d{1,2})\s*[/.\-]\s*)?(\d{4}).*?(?i:CUI|CIF|cod(?:ul)? (?:de identificare )?fiscal)\D{0,20}?(\d{2,13})", RegexOptions.Singleline)

    ''' <summary>
    ''' An amount in the text of a document to sign; group 2 is the amount with its thousand and
    ''' decimal separators ("1.234,56", "1,234.56", "1 234,56"), group 1 what stands before it.
    ''' The callers pick the amount by its order among all matches (oAcs.sumcrt).
    ''' </summary>
    Public reo_accsum As New Regex("(^|[^\d.,])(\d{1,3}(?:[. ]\d{3})*,\d{2}|\d{1,3}(?:[, ]\d{3})*\.\d{2}|\d+[.,]\d{2})(?!\d|[.,]\d)", RegexOptions.Multiline)

    ''' <summary>
    ''' A fiscal code in one positioned piece of text; group 1 holds only its digits (2 to 10, or
    ''' 13 for a CNP), an "RO" before it is left out; digits joined to other digits by "." or ","
    ''' (an amount such as 1,469.13, a date) are no code. The callers keep the matches verif_cif
    ''' accepts.
    ''' </summary>
    Public reo_acccif As New Regex("(?:RO\s?)?(?<!\d|\d[.,])(\d{13}|\d{2,10})(?!\d|[.,]\d)")
#End Region

#Region "verificare TVA D390/D394"
    ''' <summary>
    ''' Checks the partners of a D394 in the ANAF VAT registry (get_tva) and the partners of a D390
    ''' in VIES, at the last day of the declared month, writes the PDF report to dest and returns
    ''' "" when no partner has a problem, otherwise the text of the problems or of the error.
    ''' </summary>
    Public Function vtva_xml(xmld As XmlDocument, myDe As oDe, dest As String) As String
        ' The period comes from the root attributes an and luna, and every check is made at the
        ' last day of that month, so an=2024, luna=2 gives ziua 2024-02-29 (DaysInMonth handles
        ' the leap year), sdata "2024-02-29" and luna "2024.02" for the titles.
        Dim rt As XmlElement = xmld.DocumentElement
        Dim an As Integer = Integer.Parse(rt.Attributes("an").Value)
        Dim lu As Integer = Integer.Parse(rt.Attributes("luna").Value)
        Dim ziua As New Date(an, lu, Date.DaysInMonth(an, lu))
        Dim sdata As String = ziua.ToString("yyyy-MM-dd")
        Dim luna As String = an & "." & lu.ToString("00")
        ' The amounts in the declaration XML use "." as decimal separator, so they are parsed with
        ' the invariant culture whatever the culture of the PC.
        Dim ci As CultureInfo = CultureInfo.InvariantCulture

        ' Lines are merged per partner, operation type, rate and partner type; baza_f and baza_p
        ' receive the summed base and VAT at the end.
        Dim rows As New SortedDictionary(Of String, oVtva)
        ' sume holds {base, VAT} per row key; tipp holds the declared partner type for a D394 row
        ' and the country for a D390 row, and is read back only in the D394 branch.
        Dim sume As New Dictionary(Of String, Decimal())
        Dim tipp As New Dictionary(Of String, String)
        ' Registry answer per partner code: status text and the problems found.
        Dim stare As New Dictionary(Of String, String)
        Dim probl As New Dictionary(Of String, String)
        ' Once err is set, no more registry batches or VIES requests are made; the error is
        ' printed under the table and returned instead of the summary of problems.
        Dim err As String = ""

        ' Any declaration type other than D394 takes the D390 branch.
        If myDe.tip = "D394" Then
            Dim cuis As New List(Of String)
            For Each op As XmlNode In xmld.GetElementsByTagName("op1")
                ' A missing attribute reads as "", so an op1 without it still forms a row instead
                ' of failing.
                Dim tp As String = If(IsNothing(op.Attributes("tip_partener")), "", op.Attributes("tip_partener").Value)
                Dim cui As String = If(IsNothing(op.Attributes("cuiP")), "", op.Attributes("cuiP").Value.Trim)
                Dim tip As String = If(IsNothing(op.Attributes("tip")), "", op.Attributes("tip").Value)
                Dim cota As String = If(IsNothing(op.Attributes("cota")), "", op.Attributes("cota").Value)
                ' Key example: code 12345678, operation L, rate 19, partner type 1 gives
                ' "12345678|L|19|1"; the same partner at two rates makes two rows. The
                ' SortedDictionary orders the rows, and so the report, by this key text.
                Dim k As String = cui & "|" & tip & "|" & cota & "|" & tp
                If Not rows.ContainsKey(k) Then
                    rows.Add(k, New oVtva With {.tip = tip, .cota = cota, .cui = cui, .firma = If(IsNothing(op.Attributes("denP")), "", op.Attributes("denP").Value), .luna = luna})
                    sume.Add(k, {0D, 0D})
                    tipp.Add(k, tp)
                End If
                If Not IsNothing(op.Attributes("baza")) Then sume(k)(0) += Decimal.Parse(op.Attributes("baza").Value, ci)
                If Not IsNothing(op.Attributes("tva")) Then sume(k)(1) += Decimal.Parse(op.Attributes("tva").Value, ci)
                ' Partners 1 (VAT registered) and 2 (not registered) are Romanian codes that the
                ' registry knows; CNPs (13 digits) and foreign partners are not asked.
                If (tp = "1" Or tp = "2") AndAlso Regex.IsMatch(cui, "^\d{2,10}$") AndAlso Not cuis.Contains(cui) Then cuis.Add(cui)
            Next

            ' The registry takes at most 100 codes per request.
            For i As Integer = 0 To cuis.Count - 1 Step 100
                ' Batches of 100: with 250 codes i takes 0, 100 and 200, and the requests carry
                ' 100, 100 and 50 codes.
                Dim q As New List(Of String)
                For Each c In cuis.Skip(i).Take(100)
                    ' Each entry is {"cui":12345678,"data":"2024-02-29"}; the code goes in without
                    ' quotes, which works because only digit-only codes were collected. The
                    ' entries are joined with commas into one text for get_tva.
                    q.Add("{""cui"":" & c & ",""data"":""" & sdata & """}")
                Next
                Dim z As String = get_tva(String.Join(",", q), True, True)
                ' get_tva marks a failure with a leading "!". The remaining batches are skipped,
                ' but partners answered by earlier batches keep their state and problems.
                If z.StartsWith("!") Then
                    err = "Eroare registru TVA: " & z.Substring(1)
                    Exit For
                End If
                ' The answer for 100 partners can exceed the serializer's default length limit, so
                ' MaxJsonLength is raised to the maximum.
                Dim alf = New JavaScriptSerializer With {.MaxJsonLength = Int32.MaxValue}.Deserialize(Of Object)(z)
                If alf.containskey("found") Then
                    For Each afr In alf("found")
                        Dim c As String = afr("date_generale")("cui").ToString
                        Dim s As String = "ACTIVĂ"
                        Dim p As String = ""
                        ' Deregistration is checked before inactivity, so a deregistered partner
                        ' is never also reported inactive. Example: active, VAT registered, no
                        ' cash VAT gives "ACTIVĂ, TVA: DA, TVA la încasare: NU" and an empty p.
                        ' Each problem starts with a space and ends with ";" so they can be
                        ' appended and trimmed later.
                        If afr("date_generale")("stare_inregistrare").ToString.Contains("RADIERE") Then
                            s = "RADIATĂ"
                            p &= " radiat;"
                        ElseIf afr("stare_inactiv")("statusInactivi") Then
                            s = "INACTIVĂ din " & afr("stare_inactiv")("dataInactivare").ToString
                            p &= " inactiv;"
                        End If
                        If afr("inregistrare_scop_Tva")("scpTVA") Then
                            s &= ", TVA: DA"
                        Else
                            s &= ", TVA: NU"
                        End If
                        If afr("inregistrare_RTVAI")("statusTvaIncasare") Then
                            s &= ", TVA la încasare: DA"
                        Else
                            s &= ", TVA la încasare: NU"
                        End If
                        ' Codes are unique in cuis and so belong to one batch, hence no answer
                        ' here overwrites another.
                        stare(c) = s
                        probl(c) = p
                    Next
                End If
                If alf.containskey("notFound") Then
                    ' The notFound list holds the bare codes, so they key stare and probl
                    ' directly.
                    For Each nf In alf("notFound")
                        stare(nf.ToString) = "NEGĂSITĂ"
                        probl(nf.ToString) = " CUI inexistent în registrul ANAF;"
                    Next
                End If
            Next

            ' Rows whose code was never answered (CNPs, foreign partners, batches skipped after an
            ' error) keep an empty msg and count as without problems.
            For Each r In rows
                If stare.ContainsKey(r.Value.cui) Then
                    r.Value.msg = probl(r.Value.cui)
                    ' The partner type declared must agree with the VAT registration at the
                    ' reported date.
                    If tipp(r.Key) = "1" AndAlso stare(r.Value.cui).Contains("TVA: NU") Then r.Value.msg &= " neînregistrat în scopuri de TVA la " & sdata & ";"
                    ' The Contains checks only match the registration part of the state: in "TVA
                    ' la încasare: NU" the word TVA is followed by " la încasare", so neither
                    ' "TVA: NU" nor "TVA: DA" can come from the cash-VAT part.
                    If tipp(r.Key) = "2" AndAlso stare(r.Value.cui).Contains("TVA: DA") Then r.Value.msg &= " înregistrat în scopuri de TVA la " & sdata & ", declarat neînregistrat;"
                End If
            Next
        Else
            ' D390: the intra-community codes are checked in VIES.
            For Each op As XmlNode In xmld.GetElementsByTagName("operatie")
                ' Example: tara "de" and codO "DE 123 456 789" give tara "DE", cod "123456789" and
                ' key "DE123456789|" plus the operation type. For D390 rows the cota field holds
                ' the country, which the URL, the lookups and the report read from there.
                Dim tara As String = op.Attributes("tara").Value.Trim.ToUpper
                Dim cod As String = op.Attributes("codO").Value.Trim.ToUpper.Replace(" ", "")
                If cod.StartsWith(tara) Then cod = cod.Substring(tara.Length)
                Dim tip As String = op.Attributes("tip").Value
                Dim k As String = tara & cod & "|" & tip
                If Not rows.ContainsKey(k) Then
                    rows.Add(k, New oVtva With {.tip = tip, .cota = tara, .cui = cod, .firma = If(IsNothing(op.Attributes("denO")), "", op.Attributes("denO").Value), .luna = luna})
                    sume.Add(k, {0D, 0D})
                    tipp.Add(k, tara)
                End If
                ' Only the base is summed for D390; the VAT column of these rows shows "-".
                If Not IsNothing(op.Attributes("baza")) Then sume(k)(0) += Decimal.Parse(op.Attributes("baza").Value, ci)
            Next
            ' stare works as a cache keyed country plus code, so a code that appears under several
            ' operation types is asked in VIES once.
            For Each r In rows
                Dim c As String = r.Value.cota & r.Value.cui
                If err = "" AndAlso Not stare.ContainsKey(c) Then
                    ' The VIES REST service takes the member state and the number in the path and
                    ' answers JSON with isValid and userError.
                    Dim acw As New accesswebpage With {.metoda = "GET", .url = "https://ec.europa.eu/taxation_customs/vies/rest-api/ms/" & r.Value.cota & "/vat/" & r.Value.cui}
                    If Not acw.go Then
                        err = "Eroare VIES: " & acw.err
                    Else
                        Dim vr = New JavaScriptSerializer().Deserialize(Of Object)(acw.raspuns)
                        ' A valid code has no problem and an answer of INVALID is a problem of the
                        ' partner; any other userError is treated as a failure of the service and
                        ' stops the remaining checks.
                        If vr("isValid") Then
                            stare.Add(c, "VALID")
                            probl.Add(c, "")
                        ElseIf vr("userError").ToString = "INVALID" Then
                            stare.Add(c, "INVALID")
                            probl.Add(c, " cod TVA invalid în VIES;")
                        Else
                            err = "Eroare VIES: " & vr("userError").ToString
                        End If
                    End If
                End If
                ' A code answered earlier, including one answered in this same pass, gets its
                ' stored problems without a new request.
                If stare.ContainsKey(c) Then r.Value.msg = probl(c)
            Next
        End If

        For Each r In rows
            ' The sums are shown without decimals in the Romanian format, e.g. 1234567.89 becomes
            ' "1.234.568".
            r.Value.baza_f = sume(r.Key)(0).ToString("#,##0", CultureInfo.CreateSpecificCulture("ro-RO"))
            r.Value.baza_p = If(myDe.tip = "D394", sume(r.Key)(1).ToString("#,##0", CultureInfo.CreateSpecificCulture("ro-RO")), "-")
        Next

        ' np counts rows, not partners: a partner with problems on two rows counts twice.
        Dim np As Integer = rows.Values.Where(Function(x) x.msg <> "").Count

        ' A4 landscape with the margins left, right, top and bottom; the file at dest is created
        ' or overwritten.
        Using d As New Document(PageSize.A4.Rotate, 30, 30, 20, 30)
            Dim iwriter As PdfWriter = PdfWriter.GetInstance(d, New System.IO.FileStream(dest, System.IO.FileMode.Create))
            iwriter.PdfVersion = "7"c
            d.AddTitle("Verificare TVA " & myDe.tip)
            d.AddCreator("IxveBex")
            iwriter.PageEvent = New pdfevents
            d.Open()
            ' Registering the Windows fonts folder lets FontFactory find Arial by name; Identity-H
            ' embeds the glyphs by Unicode so the Romanian diacritics print. Style 1 is bold, and
            ' the bold red font marks the problems.
            FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            Dim f14 = FontFactory.GetFont("Arial", "Identity-H", 12)
            Dim f2 = FontFactory.GetFont("Arial", "Identity-H", 9, 1)
            Dim f1 = FontFactory.GetFont("Arial", "Identity-H", 8)
            Dim f1r = FontFactory.GetFont("Arial", "Identity-H", 8, 1, New BaseColor(System.Drawing.Color.Red))

            Dim p As New Paragraph("Raport verificare TVA " & myDe.tip & " " & luna, f14)
            ' Alignment 1 centres the paragraph.
            p.Alignment = 1
            d.Add(p)
            p = New Paragraph(myDe.firma & " (CUI " & myDe.cui & ")", f2)
            p.Alignment = 1
            d.Add(p)
            ' The D394 registry is asked at the end of the declared month, while VIES gives the
            ' validity now, so the D390 line prints today's date.
            If myDe.tip = "D394" Then
                p = New Paragraph("Parteneri verificați în registrul ANAF al plătitorilor de TVA la data de " & sdata, f1)
            Else
                p = New Paragraph("Coduri de TVA intracomunitare verificate în VIES la data de " & Date.Today.ToString("yyyy-MM-dd"), f1)
            End If
            p.Alignment = 1
            p.SpacingAfter = 10
            d.Add(p)

            ' Nine columns; the widths 3+9+24+4+4+9+9+18+20 add up to 100 and are relative.
            ' HeaderRows = 1 repeats the heading row on each page.
            Dim nl As String() = {"#", If(myDe.tip = "D394", "CUI partener", "Cod TVA"), "Denumire partener", "Tip", If(myDe.tip = "D394", "Cotă", "Țară"), "Bază", "TVA", "Stare", "Neconcordanțe"}
            Dim table As New PdfPTable(nl.Length)
            table.SetWidths({3, 9, 24, 4, 4, 9, 9, 18, 20})
            table.HeaderRows = 1
            table.WidthPercentage = 100
            For Each s In nl
                Dim c As New PdfPCell(New Phrase(s, f2))
                c.MinimumHeight = 20
                c.VerticalAlignment = Element.ALIGN_MIDDLE
                table.AddCell(c)
            Next
            Dim j As Integer = 0
            For Each r In rows
                j += 1
                Dim st As String = ""
                ' The state is looked up by country plus code for D390 and by the code alone for
                ' D394, matching how each branch filled stare.
                If stare.ContainsKey(r.Value.cota & r.Value.cui) AndAlso myDe.tip <> "D394" Then st = stare(r.Value.cota & r.Value.cui)
                If stare.ContainsKey(r.Value.cui) AndAlso myDe.tip = "D394" Then st = stare(r.Value.cui)
                ' The first eight cells of a row; for D390 the "Țară" column shows the country
                ' kept in cota. The ninth cell, the problems, follows in bold red.
                For Each v In {CStr(j), If(myDe.tip = "D394", r.Value.cui, r.Value.cota & r.Value.cui), r.Value.firma, r.Value.tip, r.Value.cota, r.Value.baza_f, r.Value.baza_p, st}
                    Dim c As New PdfPCell(New Phrase(v, f1))
                    c.VerticalAlignment = Element.ALIGN_MIDDLE
                    table.AddCell(c)
                Next
                Dim cm As New PdfPCell(New Phrase(r.Value.msg.Trim, f1r))
                cm.VerticalAlignment = Element.ALIGN_MIDDLE
                table.AddCell(cm)
            Next
            d.Add(table)

            ' An error takes the place of the count, since the rows after it were not checked.
            If err <> "" Then
                p = New Paragraph(err, f1r)
            ElseIf np = 0 Then
                p = New Paragraph("Nu au fost găsite neconcordanțe.", f2)
            Else
                p = New Paragraph("Neconcordanțe găsite: " & np, f1r)
            End If
            p.SpacingBefore = 10
            d.Add(p)
            d.Close()
        End Using

        ' The summary lists at most five rows; with np = 7 five entries are followed by "; ...".
        ' An entry is "code firm:" plus msg without its final ";", e.g. msg " inactiv;" gives
        ' "12345678 ABC SRL: inactiv".
        If err <> "" Then Return err
        If np > 0 Then
            Dim l As New List(Of String)
            For Each r In rows.Values.Where(Function(x) x.msg <> "").Take(5)
                l.Add(r.cui & " " & r.firma & ":" & r.msg.TrimEnd(";"c))
            Next
            Return "Verificare TVA: " & np & " neconcordanțe (" & String.Join("; ", l) & If(np > 5, "; ...", "") & ")"
        End If
        Return ""
    End Function
#End Region

#Region "spv-api lista mesaje"
    ''' <summary>
    ''' Asks the SPV web service for the message list of every company due (spv set, spv_try older
    ''' than INTERVAL_SPV minutes), per certificate. A message answering a sent request (state 21,
    ''' solicitare = id_solicitare) turns that request into a message to download; other new
    ''' messages are added. Both wait in state 5 for bgt_spvdescarca. Receipts are added only for a
    ''' declaration that still waits for its receipt.
    ''' </summary>
    Private Sub bgt_spvupdate()
        ' Progress goes out as {0, text}, here at 0 and at the end at 100, with the company steps
        ' scaled to at most 95 in between.
        bgt.ReportProgress(0, New Object() {0, "Actualizare mesaje SPV"})

        Dim spc As IMongoCollection(Of oSp) = db.GetCollection(Of oSp)("sp")
        Dim ccf As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim cup As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")

        ' Both update records, "sp" and "sv", must exist or nothing is done. "sp" receives the
        ' texts of the failures and the end time; "sv" gets a new date only when every list
        ' request succeeds.
        Dim UPsp As oUp = cup.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "sp")).FirstOrDefault()
        If IsNothing(UPsp) Or IsNothing(cup.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "sv")).FirstOrDefault()) Then Return

        ' A company is due when its spv_try is older than the cutoff; for example, with an
        ' interval of 60 minutes at 12:00 UTC, a company tried at 11:30 UTC is left for a later
        ' pass.
        Dim spvtime As Date = DateTime.Now.ToUniversalTime().AddMinutes(-INTERVAL_SPV)
        Dim fcf As FilterDefinition(Of oCf) = Builders(Of oCf).Filter.Empty
        ' With fistrict set only active companies are considered.
        If mySet.fistrict Then
            fcf = Builders(Of oCf).Filter.Eq(Of Boolean)("activa", True)
        End If
        ' The SPV web service is reached with the certificate only, so OAuth entries are left out.
        Dim mycrts As New List(Of String)
        ' The keys of myCerts are matched against the "cert" field of the companies, so a company
        ' is served only through the certificate it is tied to.
        For Each kp As KeyValuePair(Of String, oCert) In myCerts
            If kp.Value.ii <> "OAuth" Then mycrts.Add(kp.Key)
        Next
        ' m is the number of due companies; it picks the branch and is the progress denominator.
        ' Since each certificate handles at most limoauth companies per pass, progress can end
        ' below 95 before the final 100.
        Dim m As Long = ccf.CountDocuments(Builders(Of oCf).Filter.And(
                              fcf,
                              Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                              Builders(Of oCf).Filter.Lt(Of Date)("spv_try", spvtime),
                              Builders(Of oCf).Filter.In(Of String)("cert", mycrts)))
        If m > 0 Then
            ' Messages already stored; the list reaches back at most 60 days.
            Dim lid_db As New HashSet(Of Long)
            ' Known message ids of the last 61 days; a listed message already among them is
            ' skipped, which keeps the pass from storing it twice.
            For Each lsp In spc.Find(Builders(Of oSp).Filter.And(
                                     Builders(Of oSp).Filter.Gt(Of Long)("anafId", 0),
                                     Builders(Of oSp).Filter.Gte(Of Date)("data", Date.Today.AddDays(-61).ToUniversalTime))).ToList
                lid_db.Add(lsp.anafId)
            Next
            ' Sent requests waiting for their answer, keyed cui_solicitare.
            Dim mpo As New Dictionary(Of String, oSp)
            ' A duplicate key keeps the first request found, so a second request with the same cui
            ' and solicitare is not matched here.
            For Each lsp In spc.Find(Builders(Of oSp).Filter.Eq(Of Integer)("stare_tip", 21)).ToList
                If Not mpo.ContainsKey(lsp.cui & "_" & lsp.solicitare) Then mpo.Add(lsp.cui & "_" & lsp.solicitare, lsp)
            Next
            ' Upload indexes of the declarations that wait for their receipt (states 4 and 5 are
            ' the ones bgt_spvdescarca links a receipt to).
            Dim recips As New HashSet(Of Long)
            For Each lde In db.GetCollection(Of oDe)("de").Find(Builders(Of oDe).Filter.And(
                                                                  Builders(Of oDe).Filter.In(Of Integer)("stare_tip", {4, 5}),
                                                                  Builders(Of oDe).Filter.Eq(Of ObjectId)("file_recip", Object0))).ToList
                recips.Add(lde.recip_id)
            Next

            ' access_err stays True only while every company's list ends without an error text.
            Dim access_err As Boolean = True
            Dim unproc As Integer = 0
            UPsp.stare_text = ""

            For Each crt In mycrts
                ' The companies of each certificate are handled together after myCurrentCert is
                ' set to it and SetCurrentCertPin is called; at most limoauth of them, oldest
                ' spv_try first, so those left over come first on a later pass.
                myCurrentCert = crt
                SetCurrentCertPin()
                For Each lcu In ccf.Find(Builders(Of oCf).Filter.And(
                                             fcf,
                                             Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                                             Builders(Of oCf).Filter.Lt(Of Date)("spv_try", spvtime),
                                             Builders(Of oCf).Filter.Eq(Of String)("cert", crt))) _
                                    .Limit(limoauth).Sort(Builders(Of oCf).Sort.Ascending("spv_try")).ToList
                    ' When spike() is true the company is skipped without touching spv_try, so it
                    ' stays due for the next pass.
                    If Not spike() Then
                        Dim strbig As String = ""
                        ' Days since the last good list plus one, at most 60.
                        Dim zile As Double = Math.Min(Math.Round((Date.UtcNow - lcu.spv_ult).TotalDays + 1, 0), 60)
                        ' The time before the request is passed to tts on a good answer; a failed
                        ' request passes False instead.
                        Dim arec_tts As Date = Date.Now
                        ' zile example: the last good list 3.4 days ago gives round(4.4) = 4 days;
                        ' 70 days ago is capped at 60. The company's _id is its fiscal code.
                        Dim acp As New accesswebpage With {.metoda = "GET", .url = "https://webserviced.anaf.ro/SPVWS2/rest/listaMesaje?zile=" & zile & "&cif=" & lcu._id}
                        If Not acp.go Then
                            strbig = "Server ANAF: (" & crt & " / " & lcu._id & ") " & errfromjson(acp.err) & " "
                        End If
                        ' strbig doubles as the failure flag: each later check runs only while it
                        ' is still empty.
                        If strbig = "" AndAlso (Not acp.raspuns.StartsWith("{") Or Not acp.raspuns.EndsWith("}")) Then
                            strbig = "Eșuat: (" & crt & " / " & lcu._id & ") Răspunsul ANAF nu este în format JSON. "
                        End If
                        If strbig = "" Then
                            Dim daneof As Object = (New JavaScriptSerializer With {.MaxJsonLength = Int32.MaxValue}).Deserialize(Of Object)(acp.raspuns)
                            ' An answer carrying "eroare" is a refusal; one whose text says there
                            ' are no messages is turned into a good empty list further down.
                            If daneof.containskey("eroare") Then
                                strbig = "Server ANAF: (" & crt & " / " & lcu._id & ") " & Convert.ToString(daneof("eroare")) & " "
                            Else
                                tts.Add("sl", arec_tts)
                                If daneof.containskey("mesaje") Then
                                    For Each emg In daneof("mesaje")
                                        Dim mid As Long = Long.Parse(emg("id"))
                                        If Not lid_db.Contains(mid) Then
                                            Dim msp As oSp = Nothing
                                            Dim minsert As Boolean = True
                                            Dim sol As String = Convert.ToString(emg("id_solicitare"))
                                            Dim mkey As String = CStr(emg("cif")) & "_" & sol
                                            ' A message that answers a pending request reuses the
                                            ' request's document and removes it from mpo, so the
                                            ' request is matched once. A receipt is taken only
                                            ' when the upload index between "INTERNT-" and "-" in
                                            ' its details, e.g. 123456, belongs to a declaration
                                            ' still waiting; any other receipt is not stored and
                                            ' not added to lid_db, so it is looked at again on the
                                            ' next pass.
                                            If sol <> "" AndAlso mpo.ContainsKey(mkey) Then
                                                ' The request keeps its type, user and start time.
                                                msp = mpo(mkey)
                                                mpo.Remove(mkey)
                                                minsert = False
                                            ElseIf emg("tip").ToString = "RECIPISA" Then
                                                If recips.Contains(CLng(Val(valueintre(emg("detalii").ToString, "INTERNT-", "-")))) Then
                                                    msp = New oSp With {._id = ObjectId.GenerateNewId}
                                                End If
                                            Else
                                                msp = New oSp With {._id = ObjectId.GenerateNewId}
                                            End If
                                            If Not IsNothing(msp) Then
                                                ' Both new and reused documents are set to wait for
                                                ' their PDF in state 5, with a deadline two days
                                                ' ahead; a reused request keeps its firm name when
                                                ' it has one.
                                                With msp
                                                    .anafId = mid
                                                    .cui = Long.Parse(emg("cif"))
                                                    If .firma = "" Then .firma = lcu.firma
                                                    .detalii = emg("detalii").ToString
                                                    .stare_tip = 5
                                                    .stare_text = "Așteaptă mesaj PDF"
                                                    .time_start = Nothing
                                                    .time_stop = Date.Now.AddDays(2)
                                                End With
                                                ' Only a new message gets type, date, request id and
                                                ' user here; a reused request keeps its own and is
                                                ' replaced whole.
                                                If minsert Then
                                                    msp.tip = emg("tip").ToString
                                                    ' data_creare is Romanian local time, stored as UTC.
                                                    msp.data = TimeZoneInfo.ConvertTime(Date.ParseExact(emg("data_creare").ToString, {"dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy HH:mm", "dd.MM.yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None), ROtime, TimeZoneInfo.Utc)
                                                    msp.solicitare = sol
                                                    msp.usn = myUsername
                                                    spc.InsertOne(msp)
                                                Else
                                                    spc.ReplaceOne(Builders(Of oSp).Filter.Eq(Of ObjectId)("_id", msp._id), msp)
                                                End If
                                                ' Adding the id at once keeps the same message from
                                                ' being inserted again if another certificate's list
                                                ' returns it in this pass.
                                                lid_db.Add(mid)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Else
                            tts.Add("sl", False)
                        End If

                        ' spv_try moves on every attempt, spv_ult only after a good list; an empty
                        ' list is a good one.
                        If strbig.Contains("Nu exista mesaje") Then strbig = ""
                        ' spv_try moves on every attempt and spv_ult only after a good list, so a
                        ' failing company is still retried after the interval and zile keeps
                        ' growing from its last good list.
                        lcu.spv_try = Date.Now
                        If strbig = "" Then lcu.spv_ult = Date.Now
                        ' Only the two dates are set, so other fields of the company document
                        ' changed meanwhile are not overwritten.
                        ccf.UpdateOne(Builders(Of oCf).Filter.Eq(Of Long)("_id", lcu._id), Builders(Of oCf).Update.Set("spv_try", lcu.spv_try).Set("spv_ult", lcu.spv_ult))

                        access_err = access_err And (strbig = "")
                        ' The texts of all failures are appended into the one status of "sp".
                        UPsp.stare_text &= errfromjson(strbig)
                        unproc += 1
                        ' Example: after 3 of 12 due companies the progress is 3/12 × 95 = 23.75,
                        ' passed on as 24.
                        bgt.ReportProgress((unproc / m) * 95, New Object() {0, "Actualizare mesaje SPV"})
                    End If
                    ' Cancellation is checked after each company and each certificate; the update
                    ' records below are still written after a cancel.
                    If bgt.CancellationPending Then Exit For
                Next
                If bgt.CancellationPending Then Exit For
            Next
            If access_err Then
                cup.UpdateOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "sv"), Builders(Of oUp).Update.Set(Of Date)("data", DateTime.Now))
            End If
            UPsp.data = DateTime.Now
            UPsp.stare_tip = 20
            cup.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "sp"), UPsp)
            bgt.ReportProgress(100, New Object() {0, "Actualizare mesaje SPV"})
        Else
            ' Nothing is due: the status says so when no SPV company is tied to these
            ' certificates, and an earlier message of that kind is cleared once some are.
            If ccf.CountDocuments(Builders(Of oCf).Filter.And(
                                  fcf,
                                  Builders(Of oCf).Filter.Eq(Of Boolean)("spv", True),
                                  Builders(Of oCf).Filter.In(Of String)("cert", mycrts))) = 0 Then
                UPsp.stare_text = "Certificatele disponibile (" & String.Join(", ", mycrts) & ") nu sunt asociate cu nicio firmă pentru SPV!"
            Else
                If UPsp.stare_text.StartsWith("Certificatele") Then UPsp.stare_text = ""
            End If
            cup.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "sp"), UPsp)
        End If
    End Sub
#End Region

#Region "factura din abonamente"
    Partial Public Class fxml
        ''' <summary>
        ''' Writes the subscription invoice as an UBL 2.1 / CIUS-RO e-invoice, stores it in GridFS
        ''' and queues it in "fa" under factura_id for analysis, after which the e-Factura jobs
        ''' check and upload it. The number continues the supplier's last invoice number.
        ''' </summary>
        Public Sub genxml()
            ' The last invoice of the same supplier gives the next number: the newest fact_data,
            ' and for the same date the newest _id.
            Dim fcol As IMongoCollection(Of oFa) = pr.db.GetCollection(Of oFa)("fa")
            Dim iss As Date = Date.Today

            Dim nr As String = "1"
            Dim ult As oFa = fcol.Find(Builders(Of oFa).Filter.Eq(Of Long)("cui_f", Supplier._id)).Sort(Builders(Of oFa).Sort.Descending("fact_data").Descending("_id")).FirstOrDefault
            If Not IsNothing(ult) Then
                ' The lazy prefix leaves all trailing digits to group 2: "FX0099" gives "FX" and
                ' "0099", then 100 padded to four digits, "FX0100". "FX9999" grows to "FX10000", a
                ' number without trailing digits such as "ABC" becomes "ABC1", and with no earlier
                ' invoice the number is "1".
                Dim mn As Match = Regex.Match(ult.fact_id, "^(.*?)(\d+)$")
                If mn.Success Then
                    nr = mn.Groups(1).Value & (Long.Parse(mn.Groups(2).Value) + 1).ToString.PadLeft(mn.Groups(2).Value.Length, "0"c)
                Else
                    nr = ult.fact_id & "1"
                End If
            End If

            ' A supplier not registered for VAT invoices outside VAT (category O).
            Dim platitor As Boolean = Supplier.tiptva > 0
            Dim total As Decimal = 0
            For Each it In Items.Values
                ' Each line amount is rounded to 2 decimals before summing, the same value written
                ' on its InvoiceLine, so the lines add up to the total exactly. Math.Round rounds
                ' a midpoint to even: 3 × 33.335 = 100.005 gives 100.00.
                total += Math.Round(it.Quantity * it.PriceAmount, 2)
            Next
            ' VAT is computed once on the total, e.g. 100.00 at a rate of 19 gives 19.00; a
            ' non-payer has 0.
            Dim tva As Decimal = If(platitor, Math.Round(total * cotaTVA / 100, 2), 0D)

            Const cbc As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
            Const cac As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
            Dim ms As New System.IO.MemoryStream
            ' The UTF-8 encoding is written without a byte order mark. The Using block flushes the
            ' writer into ms, while ms itself stays open for the upload.
            Using w As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New System.Text.UTF8Encoding(False), .Indent = True})
                w.WriteStartDocument()
                ' The cbc and cac prefixes are declared once on the root so every child element
                ' uses them.
                w.WriteStartElement("Invoice", "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2")
                w.WriteAttributeString("xmlns", "cbc", Nothing, cbc)
                w.WriteAttributeString("xmlns", "cac", Nothing, cac)
                ' The CustomizationID names the CIUS-RO rule set the e-Factura validation applies;
                ' 380 below is the UNCL1001 code of a commercial invoice.
                w.WriteElementString("CustomizationID", cbc, "urn:cen.eu:en16931:2017#compliant#urn:efactura.mfinante.ro:CIUS-RO:1.0.1")
                w.WriteElementString("ID", cbc, nr)
                w.WriteElementString("IssueDate", cbc, iss.ToString("yyyy-MM-dd"))
                ' The due date is termen days after the issue date.
                w.WriteElementString("DueDate", cbc, iss.AddDays(termen).ToString("yyyy-MM-dd"))
                w.WriteElementString("InvoiceTypeCode", cbc, "380")
                w.WriteElementString("DocumentCurrencyCode", cbc, "RON")
                If ContractID <> "" Then
                    w.WriteStartElement("ContractDocumentReference", cac)
                    w.WriteElementString("ID", cbc, ContractID)
                    w.WriteEndElement()
                End If

                For Each pt In {Supplier, Customer}
                    Dim furnizor As Boolean = pt Is Supplier
                    w.WriteStartElement(If(furnizor, "AccountingSupplierParty", "AccountingCustomerParty"), cac)
                    w.WriteStartElement("Party", cac)
                    ' The address is "county, locality, street..." as stored from the registry.
                    Dim pa As String() = pt.adresa.Split(New String() {", "}, StringSplitOptions.None)
                    Dim jud As String = judet(pa(0))
                    Dim loc As String = If(pa.Length > 1, pa(1), pa(0))
                    ' For Bucharest the city is the sector in the form CIUS-RO asks, e.g. "Sector
                    ' 3" becomes "SECTOR3".
                    If jud = "RO-B" Then loc = "SECTOR" & Regex.Replace(loc, "[^\d]", "")
                    w.WriteStartElement("PostalAddress", cac)
                    w.WriteElementString("StreetName", cbc, If(pa.Length > 2, String.Join(", ", pa.Skip(2)), pt.adresa))
                    w.WriteElementString("CityName", cbc, loc)
                    If pt.cp <> "" Then w.WriteElementString("PostalZone", cbc, pt.cp)
                    w.WriteElementString("CountrySubentity", cbc, jud)
                    w.WriteStartElement("Country", cac)
                    w.WriteElementString("IdentificationCode", cbc, "RO")
                    w.WriteEndElement()
                    w.WriteEndElement()
                    ' The VAT code is written for a registered supplier, and for a registered
                    ' customer of a registered supplier.
                    If platitor AndAlso pt.tiptva > 0 Then
                        w.WriteStartElement("PartyTaxScheme", cac)
                        ' The VAT identifier is "RO" followed by the numeric fiscal code.
                        w.WriteElementString("CompanyID", cbc, "RO" & pt._id)
                        w.WriteStartElement("TaxScheme", cac)
                        w.WriteElementString("ID", cbc, "VAT")
                        w.WriteEndElement()
                        w.WriteEndElement()
                    End If
                    w.WriteStartElement("PartyLegalEntity", cac)
                    w.WriteElementString("RegistrationName", cbc, pt.firma)
                    ' The legal CompanyID is the trade-register number only for a VAT-paying
                    ' supplier that has one; in every other case it is the fiscal code.
                    w.WriteElementString("CompanyID", cbc, If(furnizor AndAlso platitor AndAlso pt.regcom <> "", pt.regcom, CStr(pt._id)))
                    w.WriteEndElement()
                    w.WriteEndElement()
                    w.WriteEndElement()
                Next

                ' Code 42 is payment to a bank account; only the first IBAN is written, without
                ' spaces.
                If Supplier.iban.Count > 0 Then
                    w.WriteStartElement("PaymentMeans", cac)
                    w.WriteElementString("PaymentMeansCode", cbc, "42")
                    w.WriteStartElement("PayeeFinancialAccount", cac)
                    w.WriteElementString("ID", cbc, Supplier.iban(0).Replace(" ", ""))
                    w.WriteEndElement()
                    w.WriteEndElement()
                End If

                ' All lines share one tax category, so one TaxSubtotal carries the whole base and
                ' VAT.
                w.WriteStartElement("TaxTotal", cac)
                wsuma(w, "TaxAmount", tva)
                w.WriteStartElement("TaxSubtotal", cac)
                wsuma(w, "TaxableAmount", total)
                wsuma(w, "TaxAmount", tva)
                wcateg(w, "TaxCategory", platitor)
                w.WriteEndElement()
                w.WriteEndElement()

                ' With no allowances or charges the line total equals the tax-exclusive amount,
                ' and the payable amount equals the tax-inclusive one.
                w.WriteStartElement("LegalMonetaryTotal", cac)
                wsuma(w, "LineExtensionAmount", total)
                wsuma(w, "TaxExclusiveAmount", total)
                wsuma(w, "TaxInclusiveAmount", total + tva)
                wsuma(w, "PayableAmount", total + tva)
                w.WriteEndElement()

                Dim ln As Integer = 0
                For Each it In Items.Values
                    ln += 1
                    w.WriteStartElement("InvoiceLine", cac)
                    w.WriteElementString("ID", cbc, CStr(ln))
                    w.WriteStartElement("InvoicedQuantity", cbc)
                    w.WriteAttributeString("unitCode", it.unitCode)
                    ' Quantity with at most two decimals, e.g. 1.5 gives "1.5" and 2 gives "2",
                    ' formatted with nfi.
                    w.WriteString(it.Quantity.ToString("0.##", nfi))
                    w.WriteEndElement()
                    wsuma(w, "LineExtensionAmount", Math.Round(it.Quantity * it.PriceAmount, 2))
                    w.WriteStartElement("Item", cac)
                    If it.Description <> "" Then w.WriteElementString("Description", cbc, it.Description)
                    w.WriteElementString("Name", cbc, it.Name)
                    wcateg(w, "ClassifiedTaxCategory", platitor)
                    w.WriteEndElement()
                    w.WriteStartElement("Price", cac)
                    wsuma(w, "PriceAmount", it.PriceAmount)
                    w.WriteEndElement()
                    w.WriteEndElement()
                Next

                w.WriteEndElement()
                w.WriteEndDocument()
            End Using

            ' The record starts in state 0, waiting for analysis, with a one-hour deadline.
            ' fact_data is midnight of the issue day in Romanian time stored as UTC, e.g. 15 March
            ' at UTC+2 becomes 14 March 22:00 UTC. The Kind is set to Unspecified because
            ' ConvertTime rejects a Local date with a source zone other than the local one.
            Dim fa As New oFa With {
                ._id = factura_id,
                .filename = nr,
                .nou = False,
                .cui = Supplier._id,
                .firma = Supplier.firma,
                .cui_f = Supplier._id,
                .firma_f = Supplier.firma,
                .cui_c = Customer._id,
                .firma_c = Customer.firma,
                .fact_id = nr,
                .fact_data = TimeZoneInfo.ConvertTime(Date.SpecifyKind(iss, DateTimeKind.Unspecified), pr.ROtime, TimeZoneInfo.Utc),
                .fact_sum = total + tva,
                .fact_ctr = ContractID,
                .stare_tip = 0,
                .stare_text = "Așteaptă analiza " & nr,
                .time_stop = Date.Now.AddHours(1),
                .usn = pr.myUsername}
            ' The stream is rewound so the upload reads the XML from its start.
            ms.Position = 0
            fa.file_XML = New GridFSBucket(pr.db).UploadFromStream(factura_id.ToString & "_fact.xml", ms)
            fa.file_hash = pr.gethash(ms)
            ms.Close()
            ' The record is inserted only after the XML is in GridFS, so file_XML is already set
            ' when the record can be found.
            fcol.InsertOne(fa)
        End Sub

        ''' <summary>An amount with two decimals and currencyID RON.</summary>
        Private Sub wsuma(w As XmlWriter, n As String, v As Decimal)
            ' Amounts are written with two decimals, e.g. 19 gives "19.00", in currency RON.
            w.WriteStartElement(n, "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
            w.WriteAttributeString("currencyID", "RON")
            w.WriteString(v.ToString("0.00", nfi))
            w.WriteEndElement()
        End Sub

        ''' <summary>The VAT category: S at cotaTVA for a VAT payer, otherwise O (outside VAT).</summary>
        Private Sub wcateg(w As XmlWriter, n As String, platitor As Boolean)
            Const cbc As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
            Const cac As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
            w.WriteStartElement(n, cac)
            If platitor Then
                w.WriteElementString("ID", cbc, "S")
                w.WriteElementString("Percent", cbc, CStr(cotaTVA))
            Else
                w.WriteElementString("ID", cbc, "O")
                ' The exemption reason goes only into the document-level TaxCategory, not into the
                ' ClassifiedTaxCategory of the lines.
                If n = "TaxCategory" Then w.WriteElementString("TaxExemptionReasonCode", cbc, "VATEX-EU-O")
            End If
            w.WriteStartElement("TaxScheme", cac)
            w.WriteElementString("ID", cbc, "VAT")
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub

        ''' <summary>The ISO 3166-2:RO code of a county name as written in the addresses.</summary>
        Private Function judet(s As String) As String
            ' The name is lower-cased, stripped of "jud. ", hyphens and spaces, so "Jud. Satu
            ' Mare" becomes "satumare" and "Caras-Severin" "carasseverin". An unknown name gives
            ' "", which is written as an empty CountrySubentity.
            Dim n As String = pr.str_dia(s).ToLower.Replace("jud. ", "").Replace("-", "").Replace(" ", "")
            ' nume and cod are parallel arrays of 44 entries that must stay in the same order; the
            ' older spellings dimbovita and vilcea map to the same codes as dambovita and valcea.
            Dim nume As String() = {"alba", "arad", "arges", "bacau", "bihor", "bistritanasaud", "botosani", "brasov", "braila", "buzau", "carasseverin", "calarasi", "cluj", "constanta", "covasna", "dambovita", "dimbovita", "dolj", "galati", "giurgiu", "gorj", "harghita", "hunedoara", "ialomita", "iasi", "ilfov", "maramures", "mehedinti", "mures", "neamt", "olt", "prahova", "satumare", "salaj", "sibiu", "suceava", "teleorman", "timis", "tulcea", "vaslui", "valcea", "vilcea", "vrancea", "bucuresti"}
            Dim cod As String() = {"AB", "AR", "AG", "BC", "BH", "BN", "BT", "BV", "BR", "BZ", "CS", "CL", "CJ", "CT", "CV", "DB", "DB", "DJ", "GL", "GR", "GJ", "HR", "HD", "IL", "IS", "IF", "MM", "MH", "MS", "NT", "OT", "PH", "SM", "SJ", "SB", "SV", "TR", "TM", "TL", "VS", "VL", "VL", "VN", "B"}
            Dim i As Integer = Array.IndexOf(nume, n)
            Return If(i >= 0, "RO-" & cod(i), "")
        End Function
    End Class
#End Region

End Class
