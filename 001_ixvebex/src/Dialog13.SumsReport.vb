' Runs as a BackgroundWorker DoWork handler that builds a per-company sums report for one month or
' one whole year and writes it as a PDF and an XLSX file. It turns the period into UTC bounds and
' loads records from MongoDB collections "fa", "de" or "rz". It groups those records by company
' code into dictionaries, then walks the shared company dictionary cfs, keeping only keys present
' in sels. For each kept company it fills an oRsu with one oRst per row key, each holding
' per-month oRsl values that are then summed. Companies with at least one row are sorted by name
' and written to a PDF table and to an Excel table with a totals row. Progress goes out through
' bgw.ReportProgress, and e.Result ends as an empty string or as the message of a failed file
' write.
Imports IO = System.IO
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Globalization
Imports OfficeOpenXml.Table
Imports OfficeOpenXml
Imports System.Xml
Imports MongoDB.Driver.GridFS
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports ixvebex.proces

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.Argument must be an object array: index 0 is the proces instance, 1 the period text
    ''' ("yyyy" or "yyyy.MM"), 2 the report kind that selects which branches below run, and 3 the
    ''' title text shown on top of the PDF.
    ''' </summary>
    Private Sub sume_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim par As Object = e.Argument
        Dim p As proces = par(0)
        Dim p1 As String = par(1)
        Dim tipRaport As String = par(2)
        Dim firma As String = par(3)
        ' rf is a shared base path ending in a dot, so "pdf" and "xlsx" are appended later to name
        ' the two output files.
        rf = p.outfolder(False) & "raport_sume_" & p.timest(Date.Now) & "."
        Dim D As New Document
        ' Registers the Windows font folder so FontFactory can resolve "Arial"; the Identity-H
        ' encoding lets Romanian diacritics in labels and company names render.
        FontFactory.RegisterDirectory(System.Environment.GetEnvironmentVariable("windir") & "\Fonts")
        Dim f10 As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
        ' Style 1 is bold in iTextSharp; this 9pt bold font is used only for the table header
        ' cells.
        Dim f12 As Font = FontFactory.GetFont("Arial", "Identity-H", 9, 1)
        Dim f8 As Font = FontFactory.GetFont("Arial", "Identity-H", 8)
        ' Small gray font for the timestamp line under the title.
        Dim f6 As Font = FontFactory.GetFont("Arial", "Identity-H", 6, 0, New BaseColor(System.Drawing.Color.Gray))
        Dim s As New ExcelPackage
        Dim dStart As Date = Nothing
        Dim dEnd As Date = Nothing
        ' p1L and p2L bound the string field "luna" of "de" records; for a month both equal p1, so
        ' the Gte/Lte pair matches exactly that month.
        Dim p1L As String = p1
        Dim p2L As String = p1
        If p1.Length = 4 Then
            ' Year period: "2023" gives the range 2023-01-01 to 2024-01-01 (upper bound
            ' exclusive), and the month bounds become "2023.01" to "2023.12", which compare
            ' correctly as strings because months are zero-padded.
            dStart = Date.ParseExact(p1 & ".01.01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
            dEnd = dStart.AddYears(1)
            p1L = p1 & ".01"
            p2L = p1 & ".12"
        Else
            ' Month period: "2023.04" parses as 2023-04-01 and the exclusive end is 2023-05-01.
            dStart = Date.ParseExact(p1 & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
            dEnd = dStart.AddMonths(1)
        End If
        ' The parsed midnights are treated as times in p.ROtime and converted to UTC, so the date
        ' filters on "fact_data" and "data" compare against UTC instants; both bounds must be
        ' converted the same way.
        dStart = TimeZoneInfo.ConvertTime(dStart, p.ROtime, TimeZoneInfo.Utc)
        dEnd = TimeZoneInfo.ConvertTime(dEnd, p.ROtime, TimeZoneInfo.Utc)
        Dim pp As Integer = 0
        bgw.ReportProgress(0, {0, "Centralizare firme"})
        Dim re As New List(Of oRsu)
        Dim deN As oDe
        Dim rzN As oRz
        Dim oblig As String
        ' Records are grouped once by company code so the per-company loop below does dictionary
        ' lookups instead of one query per company.
        Dim cDe As New Generic.Dictionary(Of Long, List(Of oDe))
        Dim cRz As New Generic.Dictionary(Of Long, List(Of oRz))
        Dim cFa As New Generic.Dictionary(Of Long, List(Of oFa))
        ' GridFS bucket used to download the XML file each "de" record points to through file_XML.
        Dim fs As New GridFSBucket(p.db)
        ' Kinds containing "Facturi" ("Val.Facturi", "Nr.Facturi") need only invoices; every other
        ' kind loads "de" and "rz" instead, so cFa stays empty for them and cDe/cRz stay empty for
        ' invoice kinds.
        If tipRaport.Contains("Facturi") Then
            ' Invoices dated inside [dStart, dEnd) whose stare_tip equals 20.
            Dim faL = p.db.GetCollection(Of oFa)("fa").Find(Builders(Of oFa).Filter.And(
                Builders(Of oFa).Filter.Gte("fact_data", dStart),
                Builders(Of oFa).Filter.Lt("fact_data", dEnd),
                Builders(Of oFa).Filter.Eq("stare_tip", 20)
                )).ToList
            For Each fa In faL
                If Not cFa.ContainsKey(fa.cui) Then
                    cFa.Add(fa.cui, New List(Of oFa))
                End If
                cFa(fa.cui).Add(fa)
            Next
        Else

            Dim dec As IMongoCollection(Of oDe) = p.db.GetCollection(Of oDe)("de")
            Dim rzc As IMongoCollection(Of oRz) = p.db.GetCollection(Of oRz)("rz")
            ' Descending _id order matters only on recip_id ties: values are replaced below only
            ' when recip_id is strictly greater, so among records with equal recip_id for a month
            ' the one met first, with the highest _id, is kept.
            Dim deL = dec.Find(Builders(Of oDe).Filter.And(
                Builders(Of oDe).Filter.Gte("luna", p1L),
                Builders(Of oDe).Filter.Lte("luna", p2L),
                Builders(Of oDe).Filter.In("stare_tip", {20, 21})
                )).Sort(Builders(Of oDe).Sort.Descending("_id")).ToList
            For Each de In deL
                If Not cDe.ContainsKey(de.cui) Then
                    cDe.Add(de.cui, New List(Of oDe))
                End If
                cDe(de.cui).Add(de)
            Next
            ' "rz" records are filtered by their "data" date in the UTC range and summed later
            ' without any per-month selection.
            Dim rzL = rzc.Find(Builders(Of oRz).Filter.And(
                Builders(Of oRz).Filter.Gte("data", dStart),
                Builders(Of oRz).Filter.Lt("data", dEnd)
                )).ToList
            For Each rz In rzL
                If Not cRz.ContainsKey(rz.cui) Then
                    cRz.Add(rz.cui, New List(Of oRz))
                End If
                cRz(rz.cui).Add(rz)
            Next
        End If
        ' Every entry of cfs advances pp, including unselected ones, so the bar moves evenly over
        ' 0..95 and the last 5 percent is left for file generation; e.g. the 10th of 40 companies
        ' reports 9/40*95 = 21.375, passed on as 21. An empty cfs skips the loop, so the division
        ' never runs with a zero count.
        For Each kvp In cfs
            bgw.ReportProgress(pp / cfs.Count * 95, {0, kvp.Value.firma})
            pp += 1
            If Not sels.Contains(kvp.Key) Then Continue For
            ' Collects this company's rows; res is carried only into the Excel "Responsabil"
            ' column.
            Dim rsn As New oRsu With {.nume = kvp.Value.firma, .cui = kvp.Value._id, .res = kvp.Value.res}
            ' Reset per company; the "Salariați" branch relies on oblig still holding the key set
            ' inside its own loop.
            oblig = ""
            With rsn
                'Rapoarte cu valori pe luni (D301,...)
                If tipRaport = "" Or tipRaport = "AMEF" Then
                    If tipRaport <> "≠AMEF" Then
                        If cRz.ContainsKey(kvp.Value._id) Then
                            For Each rzN In cRz(kvp.Value._id)
                                Dim nui As Long = rzN.nui
                                oblig = nui.ToString
                                If Not .obes.ContainsKey(oblig) Then
                                    ' The label defaults to "AMEF" and takes the nue of a vector
                                    ' entry whose obe equals the key; if several match, the last
                                    ' one in the vector wins.
                                    Dim nue As String = "AMEF"
                                    For Each vec In kvp.Value.vector
                                        If vec.obe = oblig AndAlso vec.nue <> "" Then nue = vec.nue
                                    Next
                                    .obes.Add(oblig, New oRst With {.nue = nue})
                                End If
                                ' All records for a key are added into one bucket "X" instead of
                                ' being split by month, so the row total is the plain sum of totB.
                                If Not .obes(oblig).luns.ContainsKey("X") Then .obes(oblig).luns.Add("X", New oRsl)
                                .obes(oblig).luns("X").val += rzN.totB
                            Next
                        End If
                    End If
                End If
                ' Payment section: runs for an empty kind or any kind other than "AMEF". The inner
                ' test then keeps payments whose oblig equals the kind, or every payment for ""
                ' and "≠AMEF"; for kinds such as "CM" only payments whose oblig is literally that
                ' text match.
                If (tipRaport = "" Or tipRaport <> "AMEF") AndAlso cDe.ContainsKey(kvp.Value._id) Then
                    For Each deN In cDe(kvp.Value._id)
                        For Each plata In deN.plati
                            If plata.oblig <> "" AndAlso (plata.oblig = tipRaport Or tipRaport = "" Or tipRaport = "≠AMEF") Then
                                oblig = plata.oblig
                                If Not .obes.ContainsKey(oblig) Then
                                    Dim nue As String = ""
                                    ' Row label comes from p.trez_obl when the payment code is
                                    ' known there, otherwise it stays empty.
                                    If p.trez_obl.ContainsKey(plata.oblig) Then nue = p.trez_obl(plata.oblig).des
                                    .obes.Add(oblig, New oRst With {.nue = nue})
                                End If
                                If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                ' Per month only the declaration with the greatest recip_id
                                ' supplies the value, and it replaces rather than adds. E.g. April
                                ' declarations with recip_id 5 and 9 leave the value from 9. A
                                ' second payment with the same oblig in the same declaration finds
                                ' an equal recip_id and is ignored.
                                If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                    .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                    .obes(oblig).luns(deN.luna).val = plata.val
                                End If
                            End If
                        Next
                    Next
                End If
                ' Turnover and intra-EU acquisitions, read from the XML of D300 and D390
                ' declarations.
                If tipRaport = "CA/AIC" Then
                    If cDe.ContainsKey(kvp.Value._id) Then
                        For Each deN In cDe(kvp.Value._id)
                            Select Case deN.tip
                                Case "D300"
                                    oblig = deN.tip
                                    If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = "Cifra de afaceri (rd.1+2+3+4+9+10+11+13+14+16+17+18 col.1)"})
                                    If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                    ' Continue For moves to the next declaration because Select
                                    ' Case is not a loop; months already filled from an equal or
                                    ' newer recip_id are skipped before any download.
                                    If .obes(oblig).luns(deN.luna).recip_id >= deN.recip_id Then Continue For
                                    ' Download, parse or number errors are swallowed; recip_id is
                                    ' written only after a successful parse, so a failed newer
                                    ' file leaves the month open for an older declaration.
                                    Try
                                        Dim mStr As New MemoryStream
                                        Dim xml As New XmlDocument
                                        fs.DownloadToStream(deN.file_XML, mStr)
                                        ' The stream is rewound after the download, otherwise
                                        ' XmlDocument.Load would start reading at its end.
                                        mStr.Position = 0
                                        xml.Load(mStr)
                                        mStr.Close()
                                        Dim xn = xml.DocumentElement
                                        Dim val As Long = 0
                                        ' Adds the root attributes R{n}_1 for the listed row
                                        ' numbers and skips any that are absent; e.g. R1_1 = 1000
                                        ' and R9_1 = 250 give 1250.
                                        For Each cMan In {1, 2, 3, 4, 9, 10, 11, 13, 14, 16, 64, 65}
                                            If Not IsNothing(xn.Attributes("R" & cMan & "_1")) Then val += Long.Parse(xn.Attributes("R" & cMan & "_1").Value)
                                        Next
                                        .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                        .obes(oblig).luns(deN.luna).val = val
                                    Catch ex As Exception
                                    End Try
                                ' The value is the bazaA attribute of the first "rezumat" element;
                                ' if there is none, Item(0) is Nothing, the exception is caught
                                ' and the month keeps its earlier state.
                                Case "D390"
                                    oblig = deN.tip
                                    If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = "Achiziții intracomunitare de bunuri (bazaA)"})
                                    If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                    If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                        Try
                                            Dim mStr As New MemoryStream
                                            Dim xml As New XmlDocument
                                            fs.DownloadToStream(deN.file_XML, mStr)
                                            mStr.Position = 0
                                            xml.Load(mStr)
                                            mStr.Close()
                                            Dim xn = xml.DocumentElement
                                            .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                            .obes(oblig).luns(deN.luna).val = Long.Parse(xml.GetElementsByTagName("rezumat").Item(0).Attributes("bazaA").Value)
                                        Catch ex As Exception
                                        End Try
                                    End If
                            End Select
                        Next
                    End If
                End If
                ' Sponsorship amounts: D100 and D710 are merged under key "D100", and D101 and
                ' D101G under key "D101".
                If tipRaport = "Sponsor" Then
                    If cDe.ContainsKey(kvp.Value._id) Then
                        For Each deN In cDe(kvp.Value._id)
                            If deN.tip = "D100" Or deN.tip = "D710" Then
                                oblig = "D100"
                                If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = "Sponsorizări și burse acordate"})
                                If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                    Try
                                        Dim mStr As New MemoryStream
                                        Dim xml As New XmlDocument
                                        fs.DownloadToStream(deN.file_XML, mStr)
                                        mStr.Position = 0
                                        xml.Load(mStr)
                                        mStr.Close()
                                        Dim xn = xml.DocumentElement
                                        ' The root's namespace URI is bound to the prefix "xsi"
                                        ' because XPath cannot match elements in a default
                                        ' namespace without a prefix.
                                        Dim nsmgr As New XmlNamespaceManager(xml.NameTable)
                                        nsmgr.AddNamespace("xsi", xn.OwnerDocument.DocumentElement.NamespaceURI)
                                        Dim xf = xn.SelectSingleNode("xsi:obligatie[@cod_oblig='121']", nsmgr)
                                        ' Without an obligatie element whose cod_oblig is '121',
                                        ' the month is not marked, so an older declaration can
                                        ' still supply it.
                                        If Not IsNothing(xf) Then
                                            .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                            ' When both attributes exist, suma_spons_C wins
                                            ' because it is assigned second.
                                            If Not IsNothing(xf.Attributes("suma_spons")) Then .obes(oblig).luns(deN.luna).val = Long.Parse(xf.Attributes("suma_spons").Value)
                                            If Not IsNothing(xf.Attributes("suma_spons_C")) Then .obes(oblig).luns(deN.luna).val = Long.Parse(xf.Attributes("suma_spons_C").Value)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            If deN.tip = "D101" Or deN.tip = "D101G" Then
                                oblig = "D101"
                                If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = "Sponsorizări și burse acordate"})
                                If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                    Try
                                        Dim mStr As New MemoryStream
                                        Dim xml As New XmlDocument
                                        fs.DownloadToStream(deN.file_XML, mStr)
                                        mStr.Position = 0
                                        xml.Load(mStr)
                                        mStr.Close()
                                        Dim xn = xml.DocumentElement
                                        ' P431 is preferred and P43 is the fallback; with neither,
                                        ' the month stays unmarked.
                                        Dim att = xn.Attributes("P431")
                                        If IsNothing(att) Then att = xn.Attributes("P43")
                                        If Not IsNothing(att) Then
                                            .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                            .obes(oblig).luns(deN.luna).val = Long.Parse(att.Value)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Next
                    End If
                End If
                ' Employee count from D112 declarations; only the latest accepted month is kept.
                If tipRaport = "Salariați" Then
                    ' "-" marks that no D112 value was accepted for this company; otherwise it
                    ' holds the greatest "yyyy.MM" month seen.
                    Dim lSal As String = "-"
                    If cDe.ContainsKey(kvp.Value._id) Then
                        For Each deN In cDe(kvp.Value._id)
                            If deN.tip = "D112" Then
                                oblig = "D112"
                                Dim dL As New Date(deN.luna.Substring(0, 4), deN.luna.Substring(5, 2), 1)
                                If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = "Număr de salariați (Art.51 alin.(4) Cod fiscal)"})
                                If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                    ' salsD112 downloads and reads the declaration; only the first
                                    ' element of its result is used here.
                                    Dim val = salsD112(deN, fs)
                                    .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                    .obes(oblig).luns(deN.luna).val = val(0)
                                    If deN.luna > lSal Then lSal = deN.luna
                                End If
                            End If
                        Next
                    End If
                    ' Zeroes every month except the latest, so the sum at the end equals that
                    ' month's count. E.g. 12, 13 and 15 employees in January to March give 15, and
                    ' the label gets " (2023.03)". oblig still holds "D112" here because it was
                    ' set whenever lSal changed.
                    If lSal <> "-" Then
                        For Each kvplun In .obes(oblig).luns
                            If kvplun.Key <> lSal Then kvplun.Value.val = 0
                        Next
                        .obes(oblig).nue &= " (" & lSal & ")"
                    End If
                End If
                ' Benefits from D112 per-employee section E3: each entry maps "section|label" to
                ' the attribute name read from asiguratE3.
                If tipRaport = "Avantaje" Then
                    If cDe.ContainsKey(kvp.Value._id) Then
                        Dim plLst As New List(Of oPlata)
                        plLst.Add(New oPlata With {.buget = "8.2|Venituri asimilate salariilor, din care:", .oblig = "E3_59"})
                        plLst.Add(New oPlata With {.buget = "8.2.1|Indemnizații de delegare impozabile", .oblig = "E3_52"})
                        plLst.Add(New oPlata With {.buget = "8.2.2|Indemnizații de detașare impozabile", .oblig = "E3_53"})
                        plLst.Add(New oPlata With {.buget = "8.2.3|Indemnizații detașării transnaționale impozabile", .oblig = "E3_54"})
                        plLst.Add(New oPlata With {.buget = "8.2.4|Prestații suplimentare clauză mobilitate impozabile", .oblig = "E3_55"})
                        plLst.Add(New oPlata With {.buget = "8.2.5|Indemnizații de neconcurență", .oblig = "E3_56"})
                        plLst.Add(New oPlata With {.buget = "8.3|Avantaje în bani și în natură, din care:", .oblig = "E3_60"})
                        plLst.Add(New oPlata With {.buget = "8.3.01|Contravaloare tichete de masă", .oblig = "E3_10"})
                        plLst.Add(New oPlata With {.buget = "8.3.01.1|Contravaloare tichete de creșă", .oblig = "E3_72"})
                        plLst.Add(New oPlata With {.buget = "8.3.01.2|Contravaloare tichete cadou", .oblig = "E3_73"})
                        plLst.Add(New oPlata With {.buget = "8.3.01.3|Contravaloare tichete culturale", .oblig = "E3_74"})
                        plLst.Add(New oPlata With {.buget = "8.3.01.4|Contravaloare vouchere de vacanță", .oblig = "E3_75"})
                        plLst.Add(New oPlata With {.buget = "8.3.02|Avantaje primite de la terți", .oblig = "E3_57"})
                        plLst.Add(New oPlata With {.buget = "8.3.03|Primele de asigurare, serviciile medicale", .oblig = "E3_58"})
                        plLst.Add(New oPlata With {.buget = "8.3.04|Orice alte sume, avantaje în bani/natură", .oblig = "E3_44"})
                        plLst.Add(New oPlata With {.buget = "8.4|Venituri neimpozabile, din care:", .oblig = "E3_69"})
                        plLst.Add(New oPlata With {.buget = "8.4.01|Indemnizații de delegare neimpozabile", .oblig = "E3_62"})
                        plLst.Add(New oPlata With {.buget = "8.4.02|Indemnizații de detașare neimpozabile", .oblig = "E3_63"})
                        plLst.Add(New oPlata With {.buget = "8.4.03|Indemnizații detașări transnaționale nempozabile", .oblig = "E3_64"})
                        plLst.Add(New oPlata With {.buget = "8.4.04|Prestații suplimentare clauză de mobilitate", .oblig = "E3_65"})
                        plLst.Add(New oPlata With {.buget = "8.4.05|Avantaje drept la stock options plan", .oblig = "E3_66"})
                        plLst.Add(New oPlata With {.buget = "8.4.06|Contribuţii fond de pensii facultative", .oblig = "E3_67"})
                        plLst.Add(New oPlata With {.buget = "8.4.07|Prime de asigurare, serviciile medicale sub 400€", .oblig = "E3_71"})
                        plLst.Add(New oPlata With {.buget = "8.4.08|Contravaloare servicii turistice și/sau de tratament", .oblig = "E3_68"})
                        plLst.Add(New oPlata With {.buget = "8.4.09|Contravaloare abonamente sportive sub 400€", .oblig = "E3_76"})
                        plLst.Add(New oPlata With {.buget = "8.4.10|Contravaloarea hranei", .oblig = "E3_77"})
                        plLst.Add(New oPlata With {.buget = "8.4.11|Cazarea și contravaloarea chiriei", .oblig = "E3_78"})
                        plLst.Add(New oPlata With {.buget = "8.4.12|Sume activități în regim de telemuncă", .oblig = "E3_79"})
                        ' Each D112 row key is the section number before "|", so every section
                        ' becomes a row labelled "label (E3_xx)".
                        For Each deN In cDe(kvp.Value._id)
                            If deN.tip = "D112" Then
                                oblig = "8.2"
                                ' The "8.2" row is created first because its month recip_id is the
                                ' single marker deciding whether the whole declaration replaces
                                ' the month for all sections.
                                If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = plLst(0).buget.Split("|")(1) & " (" & plLst(0).oblig & ")"})
                                If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                    ' The marker is set before parsing, so a failed download
                                    ' leaves that month at zero for every section and blocks older
                                    ' declarations.
                                    .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                    ' Every section row gets the month and is zeroed, so a newer
                                    ' declaration replaces older values instead of adding to them.
                                    For Each deplat In plLst
                                        oblig = deplat.buget.Split("|")(0)
                                        If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = deplat.buget.Split("|")(1) & " (" & deplat.oblig & ")"})
                                        If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                        .obes(oblig).luns(deN.luna).val = 0
                                    Next
                                    Try
                                        Dim mStr As New MemoryStream
                                        Dim xml As New XmlDocument
                                        fs.DownloadToStream(deN.file_XML, mStr)
                                        mStr.Position = 0
                                        xml.Load(mStr)
                                        mStr.Close()
                                        Dim xn = xml.DocumentElement
                                        Dim nsmgr As New XmlNamespaceManager(xml.NameTable)
                                        nsmgr.AddNamespace("xsi", xn.OwnerDocument.DocumentElement.NamespaceURI)
                                        ' Walks each asigurat and each asiguratE3 under it, adding
                                        ' every listed attribute that is present. E.g. two
                                        ' employees with E3_10 of 200 and 150 put 350 into row
                                        ' 8.3.01 for that month.
                                        Dim xas = xn.SelectNodes("xsi:asigurat", nsmgr)
                                        For Each xasn As XmlNode In xas
                                            Dim xs = xasn.SelectNodes("xsi:asiguratE3", nsmgr)
                                            For Each xsn As XmlNode In xs
                                                For Each plat In plLst
                                                    oblig = plat.buget.Split("|")(0)
                                                    If Not IsNothing(xsn.Attributes(plat.oblig)) Then .obes(oblig).luns(deN.luna).val += Long.Parse(xsn.Attributes(plat.oblig).Value)
                                                Next
                                            Next
                                        Next
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Next
                    End If
                End If
                ' Counts medical leave entries: the number of asiguratD children summed over all
                ' asigurat elements of the newest D112 for each month.
                If tipRaport = "CM" Then
                    If cDe.ContainsKey(kvp.Value._id) Then
                        For Each deN In cDe(kvp.Value._id)
                            If deN.tip = "D112" Then
                                oblig = "CM"
                                If Not .obes.ContainsKey(oblig) Then .obes.Add(oblig, New oRst With {.nue = "Numărul de concedii medicale (Secțiunea D)"})
                                If Not .obes(oblig).luns.ContainsKey(deN.luna) Then .obes(oblig).luns.Add(deN.luna, New oRsl)
                                If .obes(oblig).luns(deN.luna).recip_id < deN.recip_id Then
                                    .obes(oblig).luns(deN.luna).recip_id = deN.recip_id
                                    ' Reset before parsing so a newer declaration replaces the
                                    ' count instead of adding to it; on a parse error the month
                                    ' stays at zero.
                                    .obes(oblig).luns(deN.luna).val = 0
                                    Try
                                        Dim mStr As New MemoryStream
                                        Dim xml As New XmlDocument
                                        fs.DownloadToStream(deN.file_XML, mStr)
                                        mStr.Position = 0
                                        xml.Load(mStr)
                                        mStr.Close()
                                        Dim xn = xml.DocumentElement
                                        Dim nsmgr As New XmlNamespaceManager(xml.NameTable)
                                        nsmgr.AddNamespace("xsi", xn.OwnerDocument.DocumentElement.NamespaceURI)
                                        Dim xas = xn.SelectNodes("xsi:asigurat", nsmgr)
                                        For Each xasn As XmlNode In xas
                                            Dim xa = xasn.SelectNodes("xsi:asiguratD", nsmgr)
                                            .obes(oblig).luns(deN.luna).val += xa.Count
                                        Next
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Next
                    End If
                End If
                ' Invoice value per invoice type and fact_mon pair, each pair on its own row, all
                ' summed into a single "-" bucket.
                If tipRaport = "Val.Facturi" Then
                    If cFa.ContainsKey(kvp.Value._id) Then
                        For Each rfa In cFa(kvp.Value._id)
                            oblig = "VF" & rfa.tip & "_" & rfa.fact_mon
                            If Not .obes.ContainsKey(oblig) Then
                                Dim nue As String = "Valoare facturi "
                                ' Only types "T" and "P" get a suffix; any other type keeps the
                                ' bare "Valoare facturi " label.
                                Select Case rfa.tip
                                    Case "T" : nue &= "trimise"
                                    Case "P" : nue &= "primite"
                                End Select
                                .obes.Add(oblig, New oRst With {.nue = nue})
                            End If
                            If Not .obes(oblig).luns.ContainsKey("-") Then .obes(oblig).luns.Add("-", New oRsl)
                            .obes(oblig).luns("-").val += rfa.fact_sum
                        Next
                    End If
                End If
                ' Invoice count per type, adding 1 per invoice into the single "-" bucket.
                If tipRaport = "Nr.Facturi" Then
                    If cFa.ContainsKey(kvp.Value._id) Then
                        For Each rfa In cFa(kvp.Value._id)
                            oblig = "NF" & rfa.tip
                            If Not .obes.ContainsKey(oblig) Then
                                Dim nue As String = "Numărul de facturi "
                                Select Case rfa.tip
                                    Case "T" : nue &= "trimise"
                                    Case "P" : nue &= "primite"
                                End Select
                                .obes.Add(oblig, New oRst With {.nue = nue})
                            End If
                            If Not .obes(oblig).luns.ContainsKey("-") Then .obes(oblig).luns.Add("-", New oRsl)
                            .obes(oblig).luns("-").val += 1
                        Next
                    End If
                End If
            End With
            ' Companies with no rows are left out of the report; each row's sum adds up all its
            ' month buckets.
            If rsn.obes.Count > 0 Then
                For Each kvpo In rsn.obes
                    For Each kvpl In kvpo.Value.luns
                        kvpo.Value.sum += kvpl.Value.val
                    Next
                Next
                re.Add(rsn)
            End If
        Next
        ' String.CompareTo uses the current culture, so diacritics in names sort by its rules.
        re.Sort(Function(x, y) x.nume.CompareTo(y.nume))
        bgw.ReportProgress(95, {0, "Generare raport"})
        Dim writer As PdfWriter = Nothing
        ' A4 with left/right margins of 30 and top/bottom margins of 20/30 points; this replaces
        ' the Document made at the start of the method.
        D = New Document(PageSize.A4, 30, 30, 20, 30)
        Try
            ' If the PDF file cannot be created, the message goes to e.Result and the method stops
            ' before the Excel file is built.
            writer = PdfWriter.GetInstance(D, New FileStream(rf & "pdf", FileMode.Create))
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try
        writer.PdfVersion = PdfWriter.VERSION_1_7
        D.AddTitle("Raport Sume")
        D.AddCreator("IxveBex")
        ' Page events are attached before Open so they apply from the first page.
        Dim oEvents As New proces.pdfevents
        writer.PageEvent = oEvents
        D.Open()

        ' Title reads "<firma> în anul 2023" for a year or "<firma> în luna 2023.04" for a month.
        Dim par1 As New Paragraph(firma & " în " & If(p1.Length = 4, "anul", "luna") & " " & p1, f10)
        par1.Alignment = Element.ALIGN_CENTER
        ' Relative column widths, one per header in sCol.
        Dim col() As Integer = {24, 12, 10, 43, 11}
        Dim sCol As New List(Of String)
        Dim colSum As String = "Sumă"
        ' Count-type report titles beginning with "Numărul" switch the value header to "Număr".
        If firma.StartsWith("Numărul") Then colSum = "Număr"
        sCol.AddRange({"Nume", "CIF", "Obiect", "Descriere", colSum})

        Dim pdft As New PdfPTable(col.Length)
        ' The header row repeats on every page.
        pdft.HeaderRows = 1
        pdft.SetWidths(col)
        pdft.WidthPercentage = 100
        pdft.DefaultCell.BorderColor = New BaseColor(System.Drawing.Color.Black)
        pdft.DefaultCell.Padding = 5
        For Each n In sCol
            Dim pc As New PdfPCell(New Phrase(n, f12))
            pc.MinimumHeight = 30
            pc.VerticalAlignment = Element.ALIGN_MIDDLE
            pdft.AddCell(pc)
        Next
        Dim r As Integer = 0
        For Each rs As oRsu In re
            r += 1
            Dim c As New PdfPCell(New Phrase(rs.nume, f8))
            c.VerticalAlignment = Element.ALIGN_MIDDLE
            ' Name and CIF cells span all of the company's rows, so each following row adds only
            ' three cells and the five-column grid stays aligned; every company in re has at least
            ' one row, so the span is at least 1.
            c.Rowspan = rs.obes.Count
            pdft.AddCell(c)
            c = New PdfPCell(New Phrase(rs.cui, f8))
            c.VerticalAlignment = Element.ALIGN_MIDDLE
            c.HorizontalAlignment = Element.ALIGN_RIGHT
            c.Rowspan = rs.obes.Count
            pdft.AddCell(c)
            For Each obe As KeyValuePair(Of String, oRst) In rs.obes
                c = New PdfPCell(New Phrase(obe.Key, f8))
                c.VerticalAlignment = Element.ALIGN_MIDDLE
                pdft.AddCell(c)
                c = New PdfPCell(New Phrase(obe.Value.nue, f8))
                c.VerticalAlignment = Element.ALIGN_MIDDLE
                pdft.AddCell(c)
                ' Values are shown with two decimals in the current culture, also for counts.
                c = New PdfPCell(New Phrase(obe.Value.sum.ToString("N2"), f8))
                c.VerticalAlignment = Element.ALIGN_MIDDLE
                c.HorizontalAlignment = Element.ALIGN_RIGHT
                pdft.AddCell(c)
            Next
        Next

        Dim par2 As New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), f6)
        par2.Alignment = Element.ALIGN_CENTER
        pdft.SpacingBefore = 10
        ' Order on the page: title, timestamp line, then the table.
        D.Add(par1)
        D.Add(par2)
        D.Add(pdft)
        D.Close()
        ' Sheet name is "Sume" plus the period, e.g. "Sume2023.04".
        Dim tbl As ExcelWorksheet = s.Workbook.Worksheets.Add("Sume" & p1)
        Dim oData As New List(Of Object)
        tbl.Row(1).Height = 30
        ' Excel gets a sixth column with the company's res value; headers go into row 1.
        sCol.Add("Responsabil")
        Dim c1 As Integer = 1
        For Each sc As String In sCol
            tbl.Cells(1, c1).Value = sc
            c1 += 1
        Next
        ' Data starts at row 2, one row per report row with the company name and CIF repeated.
        r = 2
        For Each rs In re
            For Each obe As KeyValuePair(Of String, oRst) In rs.obes
                oData.Clear()
                ' Order must match the headers in sCol so each value lands under its title.
                oData.AddRange(
                   {rs.nume,
                   rs.cui,
                   obe.Key,
                   obe.Value.nue,
                    obe.Value.sum,
                   rs.res
                   })
                c1 = 1
                For Each dat In oData
                    tbl.Cells(r, c1).Value = dat
                    c1 += 1
                Next
                r += 1
            Next
        Next
        ' Max(2, ...) makes the range include a row under the header even when re is empty,
        ' because an Excel table needs at least one data row.
        Using rng As ExcelRange = tbl.Cells(tbl.Dimension.Start.Row, tbl.Dimension.Start.Column, System.Math.Max(2, tbl.Dimension.End.Row), tbl.Dimension.End.Column)
            rng.Style.VerticalAlignment = Style.ExcelVerticalAlignment.Center
            Dim tblTabel As ExcelTable = tbl.Tables.Add(rng, "tbla")
            tblTabel.TableStyle = TableStyles.Light14
            tblTabel.ShowFilter = True
            tblTabel.ShowTotal = True
            ' Table column indexes are 0-based and worksheet columns 1-based, so Columns(4) and
            ' Column(5) are the same value column: its total is a Sum, while index 2 ("Obiect")
            ' shows a count of rows.
            tblTabel.Columns(0).TotalsRowLabel = "Total"
            tblTabel.Columns(2).TotalsRowFunction = RowFunctions.Count
            tblTabel.Columns(4).TotalsRowFunction = RowFunctions.Sum
            tbl.Column(5).Style.Numberformat.Format = "#,##0.00"
            rng.AutoFitColumns()
        End Using
        ' p.xlsxfit is applied to the package before SaveAs, so whatever it changes is written to
        ' the file.
        p.xlsxfit(s, "Raport Sume")
        Try
            ' A save failure returns its message after the PDF has already been written.
            s.SaveAs(New IO.FileInfo(rf & "xlsx"))
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try
        Process.Start(rf & format)
        bgw.ReportProgress(100, {0, "Gata"})
        ' An empty e.Result marks success, unlike the messages set on failure.
        e.Result = ""
    End Sub
End Class
