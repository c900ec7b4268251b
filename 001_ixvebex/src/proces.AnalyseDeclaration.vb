' Classifies one uploaded declaration record and writes the outcome back into the oDe it receives,
' loading the file from GridFS or from the disk path held in soft. A PDF's text is extracted with
' iTextSharp and routed by content to one of four handlers: a tax receipt, a treasury account
' statement, a declaration with embedded XML (with A4200 fiscal-day archives), or a plain PDF
' queued for signing or e-mailing by the mySet.acsig rules. Stand-alone XML and ZIP files take
' their own branches. Every handler reports failure through the local mind string, and a common
' tail normalises month, type and company, uploads derived streams to GridFS, picks the next state
' and sets time_stop from stare_tip. Receipt and day-archive data also updates the rz collection,
' statements go to sp and e-mails to et.
Imports ZipArchive = SharpCompress.Archives.Zip.ZipArchive
Imports ZipArchiveEntry = SharpCompress.Archives.Zip.ZipArchiveEntry
Imports IO = System.IO
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Data.SqlClient
Imports System.Globalization
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Collections.Concurrent
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Net.Mail
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS
Imports SharpCompress
Imports SharpCompress.Archives
Imports SharpCompress.Common
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Readers
Imports MongoDB.Driver

Partial Public Class proces

    ''' <summary>
    ''' Works by mutating myDe in place; mind collects the failure text (empty means success so far)
    ''' and tdf is only the extension shown in the failure message, so every branch must leave mind
    ''' empty or set it to a readable reason.
    ''' </summary>
    Public Sub analyse_de(ByRef myDe As oDe)
        Dim pdfext As Boolean = True
        Dim nrrec As Integer = 0
        Dim sir As String = ""
        Dim mind As String = ""
        Dim tdf As String = "pdf"
        Dim semnu As Boolean = False
        Dim myreader As PdfReader = Nothing
        Dim nrp As Integer = 0
        ' Starts as an empty array so the Length check below falls through to the XML/ZIP branches
        ' when no PDF source exists; pdfext is cleared only for the disk-path source, which later
        ' skips every GridFS upload and rz write.
        Dim myfilebin(-1) As Byte
        Dim myunsignedms As MemoryStream = Nothing
        Dim myxfams As MemoryStream = Nothing
        Dim mysignedms As MemoryStream = Nothing
        Dim myzipms As MemoryStream = Nothing
        Dim bcf As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim myfs As New GridFSBucket(db)
        ' Source priority: the receipt file wins only while the record is in state 5, then the
        ' stored PDF, then a file on disk whose path is kept in soft.
        If myDe.stare_tip = 5 AndAlso myDe.file_recip <> Object0 Then
            myfilebin = myfs.DownloadAsBytes(myDe.file_recip)
        ElseIf myDe.file_PDF <> Object0 Then
            myfilebin = myfs.DownloadAsBytes(myDe.file_PDF)
        ElseIf File.Exists(myDe.soft) Then
            myfilebin = File.ReadAllBytes(myDe.soft)
            pdfext = False
        End If

        If myfilebin.Length > 0 Then
            ' The custom strategy collects positioned text chunks in myPoints as pages are read;
            ' the signature-rule matching further down relies on those coordinates.
            Dim myPdf As New MyLocationTextExtractionStrategy
            Try
                myreader = New PdfReader(myfilebin)
                ' Reads pages 1 to 10 and then jumps to the last two pages, so long PDFs are not
                ' fully scanned. Example: nrp = 50 reads 1–10, then npg becomes Max(11, 49) = 49
                ' and reads 49 and 50; nrp = 12 gives Max(11, 11) = 11, so every page is read.
                Dim npg As Integer = 1
                nrp = myreader.NumberOfPages
                Do While npg <= nrp
                    myPdf.myPage = npg
                    sir += (PdfTextExtractor.GetTextFromPage(myreader, npg, myPdf) & Environment.NewLine)
                    npg += 1
                    If npg = 11 Then npg = Math.Max(npg, nrp - 1)
                Loop
                ' semnu records whether any signature field exists; the tail uses it to choose
                ' between verification, preparation and the waiting-for-signature state.
                semnu = myreader.AcroFields.GetSignatureNames.Count > 0
                Dim xfa = myreader.AcroFields.Xfa.DomDocument
                If pdfext AndAlso Not IsNothing(xfa) Then   ' ag apare la recipisa pt D300 daca <version>1.00</version>
                    ' Takes the first xfa:data element and steps down while the current node is
                    ' still named xfa:data, normally landing on its first child; that subtree's
                    ' OuterXml is kept for upload as the _decl.date.xml file only when it has
                    ' text.
                    Dim xmlDataNode As XmlNode = xfa.GetElementsByTagName("xfa:data")(0)
                    If Not IsNothing(xmlDataNode) Then
                        Do While xmlDataNode.Name = "xfa:data" AndAlso Not IsNothing(xmlDataNode.FirstChild)
                            xmlDataNode = xmlDataNode.FirstChild
                        Loop
                        If xmlDataNode.InnerText <> "" Then myxfams = New MemoryStream(Encoding.UTF8.GetBytes(xmlDataNode.OuterXml))
                    End If
                    Dim allUniversalCode As XmlNodeList = xfa.GetElementsByTagName("universalCode")
                    ' The first universalCode element, when present, overwrites soft; for a
                    ' disk-sourced file this path is skipped because pdfext is False.
                    If allUniversalCode.Count > 0 Then myDe.soft = allUniversalCode(0).InnerText
                End If
            Catch ex As Exception
                ' Any iTextSharp failure stops all PDF handling below, because every branch is
                ' guarded by mind being empty, and ends in the generic failure at the bottom.
                mind = "Eroare PDF: " & ex.Message
            End Try
            If mind = "" Then
                ' Text containing both markers is treated as a tax receipt; nrrec = 2 later blocks
                ' the declaration uploads and moves the PDF into file_recip.
                If sir.Contains("Index ") AndAlso sir.Contains("i depus ") Then  ' recipisa de la ANAF
                    nrrec = 2
                    Dim m As Match = reo_recip.Match(sir)
                    ' The match must expose exactly eight capture groups plus the whole match;
                    ' anything else falls to the malformed-receipt state 32.
                    If m.Groups.Count = 9 Then  ' indexul 0 este numele intregului match
                        Dim mid As Long = Long.Parse(m.Groups(1).Value)
                        ' The receipt date is parsed as a day in the ROtime zone and stored as
                        ' UTC.
                        Dim mdt As Date = TimeZoneInfo.ConvertTime(Date.ParseExact(m.Groups(2).Value, "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                        Dim mtip As String = m.Groups(3).Value
                        If m.Groups(4).Value = "declaratie unica" Then mtip = "D212"
                        Dim mrec As Boolean = (m.Groups(5).Value = "rectificativ")
                        Dim mluna As String = ""
                        If m.Groups(7).Value <> "" Then
                            mluna = m.Groups(6).Value
                            ' Builds the period as year.month. Example: group 6 "Q2", group 7
                            ' "2023" gives 2*3 = 6, padded to "06", result "2023.06"; an empty
                            ' group 6 means month "12". When group 7 is empty mluna stays empty
                            ' and the record's own month is kept.
                            If mluna.StartsWith("Q") Then mluna = Integer.Parse(mluna.Substring(1, 1)) * 3
                            If mluna = "" Then mluna = "12"
                            If mluna.Length = 1 Then mluna = "0" & mluna
                            mluna = m.Groups(7).Value & "." & mluna
                        End If
                        Dim mcui As Long = Long.Parse(m.Groups(8).Value)
                        ' For A4200 receipts each line naming a NUI and a fiscal day number is
                        ' collected; the first pattern has two alternatives, and group 3
                        ' succeeding means the ID-message form matched, so groups 3 and 4 are read
                        ' instead of 1 and 2.
                        If myDe.tip = "A4200" Then
                            Dim amin As String = ""
                            Dim amax As String = ""
                            Dim caut As Long = 0
                            Dim vazut As String = ""
                            Dim mzets As New List(Of Integer)
                            Dim reg As Regex
                            reg = New Regex("^(?:Pentru NUI = (\d{10}) ziua fiscala numarul (\d{4})|Ziua fiscala cu ID mesaj (\d{10})\d{14}(\d{4}) a fost inregistrat)", RegexOptions.Multiline)
                            m = reg.Match(sir)
                            Do While m.Success
                                Dim tma As Integer = 1
                                Dim tmz As Integer = 2
                                If m.Groups(3).Success Then
                                    tma = 3
                                    tmz = 4
                                End If
                                caut = Long.Parse(m.Groups(tma).Captures(0).Value)
                                vazut = m.Groups(tmz).Captures(0).Value
                                mzets.Add(Integer.Parse(vazut))
                                ' Day numbers are always four digits, so string comparison orders
                                ' them correctly ("0009" < "0012"); amin and amax track the lowest
                                ' and highest day seen.
                                If amin = "" Or vazut < amin Then amin = vazut
                                If amax = "" Or vazut > amax Then amax = vazut
                                m = m.NextMatch
                            Loop
                            ' Stamps the receipt id and date onto existing rz day records of this
                            ' company and the last NUI seen whose day number is in the list;
                            ' disk-sourced files never touch the database here.
                            If pdfext AndAlso mzets.Count > 0 Then
                                Dim bzi = db.GetCollection(Of oRz)("rz")
                                bzi.UpdateMany(Builders(Of oRz).Filter.And(Builders(Of oRz).Filter.Eq("cui", myDe.cui), Builders(Of oRz).Filter.Eq("nui", caut), Builders(Of oRz).Filter.In(Of Integer)("zet", mzets)), Builders(Of oRz).Update.Set("recip_id", mid).Set("recip_data", mdt))
                            End If
                            ' A second pass with two spaces before the day number only widens the
                            ' min/max range; these days are not added to mzets, so their rz
                            ' records are not stamped.
                            reg = New Regex("Pentru NUI = (\d{10}) ziua fiscala numarul  (\d{4})")
                            m = reg.Match(sir)
                            Do While m.Success
                                caut = Long.Parse(m.Groups(1).Captures(0).Value)
                                vazut = m.Groups(2).Captures(0).Value
                                If amin = "" Or vazut < amin Then amin = vazut
                                If amax = "" Or vazut > amax Then amax = vazut
                                m = m.NextMatch
                            Loop
                            ' amef becomes NUI_min_max, for example "1234567890_0001_0015", which
                            ' the A4200 declaration branch later uses to find the matching record.
                            If caut <> 0 Then myDe.amef = caut & "_" & amin & "_" & amax
                            myDe.soft = "J"
                        End If

                        ' A receipt attached to an existing record (state 5) must agree on type,
                        ' company and, when the receipt gives one, month; otherwise the record
                        ' keeps its data and goes to state 32.
                        If myDe.stare_tip = 5 AndAlso (mtip <> myDe.tip Or (mluna <> myDe.luna And mluna <> "") Or mcui <> myDe.cui) Then
                            myDe.stare_tip = 32
                            myDe.stare_text = "Recipisa nu coincide cu declarația"
                        Else
                            myDe.recip_id = mid
                            myDe.recip_data = mdt
                            myDe.tip = mtip
                            myDe.rect = mrec
                            If mluna <> "" Then myDe.luna = mluna
                            myDe.cui = mcui
                            ' R_MULTI_ receipts look for an earlier record of the same company and
                            ' type with month at or after this one and a smaller receipt id;
                            ' finding one yields state 22 quoting that id, otherwise state 4.
                            If sir.Contains("R_MULTI_") Then
                                Dim myinit = db.GetCollection(Of oDe)("de").Find(
                                    Builders(Of oDe).Filter.And(
                                        Builders(Of oDe).Filter.Eq("cui", myDe.cui),
                                        Builders(Of oDe).Filter.Eq("tip", myDe.tip),
                                        Builders(Of oDe).Filter.Gte("luna", mluna),
                                        Builders(Of oDe).Filter.Lt("recip_id", mid))).FirstOrDefault
                                If Not IsNothing(myinit) Then
                                    myDe.stare_tip = 22
                                    myDe.stare_text = "Recipisa conține erori. Inițială: " & myinit.recip_id
                                Else
                                    myDe.stare_tip = 4
                                    myDe.stare_text = "R_MULTI_INIT Caută recipisa inițială"
                                End If
                            ElseIf sir.Contains("ERORI:") Then
                                myDe.stare_tip = 22
                                myDe.stare_text = "Recipisa conține erori"
                            ElseIf sir.Contains("Există erori tehnice de validare") Then
                                myDe.stare_tip = 22
                                myDe.stare_text = "Recipisa: Există erori tehnice de validare"
                            ElseIf sir.Contains("ATENŢIONĂRI") Or sir.Contains("ATENTIONARI") Then
                                myDe.stare_tip = 21
                                myDe.stare_text = "Recipisa conține atenționări"
                            Else
                                myDe.stare_tip = 20
                                myDe.stare_text = "Recipisa OK"
                            End If
                        End If
                    Else
                        myDe.stare_tip = 32
                        myDe.stare_text = "Recipisa malformată"
                    End If
                ElseIf myDe.stare_tip = 5 Then
                    myDe.stare_tip = 32
                    myDe.stare_text = "Analiza recipisei a eșuat"
                ElseIf pdfext AndAlso sir.Contains("EXTRAS DE CONT" & vbLf & "Trezorerie") Then
                    ' Captures the statement time (hh:mm AM/PM), the date, the account number, the
                    ' TREZ code and the text after that code; Singleline lets the pattern span the
                    ' extracted lines.
                    Dim regmatch = New Regex("EXTRAS DE CONT.+data de: \d{2}\.\d{2}\.\d{4} (\d{2}\:\d{2} (?:AM|PM))\sla data: (\d{2}\.\d{2}\.\d{4})\sCONT (\d+) .+?(TREZ\d{3})([^\s]+)", RegexOptions.Singleline).Match(sir)
                    If regmatch.Success Then
                        Dim dt As Date = Date.ParseExact((regmatch.Groups(2).Value & " " & regmatch.Groups(1).Value), "dd.MM.yyyy hh:mm tt", Globalization.CultureInfo.InvariantCulture)
                        ' The statement entry is dated at noon on the day after the statement
                        ' date.
                        Dim dp As Date = dt.AddDays(1)
                        dp = New Date(dp.Year, dp.Month, dp.Day, 12, 0, 0)
                        Dim ic0 As String = regmatch.Groups(3).Value
                        Dim ic1 As String = regmatch.Groups(5).Value
                        ' icp counts the leading characters shared by the account number and the
                        ' text after the TREZ code; the rest of the account number is taken as the
                        ' CUI. Example: "999912345" and "9999XYZ" share 4 characters, so cui =
                        ' 12345.
                        Dim icp As Integer = 0
                        For j As Integer = 0 To Math.Min(ic0.Length, ic1.Length) - 1
                            If ic0(j) <> ic1(j) Then Exit For
                            icp += 1
                        Next
                        myDe.firma = "?"
                        myDe.cui = Long.Parse(ic0.Substring(icp))
                        myDe.luna = "----.--"
                        myDe.tip = "---"
                        ' u2access returns an empty string when the user may use the SPV area for
                        ' this company; any other text becomes the failure reason.
                        mind = u2access(myDe.usn, myDe.cui, "SPV", True)
                        If mind = "" Then
                            Dim strf As String = "extrasul pentru CUI " & myDe.cui & ", COD_TREZ " & regmatch.Groups(4).Value & ", din data " & dt.ToString("yyyy-MM-dd")
                            Dim bsp As IMongoCollection(Of oSp) = db.GetCollection(Of oSp)("sp")
                            ' A statement is inserted only once: any sp document whose detalii
                            ' starts with the same CUI, treasury code and date blocks a second
                            ' copy and yields a failure message.
                            If bsp.CountDocuments(Builders(Of oSp).Filter.Regex("detalii", New BsonRegularExpression("^" & strf))) = 0 Then
                                myDe.stare_text = "»Extras de cont"
                                myDe.stare_tip = 10
                                Dim oSpnou As New oSp With {
                                    ._id = ObjectId.GenerateNewId,
                                    .detalii = strf & " " & dt.ToString("HH:mm:ss"),
                                    .firma = myDe.firma,
                                    .cui = myDe.cui,
                                    .data = dp,
                                    .tip = "EXTRAS DE CONT",
                                    .file_PDF = myDe.file_PDF,
                                    .stare_tip = 20, ' "OK"
                                    .usn = myDe.usn}
                                ' The PDF now belongs to the new sp record, so it is detached from
                                ' the declaration; the reader is closed before the insert, and the
                                ' final Close at the bottom tolerates this.
                                myDe.file_PDF = Object0
                                myreader.Close()
                                bsp.InsertOne(oSpnou)
                            Else
                                mind = "Extrasul de cont există deja în SPV"
                            End If
                        End If
                    End If
                Else
                    Dim xmlfin As New XmlDocument    ' adr fisier xml, stare finala declaratie, adr fisier semnat
                    ' A universalCode form field containing J marks the file as produced by that
                    ' software, in the same way as the XFA tag above.
                    If myreader.AcroFields.Fields.Count > 0 Then
                        Dim myname As String = myreader.AcroFields.GetField("universalCode")
                        If Not IsNothing(myname) Then
                            If myname.Contains("J") Then myDe.soft = "J"
                        End If
                    End If
                    Try
                        Dim xmlstr As String = extract_xml(myreader)
                        ' extract_xml signals problems by returning text that starts with "!",
                        ' which becomes the failure reason; the same text is compared exactly
                        ' further down to detect a PDF without attached XML.
                        If Not xmlstr.StartsWith("!") Then
                            xmlfin.LoadXml(xmlstr)
                            ' The signed XML text is kept so the tail can upload it as _decl.xml
                            ' and hash it.
                            mysignedms = New MemoryStream(Encoding.UTF8.GetBytes(xmlstr))
                            analyse_xml(xmlfin, myDe)
                            ' For A4200, receipt data is taken from the newest record (highest
                            ' _id) of the same company and amef that has no PDF, falling back to
                            ' this record's own receipt values; these are copied onto every fiscal
                            ' day read below.
                            If pdfext AndAlso myDe.tip = "A4200" Then
                                Dim bde = db.GetCollection(Of oDe)("de")
                                Dim fbd = Builders(Of oDe).Filter
                                Dim mydei = bde.Find(fbd.And(
                                                    fbd.Eq("cui", myDe.cui),
                                                    fbd.Eq("amef", myDe.amef),
                                                    fbd.Eq(Of ObjectId)("file_PDF", Nothing))).Sort(Builders(Of oDe).Sort.Descending("_id")).FirstOrDefault
                                Dim irecip As Long = myDe.recip_id
                                Dim ddrecip As DateTime = myDe.recip_data
                                If Not IsNothing(mydei) Then
                                    irecip = mydei.recip_id
                                    ddrecip = mydei.recip_data
                                End If
                                ' Rebuilds the PDF's attachments as a ZIP of .p7b entries; entries
                                ' are added only while the record has no file_ZIP yet, and the
                                ' archive is saved only if something was added.
                                Using zip As ZipArchive = ZipArchive.Create
                                    Dim oNames As PdfDictionary = myreader.Catalog.GetAsDict(PdfName.NAMES)
                                    If Not oNames Is Nothing Then
                                        Dim oEmbeddedFiles As PdfDictionary = oNames.GetAsDict(PdfName.EMBEDDEDFILES)
                                        If Not oEmbeddedFiles Is Nothing Then
                                            Dim oFileArray As PdfArray = oEmbeddedFiles.GetAsArray(PdfName.NAMES)
                                            If Not IsNothing(oFileArray) Then
                                                ' The EmbeddedFiles name tree stores name/filespec
                                                ' pairs, so the loop steps by 2 and reads the
                                                ' filespec at i + 1.
                                                For i As Integer = 0 To oFileArray.Size - 1 Step 2
                                                    Dim oFileSpec As PdfDictionary = oFileArray.GetAsDict(i + 1)
                                                    Dim oEFSpec As PdfDictionary = oFileSpec.GetAsDict(PdfName.EF)
                                                    ' Prefers the Unicode (UF) embedded stream and falls
                                                    ' back to the plain F entry; the display name below
                                                    ' uses the same order.
                                                    Dim oPRStream As PRStream = PdfReader.GetPdfObject(oEFSpec.GetAsIndirectObject(PdfName.UF))
                                                    If IsNothing(oPRStream) Then oPRStream = PdfReader.GetPdfObject(oEFSpec.GetAsIndirectObject(PdfName.F))
                                                    Dim oFileBytes As Byte() = PdfReader.GetStreamBytes(oPRStream)
                                                    Dim nname As String = If(oFileSpec.GetAsString(PdfName.UF), oFileSpec.GetAsString(PdfName.F)).ToString
                                                    If nname.ToUpper.EndsWith(".XML") AndAlso myDe.file_ZIP = Object0 Then zip.AddEntry(IO.Path.GetFileNameWithoutExtension(nname) & ".p7b", New MemoryStream(oFileBytes))
                                                    If nname.ToUpper.EndsWith(".ZIP") Then
                                                        Dim lrz As New List(Of oRz) ' ramane goala ptr nrecip
                                                        Dim msz As New MemoryStream(oFileBytes)
                                                        msz.Position = 0
                                                        Try
                                                            ' Each inner archive entry is a PKCS#7 container:
                                                            ' its XML is unwrapped with extract_xmlpkcs,
                                                            ' analysed into a throw-away oDe, and analyse_amef
                                                            ' returns the fiscal day record in slot 0 and an
                                                            ' error text in slot 1.
                                                            Using rar As ZipArchive = ZipArchive.Open(msz)
                                                                For Each entry As ZipArchiveEntry In rar.Entries
                                                                    Dim es As Stream = entry.OpenEntryStream
                                                                    Dim ms2 As New MemoryStream
                                                                    es.CopyTo(ms2)
                                                                    ' Rewinding is needed because the same stream is
                                                                    ' later read by the outer ZIP's AddEntry; ToArray
                                                                    ' does not depend on the position.
                                                                    ms2.Position = 0
                                                                    xmlstr = extract_xmlpkcs(ms2.ToArray())
                                                                    If myDe.file_ZIP = Object0 Then zip.AddEntry(IO.Path.GetFileNameWithoutExtension(entry.Key) & ".p7b", ms2)
                                                                    If Not xmlstr.StartsWith("!") Then
                                                                        Try
                                                                            xmlfin = New XmlDocument
                                                                            xmlfin.LoadXml(xmlstr)
                                                                            Dim dn As New oDe
                                                                            analyse_xml(xmlfin, dn)
                                                                            Dim vzi = analyse_amef(xmlfin)
                                                                            If vzi(1) = "" Then
                                                                                If Not IsNothing(vzi(0)) Then
                                                                                    vzi(0).recip_id = irecip
                                                                                    vzi(0).recip_data = ddrecip
                                                                                    lrz.Add(vzi(0))
                                                                                End If
                                                                            Else
                                                                                ' Each failing entry overwrites mind, so only the
                                                                                ' last error is reported, and any error blocks all
                                                                                ' rz writes for this archive.
                                                                                mind = entry.Key & " " & vzi(1)
                                                                            End If
                                                                        Catch ex As Exception
                                                                            mind = entry.Key & " " & ex.Message
                                                                        End Try
                                                                    Else
                                                                        mind = entry.Key & " " & xmlstr
                                                                    End If
                                                                    es.Close()
                                                                Next
                                                            End Using
                                                        Catch ex As Exception
                                                            mind = ex.Message
                                                        End Try
                                                        msz.Close()
                                                        If mind = "" Then ' daca e ok scrie in bd
                                                            Dim bzi = db.GetCollection(Of oRz)("rz")
                                                            For Each nrz In lrz
                                                                nrz.cui = myDe.cui
                                                                ' Days already carrying a receipt id (recip_id > 0)
                                                                ' are left as they are; all others are upserted by
                                                                ' _id with the company set from the declaration.
                                                                If bzi.CountDocuments(Builders(Of oRz).Filter.And(Builders(Of oRz).Filter.Eq("_id", nrz._id), Builders(Of oRz).Filter.Gt("recip_id", 0))) = 0 Then
                                                                    bzi.ReplaceOne(Builders(Of oRz).Filter.Eq("_id", nrz._id), nrz, New ReplaceOptions With {.IsUpsert = True})
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                    If zip.Entries.Count > 0 Then
                                        myzipms = New MemoryStream
                                        zip.SaveTo(myzipms)
                                    End If
                                End Using
                            End If
                        Else
                            mind = xmlstr
                        End If
                    Catch ex As Exception
                        mind = ex.Message
                    End Try
                    ' This exact extract_xml message identifies a PDF without attached XML, which
                    ' is treated as a document to be signed or e-mailed instead of a failure.
                    If pdfext AndAlso mind = "!PDF nu conține fișier XML atașat" Then
                        Dim multim As Match = Nothing
                        ' PDFs whose text contains the reader download link keep the failure
                        ' message.
                        If Not sir.Contains("http://www.adobe.com/go/reader_download") Then   ' sa nu fie tiff scanat
                            mind = "" : Dim rez As String = "-"
                            ' tip holds the signature placement as page, x1, y1, x2, y2; -1 in
                            ' slot 0 means no signature, 0 in slot 0 alone means signature without
                            ' a fixed box.
                            Dim tip As Integer() = {-1, -1, -1, -1, -1}
                            Dim zimod As String = ""
                            Dim arefisaci As Boolean = False
                            ' The first acsig rule whose key (with middle dots turned into
                            ' periods) appears in the text supplies the amount, company, signature
                            ' placement and e-mail model; Exit For stops at that rule.
                            For Each aa In mySet.acsig
                                If sir.IndexOf(aa.Key.Replace("·", ".")) >= 0 Then
                                    If aa.Value.sumcrt >= 0 Then
                                        ' sumcrt is the zero-based index of the reo_accsum match
                                        ' to use. Example: sumcrt = 1 skips the first amount found
                                        ' and takes the second.
                                        Dim nrs As Integer = 0    ' cautam suma crt valida in caz ca sunt mai multe pe semnatura
                                        multim = reo_accsum.Match(sir)
                                        Do While multim.Success
                                            If nrs = aa.Value.sumcrt Then  ' am gasit suma in textul semnaturii
                                                Dim txt As String = multim.Groups(2).Captures(0).Value.ToString.Replace(" ", "")
                                                Dim txf As String = ""
                                                Dim val As Double = 0
                                                ' The character three places from the end is taken
                                                ' as the decimal separator. Examples: "1,234.56"
                                                ' drops commas to "1234.56"; "1.234,56" becomes
                                                ' "1234.56"; "1.234" has neither in that place and
                                                ' becomes "1234".
                                                If txt.Length > 3 Then
                                                    Dim sep As String = txt.Substring(txt.Length - 3, 1)
                                                    Select Case sep
                                                        Case "."
                                                            txt = txt.Replace(",", "")
                                                        Case ","
                                                            txt = txt.Replace(".", "").Replace(",", ".")
                                                        Case Else
                                                            txt = txt.Replace(".", "").Replace(",", "")
                                                    End Select
                                                End If
                                                ' The value is reformatted in Romanian style,
                                                ' "1234.56" giving "1.234,56"; if parsing fails rez
                                                ' becomes empty, and it is later passed to the
                                                ' e-mail as SUM.
                                                If Decimal.TryParse(txt, NumberStyles.Float, CultureInfo.InvariantCulture, val) Then
                                                    txf = val.ToString("#,##0.00", CultureInfo.CreateSpecificCulture("ro-RO"))
                                                End If
                                                rez = txf
                                                Exit Do
                                            End If
                                            nrs += 1
                                            multim = multim.NextMatch
                                        Loop
                                    End If
                                    ' For every text chunk, the last reo_acccif match that passes
                                    ' verif_cif is kept as a candidate CUI.
                                    For Each pz In myPdf.myPoints
                                        multim = reo_acccif.Match(pz.text)
                                        Dim cif As String = ""
                                        Do While multim.Success
                                            If verif_cif(multim.Groups(1).Captures(0).Value) Then cif = multim.Groups(1).Captures(0).Value
                                            multim = multim.NextMatch
                                        Loop
                                        If cif <> "" Then
                                            Dim tts2 As Integer() = {pz.firstX, pz.firstY, pz.lastX, pz.lastY}
                                            ' A candidate is accepted when its box shares one
                                            ' coordinate with the rule's cifpoz and the paired
                                            ' coordinate is within 50 units; the first accepted
                                            ' chunk sets company name and CUI.
                                            If (aa.Value.cifpoz(0) = tts2(0) AndAlso Math.Abs(aa.Value.cifpoz(1) - tts2(1)) < 50) _
                                                Or (aa.Value.cifpoz(1) = tts2(1) AndAlso Math.Abs(aa.Value.cifpoz(0) - tts2(0)) < 50) _
                                                Or (aa.Value.cifpoz(2) = tts2(2) AndAlso Math.Abs(aa.Value.cifpoz(3) - tts2(3)) < 50) _
                                                Or (aa.Value.cifpoz(3) = tts2(3) AndAlso Math.Abs(aa.Value.cifpoz(2) - tts2(2)) < 50) Then
                                                myDe.firma = aa.Value.nume
                                                myDe.cui = cif
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If aa.Value.signkey = "Da" Then
                                        tip(0) = 0
                                    ElseIf aa.Value.signkey = "Fixă" Then
                                        ' A fixed signature is placed on the last page as a 140 by
                                        ' 35 box whose upper-left corner is the configured point.
                                        tip = {nrp, aa.Value.signpoz(0), aa.Value.signpoz(1), aa.Value.signpoz(0) + 140, aa.Value.signpoz(1) - 35}
                                    ElseIf aa.Value.signkey <> "Nu" Then
                                        ' Any other value than Da, Fixă or Nu is a caption to look
                                        ' for; the signature box goes next to the last chunk whose
                                        ' letters-only text equals it.
                                        tip(0) = 0
                                        ' sa cautam in PDF textul legendei pentru pozitia semnaturii
                                        For Each xpoz In myPdf.myPoints
                                            If Regex.Replace(xpoz.text, "[^a-zA-ZÀ-žȘ-ț\-\(\) ]", "").Trim = aa.Value.signkey Then
                                                Dim sx, sy, sw As Decimal
                                                ' For rotated text (firstX not below lastX) the
                                                ' coordinates are swapped and measured against the
                                                ' page height.
                                                If xpoz.firstX < xpoz.lastX Then
                                                    sx = xpoz.firstX
                                                    sy = xpoz.firstY
                                                    sw = myreader.GetPageSize(xpoz.page).Width
                                                Else
                                                    sx = xpoz.firstY
                                                    sy = myreader.GetPageSize(xpoz.page).Width - xpoz.firstX
                                                    sw = myreader.GetPageSize(xpoz.page).Height
                                                End If
                                                ' Keeps the 140-wide box on the page and its bottom
                                                ' above zero. Example: page width 595 and sx = 500
                                                ' gives Min(500, 450) = 450, box 450 to 590; sy = 20
                                                ' is raised to 40, box 40 down to 5.
                                                sx = Math.Min(sx, sw - 145)
                                                sy = Math.Max(sy, 40)
                                                tip = {xpoz.page, sx, sy, sx + 140, sy - 35}
                                            End If
                                        Next
                                    End If
                                    ' arefisaci marks that a rule matched, which suppresses the
                                    ' (IMPLICIT) fallback below.
                                    zimod = aa.Value.emodel : arefisaci = True
                                    Exit For
                                End If
                            Next
                            ' Without a CUI from the rules, digit runs of 2 to 13 characters in
                            ' the file name are tried in order and the first that passes verif_cif
                            ' is used.
                            If myDe.cui = 0 Then
                                multim = New Regex("[.\-\d]{0}(\d{2,13})[.\-\d]{0}").Match(myDe.filename)
                                Do While multim.Success
                                    If verif_cif(multim.Groups(1).Value) Then
                                        myDe.cui = multim.Groups(1).Value
                                        Exit Do
                                    End If
                                    multim = multim.NextMatch
                                Loop
                            End If
                            ' The (IMPLICIT) rule applies only when no rule matched and can set
                            ' just Da or Fixă placement and the e-mail model; the amount and
                            ' company stay as found.
                            If Not arefisaci AndAlso mySet.acsig.ContainsKey("(IMPLICIT)") Then    ' implicit
                                Dim aa = mySet.acsig.Item("(IMPLICIT)")
                                If aa.signkey = "Da" Then
                                    tip(0) = 0
                                ElseIf aa.signkey = "Fixă" Then
                                    tip = {nrp, aa.signpoz(0), aa.signpoz(1), aa.signpoz(0) + 140, aa.signpoz(1) - 35}
                                End If
                                If aa.emodel <> "" Then zimod = aa.emodel
                                aa = Nothing
                            End If
                            ' With a known CUI the PDF is either e-mailed (when a model was
                            ' chosen) or left waiting for signature; without one it is recorded
                            ' for an unknown company.
                            If myDe.cui > 0 Then
                                myDe.luna = "----.--"
                                myDe.tip = "---"
                                Dim cfg As oCf = bcf.Find(Builders(Of oCf).Filter.Eq("_id", myDe.cui)).FirstOrDefault
                                If Not IsNothing(cfg) Then
                                    myDe.firma = cfg.firma
                                    If zimod <> "" Then
                                        ' E-mailing needs Outbox access for this user and company;
                                        ' a non-empty answer becomes the failure reason.
                                        mind = u2access(myDe.usn, myDe.cui, "Outbox", True)
                                        If mind = "" Then
                                            myDe.stare_text = "»Transmitere pe email"
                                            myDe.stare_tip = 10
                                            If cfg.email <> "" Then
                                                ' The reader is closed here, before the queue entry
                                                ' is built; the final Close at the bottom tolerates
                                                ' an already closed reader.
                                                myreader.Close()
                                                Dim subi As String = ""
                                                Dim txti As String = ""
                                                Dim imp As Boolean = False
                                                ' The model whose key equals zimod always wins;
                                                ' otherwise a notification-category model is taken
                                                ' while no model flagged imp has been seen. Example:
                                                ' a notification model with imp False followed by
                                                ' another with imp True ends with the second.
                                                For Each md In mySet.htmsg
                                                    Dim mdc As String = md.Value.cat
                                                    If md.Key = zimod Or (mdc = "Email notificări" And Not imp) Then
                                                        subi = md.Value.subject
                                                        txti = md.Value.message
                                                        imp = md.Value.imp
                                                        If md.Key = zimod Then imp = True
                                                    End If
                                                Next
                                                If subi <> "" Then
                                                    ' Fills the template variables from the company
                                                    ' settings, plus SUM set to the amount found, or "-"
                                                    ' when no amount rule applied.
                                                    Dim m2v As New Dialog22.vars2vals(Me, cfg)
                                                    Dim dct As New Dictionary(Of String, String)
                                                    dct.Add("SUM", rez)
                                                    m2v.addvars(dct)
                                                    Dim sem = New oEt With {
                                                        ._id = ObjectId.GenerateNewId,
                                                        .dest = cfg.email,
                                                        .firma = cfg.firma,
                                                        .cui = cfg._id,
                                                        .tip = m2v.replace(subi, False),
                                                        .stare_tip = 3,
                                                        .stare_text = "Așteaptă transmiterea",
                                                        .mesaj = m2v.replace(txti, True),
                                                        .usn = myDe.usn}
                                                    ' A signature requirement puts the e-mail in state 1
                                                    ' instead of 3, so it waits for signing before
                                                    ' sending.
                                                    If tip(0) > -1 Then
                                                        sem.stare_text = "Așteaptă semnarea"
                                                        sem.stare_tip = 1
                                                    End If
                                                    ' The PDF moves to the e-mail attachment with its
                                                    ' signature box and is detached from the
                                                    ' declaration.
                                                    sem.attas.Add(New oAtt With {._id = myDe.file_PDF, .file = myDe.filename & ".pdf", .sign = tip})
                                                    myDe.file_PDF = Object0
                                                    Dim bet As IMongoCollection(Of oEt) = db.GetCollection(Of oEt)("et")
                                                    ' An unsent e-mail (state 1 or 3) to the same
                                                    ' company with the same subject absorbs the
                                                    ' attachment instead of a new message, and takes the
                                                    ' lower of the two states.
                                                    Dim exista As oEt = bet.Find(Builders(Of oEt).Filter.And(Builders(Of oEt).Filter.Eq("cui", sem.cui), Builders(Of oEt).Filter.Eq("tip", sem.tip), Builders(Of oEt).Filter.In(Of Integer)("stare_tip", {1, 3}))).FirstOrDefault
                                                    If Not IsNothing(exista) Then
                                                        If sem.stare_tip < exista.stare_tip Then exista.stare_tip = sem.stare_tip : exista.stare_text = sem.stare_text
                                                        exista.attas.Add(sem.attas(0))
                                                        bet.ReplaceOne(Builders(Of oEt).Filter.Eq("_id", exista._id), exista)
                                                    Else
                                                        bet.InsertOne(sem)
                                                    End If
                                                Else
                                                    myDe.stare_text = "Trimitere email eșuată: niciun model tip ""Email notificări"" definit în Accesorii > Setări aplicație > Mesaje"
                                                End If
                                            Else
                                                myDe.stare_text = "Trimitere email eșuată: adresă email firmă nedefinită"
                                            End If
                                        End If
                                    Else
                                        ' Without an e-mail model the PDF waits for signature;
                                        ' soft carries the placement as text, for example
                                        ' "3,450,40,590,5", or stays empty when none is needed.
                                        myDe.luna = "----.--"
                                        myDe.tip = "SIGN"
                                        myDe.soft = ""
                                        If tip(0) > -1 Then myDe.soft = String.Join(",", tip)
                                        myDe.stare_text = "Așteaptă semnarea"
                                        myDe.stare_tip = 1
                                    End If
                                Else
                                    ' An unknown CUI is reported in the status text and cleared.
                                    myDe.stare_text = "Trimitere email eșuată: firmă neidentificată (" & myDe.cui & ")"
                                    myDe.cui = 0
                                End If
                            Else
                                myDe.cui = 0
                                myDe.firma = "Necunoscut"
                                myDe.luna = "----.--"
                                myDe.tip = "SIGN"
                                myDe.soft = ""
                                If tip(0) > -1 Then myDe.soft = String.Join(",", tip)
                                myDe.stare_text = "Așteaptă semnarea"
                                myDe.stare_tip = 1
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf myDe.file_XML <> Object0 Then    ' JSON are bin chunks
            ' The XML branch reads the whole document from GridFS; analyse_xml fills myDe, and
            ' soft is forced to J.
            tdf = "xml"
            ' Files over 104857600 bytes go through a temporary file, and the start time is
            ' written to the database at once so the record shows progress during the long
            ' analysis.
            If db.GetCollection(Of GridFSFileInfo)("fs.files").Find(Builders(Of GridFSFileInfo).Filter.Eq(Of ObjectId)("_id", myDe.file_XML)).FirstOrDefault.Length > 104857600 Then
                db.GetCollection(Of oDe)("de").UpdateOne(Builders(Of oDe).Filter.Eq("_id", myDe._id), Builders(Of oDe).Update.Set("stare_text", "Analiza a început la " & Date.Now.ToString("HH:mm")))
                Dim xmlpath As String = AppData & "temp\" & myDe._id.ToString & ".xml"
                Using sw As New FileStream(xmlpath, FileMode.Create)
                    myfs.DownloadToStream(myDe.file_XML, sw)
                    ' Closing the stream before loading flushes the download to disk so
                    ' loadxmlfromfile sees the complete file; the temp file is deleted afterwards.
                    sw.Close()
                    Try
                        Dim nxml = loadxmlfromfile(xmlpath, myDe)
                        myDe.soft = "J"    ' asemanator cu modul in care e semnat un PDF Adobe
                        analyse_xml(nxml, myDe)
                        nxml = Nothing
                    Catch ex As Exception
                        mind = " XML: " & ex.Message
                    End Try
                End Using
                File.Delete(xmlpath)
            Else
                Using ms As New MemoryStream
                    myfs.DownloadToStream(myDe.file_XML, ms)
                    Try
                        Dim nxml = loadxmlfromstream(ms, myDe, Nothing, Nothing)
                        myDe.soft = "J"    ' asemanator cu modul in care e semnat un PDF Adobe
                        analyse_xml(nxml, myDe)
                        nxml = Nothing
                    Catch ex As Exception
                        mind = " XML: " & ex.Message
                    End Try
                    ms.Close()
                End Using
            End If
        ElseIf myDe.file_ZIP <> Object0 Then
            tdf = "zip"
            Dim msz As New MemoryStream
            myfs.DownloadToStream(myDe.file_ZIP, msz)
            ' mind starts as a missing index file failure, cleared only by an A4200 entry; a later
            ' entry's error can set it again.
            mind = "Lipsește fișierul opis"
            Dim lrz As New List(Of oRz)
            Using rar As ZipArchive = ZipArchive.Open(msz)
                For Each entry As ZipArchiveEntry In rar.Entries
                    Dim e1 As Stream = entry.OpenEntryStream
                    Dim ms2 As New MemoryStream
                    e1.CopyTo(ms2)
                    ms2.Position = 0
                    Dim xmlstr As String = extract_xmlpkcs(ms2.ToArray())
                    ms2.Close()
                    If Not xmlstr.StartsWith("!") Then
                        Try
                            Dim nxml As New XmlDocument
                            nxml.LoadXml(xmlstr)
                            Dim dn As New oDe
                            analyse_xml(nxml, dn)
                            ' The A4200 entry defines the declaration: its data is copied into
                            ' myDe, the entry name becomes soft and the file name, and the record
                            ' waits for signature.
                            If dn.tip = "A4200" Then
                                mind = "" : myDe.tip = dn.tip : myDe.amef = dn.amef : myDe.cui = dn.cui : myDe.luna = dn.luna
                                myDe.stare_tip = 1 : myDe.stare_text = "Așteaptă semnarea" : myDe.soft = entry.Key : myDe.filename = IO.Path.GetFileNameWithoutExtension(entry.Key)
                            Else
                                Dim vzi = analyse_amef(nxml)
                                If vzi(1) = "" Then
                                    If Not IsNothing(vzi(0)) Then
                                        lrz.Add(vzi(0))
                                    End If
                                Else
                                    mind = entry.Key & " " & vzi(1)
                                End If
                            End If
                        Catch ex As Exception
                            mind = entry.Key & " " & ex.Message
                        End Try
                    Else
                        mind = entry.Key & " " & xmlstr
                    End If
                    e1.Close()
                Next
            End Using
            msz.Close()
            ' The collected fiscal days are written only when an A4200 entry put the record in
            ' state 1, again leaving days that already have a receipt id untouched.
            If myDe.stare_tip = 1 Then
                Dim bzi = db.GetCollection(Of oRz)("rz")
                Dim lidz As New List(Of String)
                For Each nrz In lrz
                    nrz.cui = myDe.cui
                    If bzi.CountDocuments(Builders(Of oRz).Filter.And(Builders(Of oRz).Filter.Eq("_id", nrz._id), Builders(Of oRz).Filter.Gt("recip_id", 0))) = 0 Then
                        bzi.ReplaceOne(Builders(Of oRz).Filter.Eq("_id", nrz._id), nrz, New ReplaceOptions With {.IsUpsert = True})
                    End If
                Next
            End If
        Else
            mind = "Niciun fișier în baza de date"
        End If
        ' Common tail for every branch that ended without an error.
        If mind = "" Then
            If myDe.firma.Length < 2 Then myDe.firma = "?"
            ' A six-character month such as "2023.6" is padded to "2023.06" before luna_dec;
            ' anything not seven characters afterwards becomes "????.??".
            If myDe.luna.Length = 6 Then myDe.luna = myDe.luna.Replace(".", ".0")
            myDe.luna = luna_dec(myDe.luna)
            If myDe.luna.Length <> 7 Then myDe.luna = "????.??"
            If myDe.tip <> "SIGN" Then
                myDe.tip = tipcorect(myDe.tip)
                ' A record without company, month or a recognised type goes to state 10 for 30
                ' days; if no earlier step left a specific status text, it is reported as an
                ' unrecognised file.
                If myDe.cui = 0 Or myDe.luna = "????.??" Or myDe.tip = "???" Then
                    myDe.stare_tip = 10
                    If myDe.stare_text = "" Or myDe.stare_text.StartsWith("Așteaptă") Then mind = "Fișier nerecunoscut"
                    myDe.time_stop = Date.Now.AddDays(30)
                    myDe.firma = "-"
                ElseIf nrrec <> 2 AndAlso myDe.stare_tip <> 10 Then
                    ' Derived streams are uploaded only for GridFS-sourced declarations that are
                    ' neither receipts nor already in state 10.
                    If pdfext AndAlso Not IsNothing(myxfams) Then
                        ' An existing GridFS file is deleted once its replacement is uploaded,
                        ' so the old one is not left behind.
                        Dim oldXfa = myDe.file_XFA
                        myDe.file_XFA = myfs.UploadFromStream(myDe._id.ToString & "_decl.date.xml", myxfams)
                        If oldXfa <> Object0 Then myfs.Delete(oldXfa)
                        myxfams.Close()
                    End If
                    ' A4200 declarations keep only the ZIP; for the others the signed XML is
                    ' stored and hashed.
                    If pdfext AndAlso Not IsNothing(mysignedms) AndAlso myDe.tip <> "A4200" Then
                        Dim oldXml = myDe.file_XML
                        mysignedms.Position = 0
                        myDe.file_XML = myfs.UploadFromStream(myDe._id.ToString & "_decl.xml", mysignedms)
                        If oldXml <> Object0 Then myfs.Delete(oldXml)
                        myDe.file_hash = gethash(mysignedms)
                        mysignedms.Close()
                    End If
                    If pdfext AndAlso Not IsNothing(myzipms) Then
                        Dim oldZip = myDe.file_ZIP
                        myzipms.Position = 0
                        myDe.file_ZIP = myfs.UploadFromStream(myDe._id.ToString & "_decl.zip", myzipms)
                        If oldZip <> Object0 Then myfs.Delete(oldZip)
                        myzipms.Close()
                    End If
                    ' A new analysis clears the payment and notification links, so follow-up
                    ' messages are produced again for this version.
                    myDe.email_pl_id = Object0
                    myDe.sms_pl_id = Object0
                    myDe.email_de_id = Object0
                    myDe.pl_data = Nothing
                    If myDe.soft = "" Then myDe.soft = "A"
                    ' Only records not yet in a state are advanced: a signed GridFS PDF goes to
                    ' verification (2) when mySet.verifde is set, otherwise straight to
                    ' decl_pregatire; unsigned ones wait for signature (1); a signed PDF read from
                    ' disk goes to 3.
                    If myDe.stare_tip = 0 Then
                        If pdfext Then
                            myDe.time_start = Date.Now
                            If semnu Then
                                If mySet.verifde Then
                                    myDe.stare_tip = 2
                                    myDe.stare_text = "Așteaptă verificarea"
                                Else
                                    decl_pregatire(myDe)
                                End If
                            Else
                                myDe.stare_tip = 1
                                myDe.stare_text = "Așteaptă semnarea"
                            End If
                        ElseIf semnu Then   ' sigur e JSON
                            myDe.stare_tip = 3
                        End If
                    End If
                End If
                ' The company name is taken from cf; an unknown CUI over 13 digits with a usable
                ' name is added to cf, copying the template document with _id -1 when it exists.
                If pdfext Then
                    Dim mff = bcf.Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", myDe.cui)).FirstOrDefault
                    If Not IsNothing(mff) Then
                        myDe.firma = mff.firma
                    ElseIf myDe.cui > 1000000000000 AndAlso myDe.firma.Length > 1 Then
                        Dim mopt As oCf = bcf.Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", -1)).FirstOrDefault
                        If IsNothing(mopt) Then mopt = New oCf
                        mopt._id = myDe.cui
                        mopt.firma = myDe.firma
                        mopt.usn = myDe.usn
                        bcf.InsertOne(mopt)
                    End If
                    ' A receipt read from file_PDF is moved into file_recip unless that slot is
                    ' already filled.
                    If nrrec = 2 AndAlso myDe.stare_tip <> 10 AndAlso myDe.file_recip = Object0 Then myDe.file_recip = myDe.file_PDF : myDe.file_PDF = Object0
                    ' Access to the declarations area is checked last; a refusal turns the whole
                    ' analysis into a failure below.
                    If mind = "" Then mind = u2access(myDe.usn, myDe.cui, "Declarații", True)
                End If
            End If
        End If
        ' Any failure overrides the state with 10 and names the file with the extension of the
        ' branch that ran.
        If mind <> "" Then
            myDe.stare_tip = 10
            myDe.stare_text = "Analiza fișierului " & myDe.filename & "." & tdf & " a eșuat: " & mind
            ' Clearing time_start lets the record be analysed again later.
            myDe.time_start = Nothing  ' ca sa se reanalizeze, eventual, la repornire
        End If
        ' States 1–3 expire after one day, 20 and 21 never, every other state after 30 days.
        Select Case myDe.stare_tip
            Case 1, 2, 3
                myDe.time_stop = Date.Now.AddDays(1)    ' in cazul unor aparitii de blocaje, punem stop quiet dupa o zi; daca e NewId, blocheaza logon
            Case 20, 21
                myDe.time_stop = Nothing
            Case Else
                myDe.time_stop = Date.Now.AddDays(30)
        End Select
        ' The reader may already be closed by the statement or e-mail branch, so Close errors are
        ' ignored.
        If Not IsNothing(myreader) Then
            Try
                myreader.Close()
            Catch ex As Exception
            End Try
        End If

    End Sub

End Class
