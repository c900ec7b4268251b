' Builds a monthly report on fiscal cash registers for the selected companies and writes it as a
' PDF and an Excel workbook. It runs as background-worker work. For each requested month it
' gathers every company's register list from its vector, adds that month's Z reports from the "rz"
' collection and the latest matching declaration from "de", and then sets a status for each
' register. One PDF document stays open across all months, with one set of pages per month, and
' one workbook gets two sheets per month. Both files are finished on the last month, and then the
' result file is launched.
Imports System.IO
Imports MongoDB.Driver
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports OfficeOpenXml.Style


Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The worker argument is an array: item 0 is the proces object that holds the database, item 1
    ''' is a year or year.month string, and item 2 is the due-term mode text. On a file error
    ''' e.Result receives the exception message.
    ''' </summary>
    Private Sub amef_bw(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim tla = e.Argument
        Dim proc As proces = tla(0)
        ' sluna and lluna bound the month loop; they default to a whole year, 1 through 12.
        Dim sluna As Integer = 1
        Dim lluna As Integer = 12
        Dim luna = tla(1).substring(0, 4)
        ' A 7-character value has two month digits at offsets 5 and 6; for example, a year
        ' followed by ".05" reports month 5 only.
        If tla(1).length = 7 Then
            sluna = Convert.ToInt32(tla(1).substring(5, 2))
            lluna = sluna
        End If

        Dim coll_rz As IMongoCollection(Of proces.oRz) = proc.db.GetCollection(Of proces.oRz)("rz")
        Dim coll_de As IMongoCollection(Of proces.oDe) = proc.db.GetCollection(Of proces.oDe)("de")

        ' rf ends with a dot so that the loops below can append "pdf" or "xlsx" to the same
        ' timestamped base name.
        rf = proc.outfolder(False) & "raport_amef_" & proc.timest(DateTime.Now) & "."

        Dim pdfDoc As New Document
        ' The fonts are loaded from the Windows font folder with Identity-H encoding, so
        ' diacritics in Romanian text render in the PDF.
        FontFactory.RegisterDirectory(System.Environment.GetEnvironmentVariable("windir") & "\Fonts")
        Dim F11 As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
        Dim F9B As Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
        Dim F8 As Font = FontFactory.GetFont("Arial", "Identity-H", 8)
        Dim F6G As Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New BaseColor(Color.Gray))

        ' pdfStream is declared outside the Try so the Finally block can dispose it even when a
        ' month fails partway through.
        Dim excel As New ExcelPackage()
        Dim pdfStream As FileStream = Nothing
        Try
        ' x lists the VAT-rate keys shown as columns; "T" is the key under which all rates are
        ' summed, so the last rate column is the all-rates total.
        Dim x As String() = {"0", "5", "9", "19", "T"}
        ' plam maps payment-method codes 1 to 9 to their letters; index 0 is a placeholder and is
        ' skipped.
        Dim plam As String() = {"", "C", "A", "N", "T", "B", "V", "R", "M", "L"}

        For iLuna As Integer = sluna To lluna
            Dim firstDayOfMonth As DateTime = DateTime.ParseExact(luna & "." & iLuna.ToString("D2") & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
            ' In this mode every processed month moves back by one, so requested month 1 reports
            ' December of the previous year.
            If tla(2) = "termen în" Then
                firstDayOfMonth = firstDayOfMonth.AddMonths(-1)
            End If
            ' slun uses the fixed-width yyyy.MM form, so the ordinal string comparisons against
            ' vector start and stop months below order correctly.
            Dim slun As String = firstDayOfMonth.ToString("yyyy.MM")
            Dim crtLunaIntreval = firstDayOfMonth.ToString("dd.MM.yyyy") + "-" + firstDayOfMonth.AddMonths(1).AddDays(-1).ToString("dd.MM.yyyy")
            Dim lastDayOfMonth = firstDayOfMonth.AddMonths(1).AddDays(-1).Day
            Dim fdow = firstDayOfMonth.DayOfWeek
            ' The local month boundaries are converted from proc.ROtime to UTC, which gives the
            ' half-open range [dfrom, dto) used in the Z-report query.
            Dim dfrom As DateTime = TimeZoneInfo.ConvertTime(firstDayOfMonth, proc.ROtime, TimeZoneInfo.Utc)
            Dim dto As DateTime = TimeZoneInfo.ConvertTime(firstDayOfMonth.AddMonths(1), proc.ROtime, TimeZoneInfo.Utc)

            Dim cft = 0
            Dim lrzc As New List(Of oRvz)

            bgw.ReportProgress(0, {0, "Centralizare firme"})
            For Each cf In cfs
                ' Company progress is scaled to 0–95%, leaving the rest for report generation; for
                ' example, the 10th of 40 companies gives 9/40·95 ≈ 21.
                bgw.ReportProgress(cft / cfs.Count * 95, {0, cf.Value.firma})
                cft += 1
                ' Every company in cfs advances the progress counter, but only keys contained in
                ' sels are aggregated.
                If sels.Contains(cf.Key) Then
                    Dim rzc As New oRvz With {.nume = cf.Value.firma, .cui = cf.Value._id}
                    With rzc
                        ' The "T" entry is added first, so every company starts with one entry and
                        ' a count above 1 means at least one register.
                        .amefs.Add("T", New oAmefs With {.nume = "Total"})
                        For Each v In cf.Value.vector
                            ' Only vector entries with cat 0 whose start..stop interval covers the
                            ' month are included, and an empty stop means still active. The first
                            ' entry per device number wins, and each such device starts as
                            ' Inexistentă until reports or a declaration change it.
                            If (v.cat = 0) AndAlso (v.luna_start <= slun) AndAlso ((v.luna_stop >= slun) Or (v.luna_stop = "")) AndAlso Not .amefs.ContainsKey(v.obe) Then
                                .amefs.Add(v.obe, New oAmefs With {.nume = v.obe, .stare = "Inexistentă"})
                                If Not (v.nue = "") Then
                                    .amefs(v.obe).nume = v.nue
                                End If
                            End If
                        Next
                        ' This collects the company's Z reports whose data lies in the month's UTC
                        ' range.
                        Dim rzs As List(Of proces.oRz) = coll_rz.Find(Builders(Of proces.oRz).Filter.And(Builders(Of proces.oRz).Filter.Eq(Of Long)("cui", cf.Value._id), Builders(Of proces.oRz).Filter.Gte(Of DateTime)("data", dfrom), Builders(Of proces.oRz).Filter.Lt(Of DateTime)("data", dto))).ToList()
                        For Each rz In rzs
                            ' A register that reports without appearing in the month's vector is
                            ' added and flagged nou; the PDF later colours such registers yellow.
                            If Not .amefs.ContainsKey(rz.nui) Then
                                .amefs.Add(rz.nui, New oAmefs With {.nume = rz.nui, .stare = "Inexistentă"})
                                .amefs(rz.nui).nou = True
                            End If
                            ' The day-of-month comes from the report time converted by
                            ' toRomanianTime, so a report shortly after UTC midnight may fall on a
                            ' different local day.
                            Dim zi As Integer = rz.data.toRomanianTime().Day
                            If Not .amefs(rz.nui).zias.ContainsKey(zi) Then .amefs(rz.nui).zias.Add(zi, New oZia)
                            With .amefs(rz.nui).zias(zi)
                                .zets += 1
                                ' Each report's recip_id <> 0 test is folded into the day's trs
                                ' with And, so one report with a zero recip_id marks that whole
                                ' day as not transmitted.
                                .trs = .trs And (rz.recip_id <> 0)
                            End With
                            With .amefs(rz.nui)
                                .zt += 1
                                .bonuri += rz.nrB
                                .total += rz.totB
                            End With
                            ' Every report is also added to the company's "T" entry, which
                            ' produces the total row of each company block.
                            With .amefs("T")
                                .zt += 1
                                .bonuri += rz.nrB
                                .total += rz.totB
                            End With
                            ' Each rate amount is accumulated four ways: per register and rate,
                            ' per register across rates ("T"), per company and rate, and per
                            ' company across rates. The buckets are created lazily before adding.
                            For Each cc In rz.coteZ
                                If Not .amefs(rz.nui).coteZ.ContainsKey(cc.Key) Then .amefs(rz.nui).coteZ.Add(cc.Key, New proces.oRzc)
                                If Not .amefs(rz.nui).coteZ.ContainsKey("T") Then .amefs(rz.nui).coteZ.Add("T", New proces.oRzc)
                                If Not .amefs("T").coteZ.ContainsKey(cc.Key) Then .amefs("T").coteZ.Add(cc.Key, New proces.oRzc)
                                If Not .amefs("T").coteZ.ContainsKey("T") Then .amefs("T").coteZ.Add("T", New proces.oRzc)

                                With .amefs(rz.nui).coteZ(cc.Key)
                                    .tva += cc.Value.tva
                                    .valOp += cc.Value.valOp
                                End With
                                With .amefs(rz.nui).coteZ("T")
                                    .tva += cc.Value.tva
                                    .valOp += cc.Value.valOp
                                End With
                                With .amefs("T").coteZ(cc.Key)
                                    .tva += cc.Value.tva
                                    .valOp += cc.Value.valOp
                                End With
                                With .amefs("T").coteZ("T")
                                    .tva += cc.Value.tva
                                    .valOp += cc.Value.valOp
                                End With
                            Next
                            ' Payment-method amounts are keyed by the report's codes; the output
                            ' later reads them with integer keys 1 to 9 matching plam.
                            For Each p In rz.pl
                                If Not .amefs(rz.nui).pl.ContainsKey(p.Key) Then .amefs(rz.nui).pl.Add(p.Key, 0)
                                If Not .amefs("T").pl.ContainsKey(p.Key) Then .amefs("T").pl.Add(p.Key, 0)
                                .amefs(rz.nui).pl(p.Key) += p.Value
                                .amefs("T").pl(p.Key) += p.Value
                            Next
                        Next
                        Dim amfPrec As New List(Of String)
                        ' This fetches the single declaration of type F4109 for this company and
                        ' month with stare_tip 20 or 21. When several exist, the one with the
                        ' highest recip_id is used.
                        Dim de13 As proces.oDe = coll_de.Find(Builders(Of proces.oDe).Filter.And(Builders(Of proces.oDe).Filter.Eq(Of Long)("cui", rzc.cui), Builders(Of proces.oDe).Filter.Eq(Of String)("tip", "F4109"), Builders(Of proces.oDe).Filter.Eq(Of String)("luna", slun), Builders(Of proces.oDe).Filter.In(Of Integer)("stare_tip", New Integer() {20, 21}))).Sort(Builders(Of proces.oDe).Sort.Descending("recip_id")).FirstOrDefault
                        If Not IsNothing(de13) Then
                            ' The amef field is a comma-separated list; only 10-character items
                            ' are taken as register numbers, and other lengths are ignored.
                            For Each a As String In de13.amef.Split(",")
                                If a.Length = 10 Then
                                    Dim lan As Long = Int64.Parse(a)
                                    If Not amfPrec.Contains(lan) Then amfPrec.Add(lan)
                                    If Not .amefs.ContainsKey(lan) Then .amefs.Add(lan, New oAmefs With {.nume = lan, .nou = True})
                                    ' Declared registers start as Neutilizată; the status pass
                                    ' below can still turn them into Transmisă if they reported on
                                    ' every day.
                                    .amefs(lan).stare = "Neutilizată"
                                End If
                            Next
                        End If
                        ' Final status: a register with reports becomes Transmisă only if each
                        ' reported day has trs set, and otherwise keeps its earlier status. A
                        ' register with no reports becomes Neutilizată if the declaration listed
                        ' it.
                        For Each amf In .amefs
                            If Not (amf.Key = "T") Then
                                If amf.Value.zias.Count > 0 Then
                                    Dim ltrs = True
                                    For Each z In amf.Value.zias
                                        ltrs = ltrs And z.Value.trs
                                    Next
                                    If ltrs Then amf.Value.stare = "Transmisă"
                                Else
                                    If amfPrec.Contains(amf.Key) Then amf.Value.stare = "Neutilizată"
                                End If
                            End If
                        Next
                    End With
                    ' Companies that end with only the "T" entry have neither vector registers,
                    ' reports nor declared registers, so they are left out of both files.
                    If rzc.amefs.Count > 1 Then lrzc.Add(rzc)
                End If
            Next
            bgw.ReportProgress(95, {0, "Generare raport"})
            ' The first month creates and opens the landscape A4 document; later months only start
            ' a new page in the same document, which stays open until the last month.
            If iLuna = sluna Then
                pdfDoc = New Document(PageSize.A4.Rotate(), 30, 30, 20, 30)

                Dim writer As PdfWriter
                Try
                    pdfStream = New FileStream(rf + "pdf", FileMode.Create)
                    writer = PdfWriter.GetInstance(pdfDoc, pdfStream)
                Catch ex As Exception
                    ' Returning here still runs the Finally block, which disposes the workbook and
                    ' any opened stream, but it skips launching the file.
                    e.Result = ex.Message
                    Exit Sub
                End Try
                writer.PdfVersion = PdfWriter.VERSION_1_7
                pdfDoc.AddTitle("Raport AMEF")
                pdfDoc.AddCreator("IxveBex")
                Dim events As New proces.pdfevents
                writer.PageEvent = events
                pdfDoc.Open()
            Else
                pdfDoc.NewPage()
            End If
            Dim titlu_p As New Paragraph("Raport case de marcat AMEF " + crtLunaIntreval, F11)
            titlu_p.Alignment = Element.ALIGN_CENTER
            ' The array holds x.Length + 7 relative widths: 4 identity columns, one column per
            ' rate key and 3 trailing columns. With 5 keys, cw = Round(35/5) = 7.
            Dim wCols = New Integer(x.Length + 6) {}
            wCols(0) = 17 : wCols(1) = 6 : wCols(2) = 7 : wCols(3) = 5
            Dim cw As Double = Math.Round(35 / x.Length)
            For i As Integer = 4 To x.Length + 3
                wCols(i) = CInt(cw)
            Next
            Dim i4 As Integer = 4 + x.Length
            wCols(i4) = 9 : wCols(i4 + 1) = 6 : wCols(i4 + 2) = 10

            Dim tabl As New PdfPTable(wCols.Length)
            ' The first row is the header and repeats on each PDF page the table spans.
            tabl.HeaderRows = 1
            tabl.SetWidths(wCols)
            tabl.WidthPercentage = 100

            tabl.DefaultCell.BorderColor = New BaseColor(Color.Black())
            tabl.DefaultCell.Padding = 5

            Dim cel2 As PdfPCell = New PdfPCell(New Phrase("Nume", F9B))
            cel2.MinimumHeight = 30 : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("CIF", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("AMEF", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Bonuri" + Environment.NewLine + "Z-uri", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            For Each col As String In x
                Dim col2 = col + "%"
                If col = "T" Then col2 = "tot"
                cel2 = New PdfPCell(New Phrase("Bază " + col2 + Environment.NewLine + "TVA " + col2, F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            Next
            cel2 = New PdfPCell(New Phrase("Total", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Medie / bon", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Metodă de plată", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)

            Dim rowFtr = 0
            For Each cf In lrzc
                rowFtr += 1
                cel2 = New PdfPCell(New Phrase(cf.nume, F8))
                ' The name and CIF cells span cf.amefs.Count rows, one per register plus the
                ' company "T" row, which is printed last under the same name.
                cel2.MinimumHeight = 20 : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.Rowspan = cf.amefs.Count : tabl.AddCell(cel2)
                cel2 = New PdfPCell(New Phrase(cf.cui, F8))
                cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_RIGHT : cel2.Rowspan = cf.amefs.Count : tabl.AddCell(cel2)
                For Each amf In cf.amefs
                    cel2 = New PdfPCell(New Phrase(amf.Value.nume, F8)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
                    cel2 = New PdfPCell(New Phrase(amf.Value.bonuri & Environment.NewLine & amf.Value.zt, F8))
                    cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_RIGHT : tabl.AddCell(cel2)
                    For Each col As String In x
                        Dim cell As String = ""
                        ' A rate cell shows base over VAT only for a nonzero value; the base is
                        ' value minus VAT. For example, valOp 119 and tva 19 print "100.00" above
                        ' "19.00".
                        If amf.Value.coteZ.ContainsKey(col) Then
                            If Not (amf.Value.coteZ(col).valOp = 0) Then
                                cell = (amf.Value.coteZ(col).valOp - amf.Value.coteZ(col).tva).ToString("N2") + Environment.NewLine + amf.Value.coteZ(col).tva.ToString("N2")
                            End If
                        End If
                        cel2 = New PdfPCell(New Phrase(cell, F8))
                        cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_RIGHT : tabl.AddCell(cel2)
                    Next
                    cel2 = New PdfPCell(New Phrase(amf.Value.total.ToString("N2"), F8))
                    cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_RIGHT : tabl.AddCell(cel2)
                    Dim med As Decimal = 0
                    ' The average per receipt stays 0 when there are no receipts; otherwise, for
                    ' example, total 250 over 8 receipts prints 31.25.
                    If amf.Value.bonuri > 0 Then med = Math.Round(amf.Value.total / amf.Value.bonuri, 2)
                    cel2 = New PdfPCell(New Phrase(med.ToString("N2"), F8))
                    cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_RIGHT : tabl.AddCell(cel2)
                    Dim pmo As String = ""
                    ' Only nonzero methods are listed, one "letter:amount" line each, in code
                    ' order 1 to 9.
                    For pm As Integer = 1 To plam.Length - 1
                        If amf.Value.pl.ContainsKey(pm) Then
                            If Not (amf.Value.pl(pm) = 0) Then
                                pmo += plam(pm) + ":" + amf.Value.pl(pm).ToString("N2") + Environment.NewLine
                            End If
                        End If
                    Next
                    cel2 = New PdfPCell(New Phrase(pmo, F8))
                    cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
                Next
            Next
            Dim pt As Paragraph
            pt = New Paragraph("BelriLix . " & DateTime.Now.ToString("dd.MM.yyyy HH:mm"), F6G)
            pt.Alignment = Element.ALIGN_CENTER
            tabl.SpacingBefore = 15
            pdfDoc.Add(titlu_p)
            pdfDoc.Add(pt)
            pdfDoc.Add(tabl)
            ' The legend line explains the payment letters used in the last column of the table
            ' above.
            pt = New Paragraph("Metoda de plată: A: Avans în numerar, B: Bonuri/tichete valoric, C: Card, N: Numerar, L: Alte metode, M: Metode moderne de plată, R: Credit, T: Tichete de masă, V: Voucher.", F8)
            pdfDoc.Add(pt)

            ' The declaration table has 4 fixed columns plus one per day. The name column shrinks
            ' as days grow: for 31 days it is 80 − 62 = 18, and each day is 2.
            wCols = New Integer(lastDayOfMonth + 3) {}
            wCols(0) = 80 - (lastDayOfMonth * 2) : wCols(1) = 6 : wCols(2) = 7 : wCols(3) = 7
            For i As Integer = 1 To lastDayOfMonth
                wCols(i + 3) = 2
            Next

            tabl = New PdfPTable(wCols.Length)
            tabl.HeaderRows = 1
            tabl.SetWidths(wCols)
            tabl.WidthPercentage = 100

            tabl.DefaultCell.BorderColor = New BaseColor(Color.Black())
            tabl.DefaultCell.Padding = 5

            cel2 = New PdfPCell(New Phrase("Nume", F9B))
            cel2.MinimumHeight = 30 : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("CIF", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("AMEF", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Declarație", F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
            For i As Integer = 1 To lastDayOfMonth
                cel2 = New PdfPCell(New Phrase(i, F9B)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_CENTER
                ' The day's weekday is (fdow + i − 1) mod 7, and the test picks Sundays. For
                ' example, a month starting on Wednesday (fdow 3) shades day 5, since 5 − 8 + 3 =
                ' 0. Negative VB remainders are nonzero, so they are never shaded.
                If ((i - 8 + fdow) Mod 7) = 0 Then cel2.BackgroundColor = New BaseColor(Color.LightGray)
                tabl.AddCell(cel2)
            Next

            rowFtr = 0
            Dim nAfe As Integer = 0
            Dim nTe As Integer = 0
            Dim nVe As Integer = 0
            For Each cf In lrzc
                ' The spans use Count − 1 because the "T" entry gets no row in this table.
                If cf.amefs.Count > 1 Then
                    cel2 = New PdfPCell(New Phrase(cf.nume, F8))
                    cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.Rowspan = cf.amefs.Count - 1 : tabl.AddCell(cel2)
                    cel2 = New PdfPCell(New Phrase(cf.cui, F8))
                    cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_RIGHT : cel2.Rowspan = cf.amefs.Count - 1 : tabl.AddCell(cel2)
                    For Each amf In cf.amefs
                        If Not (amf.Key = "T") Then
                            cel2 = New PdfPCell(New Phrase(amf.Value.nume, F8))
                            cel2.VerticalAlignment = Element.ALIGN_MIDDLE : tabl.AddCell(cel2)
                            cel2 = New PdfPCell(New Phrase(amf.Value.stare, F8)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE
                            ' Transmisă or Neutilizată count as within the vector (white, nAfe)
                            ' unless the register is flagged nou (yellow, nTe). Inexistentă is
                            ' salmon and counts in nVe. In the single-line If the statements after
                            ' Then, up to Else, all belong to the true branch.
                            Dim clr As Color = Color.White : Select Case (amf.Value.stare)
                                Case ("Transmisă"), ("Neutilizată")
                                    If amf.Value.nou = True Then clr = Color.Yellow : nTe += 1 Else nAfe += 1
                                Case ("Inexistentă")
                                    clr = Color.LightSalmon : nVe += 1
                            End Select
                            cel2.BackgroundColor = New BaseColor(clr) : tabl.AddCell(cel2)
                            ' A declared register with no reports gets one blank cell spanning
                            ' every day column instead of per-day cells.
                            If (amf.Value.zias.Count = 0) AndAlso (amf.Value.stare = "Neutilizată") Then
                                cel2 = New PdfPCell(New Phrase("", F8)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_CENTER : cel2.Colspan = lastDayOfMonth : tabl.AddCell(cel2)
                            Else
                                For i = 1 To lastDayOfMonth
                                    Dim celp As String = ""
                                    Dim dow = (i - 8 + fdow) Mod 7
                                    ' A day cell shows how many Z reports fell on that day.
                                    ' Reported days with trs cleared are salmon, and empty Sundays
                                    ' are gray.
                                    If amf.Value.zias.ContainsKey(i) Then celp = amf.Value.zias(i).zets
                                    cel2 = New PdfPCell(New Phrase(celp, F8)) : cel2.VerticalAlignment = Element.ALIGN_MIDDLE : cel2.HorizontalAlignment = Element.ALIGN_CENTER
                                    clr = Color.White
                                    If amf.Value.zias.ContainsKey(i) Then
                                        If Not (amf.Value.zias(i).trs) Then
                                            clr = Color.LightSalmon
                                        End If
                                    Else
                                        If dow = 0 Then clr = Color.LightGray
                                    End If
                                    cel2.BackgroundColor = New BaseColor(clr) : tabl.AddCell(cel2)
                                Next
                            End If
                        End If
                    Next
                End If
            Next
            tabl.SpacingBefore = 15
            pdfDoc.Add(tabl)

            ' The summary row pairs each counter with its legend text; the counter cells carry the
            ' same colours as the status cells above.
            tabl = New PdfPTable(6)
            tabl.SetWidths(New Integer() {4, 26, 4, 26, 4, 36})
            tabl.WidthPercentage = 100

            cel2 = New PdfPCell(New Phrase(nAfe, F9B)) With {.FixedHeight = 20, .HorizontalAlignment = 1, .VerticalAlignment = Element.ALIGN_MIDDLE, .BackgroundColor = New BaseColor(Color.White)} : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Transmise conform vector", F8)) With {.BorderWidth = 0, .Padding = 5, .VerticalAlignment = Element.ALIGN_MIDDLE} : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase(nTe, F9B)) With {.HorizontalAlignment = 1, .VerticalAlignment = Element.ALIGN_MIDDLE, .BackgroundColor = New BaseColor(Color.Yellow)} : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Transmise în afara vectorului", F8)) With {.BorderWidth = 0, .Padding = 5, .VerticalAlignment = Element.ALIGN_MIDDLE} : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase(nVe, F9B)) With {.HorizontalAlignment = 1, .VerticalAlignment = Element.ALIGN_MIDDLE, .BackgroundColor = New BaseColor(Color.LightSalmon)} : tabl.AddCell(cel2)
            cel2 = New PdfPCell(New Phrase("Inexistente conform vector", F8)) With {.BorderWidth = 0, .Padding = 5, .VerticalAlignment = Element.ALIGN_MIDDLE} : tabl.AddCell(cel2)

            tabl.SpacingBefore = 15
            pdfDoc.Add(tabl)

            ' Closing the document after the last month finishes the PDF written into pdfStream;
            ' earlier months leave it open for further pages.
            If iLuna = lluna Then
                pdfDoc.Close()
            End If

            Dim amefzwx As ExcelWorksheet
            ' Each month adds its own sheet named from slun, so the two sheet names stay distinct
            ' across months.
            amefzwx = excel.Workbook.Worksheets.Add("AMEF_" + slun)
            Dim tblHdr As New List(Of String)()
            Dim tblCnt As New List(Of Object)()
            ' The header has 5 identity columns, 2 per rate key, Total and Medie_bon, and 9
            ' payment columns, which gives 26 columns for 5 rate keys.
            tblHdr.AddRange({"Firma", "CUI", "AMEF", "Bonuri", "Z-uri"})
            For Each c As String In x
                tblHdr.AddRange({"Baza_" + c, "TVA_" + c})
            Next
            tblHdr.AddRange({"Total", "Medie_bon"})
            For pm As Integer = 1 To plam.Length - 1
                tblHdr.Add("Pl_" + plam(pm))
            Next
            amefzwx.Row(1).Height = 30
            Dim colIndex As Integer = 1
            For Each hdr As String In tblHdr
                amefzwx.Cells(1, colIndex).Value = hdr
                colIndex += 1
            Next
            Dim rowIndex As Integer = 2
            For Each cf In lrzc
                ' Unlike the PDF, the company "T" entry becomes an ordinary data row here, so the
                ' table totals below also include these per-company totals.
                For Each amf In cf.amefs
                    Dim med As Decimal = 0
                    If amf.Value.bonuri > 0 Then med = Math.Round(amf.Value.total / amf.Value.bonuri, 2)
                    tblCnt.Clear()
                    tblCnt.AddRange({cf.nume, cf.cui, amf.Value.nume, amf.Value.bonuri, amf.Value.zt})
                    For Each col As String In x
                        If amf.Value.coteZ.ContainsKey(col) Then
                            ' Missing rates or methods are written as empty strings to keep the
                            ' columns aligned. Present zero values stay numeric, unlike in the
                            ' PDF.
                            tblCnt.AddRange({amf.Value.coteZ(col).valOp - amf.Value.coteZ(col).tva, amf.Value.coteZ(col).tva})
                        Else
                            tblCnt.AddRange({"", ""})
                        End If
                    Next
                    tblCnt.AddRange({amf.Value.total, med})
                    For pm As Integer = 1 To plam.Length - 1
                        If amf.Value.pl.ContainsKey(pm) Then
                            tblCnt.Add(amf.Value.pl(pm))
                        Else
                            tblCnt.Add("")
                        End If
                    Next
                    colIndex = 1
                    For Each cnt In tblCnt
                        amefzwx.Cells(rowIndex, colIndex).Value = cnt
                        colIndex += 1
                    Next
                    rowIndex += 1
                Next
            Next
            ' Math.Max(2, …) ensures the table range has a header plus at least one row even when
            ' no company qualifies.
            Using rng As ExcelRange = amefzwx.Cells(amefzwx.Dimension.Start.Row, amefzwx.Dimension.Start.Column, Math.Max(2, amefzwx.Dimension.End.Row), amefzwx.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim tabl_amf As ExcelTable
                ' Table names must be unique in the workbook; Chr(iLuna + 64) turns month 1 into
                ' "A" and month 12 into "L".
                tabl_amf = amefzwx.Tables.Add(rng, "tbla" + Chr(iLuna + 64))
                tabl_amf.TableStyle = TableStyles.Light14
                tabl_amf.ShowFilter = True
                tabl_amf.ShowTotal = True
                tabl_amf.Columns(0).TotalsRowLabel = "Total"
                tabl_amf.Columns(2).TotalsRowFunction = RowFunctions.Count
                tabl_amf.Columns(3).TotalsRowFunction = RowFunctions.Sum
                ' Table columns are zero-based while sheet columns are one-based, hence c + 1.
                ' With 5 rate keys the loop runs from 5 to 25, which covers every column from the
                ' first base to the last payment method.
                For c As Integer = 5 To 10 + x.Length + plam.Length
                    amefzwx.Column(c + 1).Style.Numberformat.Format = "#,##0.00"
                    tabl_amf.Columns(c).TotalsRowFunction = RowFunctions.Sum
                Next
                rng.AutoFitColumns()
            End Using

            ' The second sheet per month repeats the PDF declaration grid: status plus Z-report
            ' counts per day.
            amefzwx = excel.Workbook.Worksheets.Add("decl_" + slun)
            tblHdr = New List(Of String)()
            tblHdr.AddRange({"Firma", "CUI", "AMEF", "Declarație"})
            For i As Integer = 1 To lastDayOfMonth
                tblHdr.Add("z_" & i)
            Next
            amefzwx.Row(1).Height = 30
            colIndex = 1
            For Each hdr As String In tblHdr
                amefzwx.Cells(1, colIndex).Value = hdr
                colIndex += 1
            Next
            rowIndex = 2
            For Each cf In lrzc
                If cf.amefs.Count > 1 Then
                    For Each amf In cf.amefs
                        If Not (amf.Key = "T") Then
                            tblCnt.Clear()
                            tblCnt.AddRange({cf.nume, cf.cui, amf.Value.nume, amf.Value.stare})
                            For i As Integer = 1 To lastDayOfMonth
                                Dim cel As Object = ""
                                If amf.Value.zias.ContainsKey(i) Then
                                    cel = amf.Value.zias(i).zets
                                End If
                                tblCnt.Add(cel)
                            Next
                            colIndex = 1
                            For Each cnt In tblCnt
                                amefzwx.Cells(rowIndex, colIndex).Value = cnt
                                colIndex += 1
                            Next
                            rowIndex += 1
                        End If
                    Next
                End If
            Next
            Using rng As ExcelRange = amefzwx.Cells(amefzwx.Dimension.Start.Row, amefzwx.Dimension.Start.Column, Math.Max(2, amefzwx.Dimension.End.Row), amefzwx.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim tabl_amf As ExcelTable
                ' The "tbld" prefix keeps these names apart from the "tbla" tables of the same
                ' month.
                tabl_amf = amefzwx.Tables.Add(rng, "tbld" + Chr(iLuna + 64))
                tabl_amf.TableStyle = TableStyles.Light14
                tabl_amf.ShowFilter = True
                rng.AutoFitColumns()
            End Using

            If iLuna = lluna Then
                ' The workbook is adjusted by xlsxfit and saved only once all months have added
                ' their sheets.
                proc.xlsxfit(excel, "Raport AMEF")
                Try
                    excel.SaveAs(New FileInfo(rf + "xlsx"))
                Catch ex As Exception
                    e.Result = ex.Message
                    Exit Sub
                End Try
            End If
        Next
        Finally
            excel.Dispose()
            If pdfStream IsNot Nothing Then pdfStream.Dispose()
        End Try
        ' This is reached only after every month finished without returning early. It opens the
        ' generated file named from rf and the format suffix with its associated program.
        Process.Start(rf + format)

        bgw.ReportProgress(100, {0, "Gata"})
        ' Success leaves an empty string in Result; the failure paths above put the exception
        ' message there instead.
        e.Result = ""
    End Sub
End Class
