' Builds a debts report for the selected taxpayers from PDF documents stored in MongoDB GridFS,
' and runs as a BackgroundWorker DoWork handler. For each selected entry it downloads the PDF and
' extracts its text, plus any embedded .xls sheets for one document kind. It adds the amounts into
' one record per tax id and also fills a shared list of raw rows. Once every document is read, it
' drops all-zero lines, sorts records by company name, and writes a landscape PDF table and a
' two-sheet Excel workbook; their columns depend on the requested period and on whether any record
' showed scheduled amounts. A failure on one document is stored in that record's error text, while
' a failure to write a report file ends the run with the message in e.Result.
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Dialog13
    Inherits Form

    ''' <summary>
    ''' The argument is an array read by late binding: the process object, the period text, the mode
    ''' text, and the flag for including uninstituted interest and penalties.
    ''' </summary>
    Private Sub datorii_bw(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Dim p As proces = e.Argument(0)
        Dim ani As String = e.Argument(1)
        ' Interval mode ("cumulated up to a date") is on only when the mode text is exactly
        ' "raportare la"; the Select below can still switch it off.
        Dim interval As Boolean = e.Argument(2) = "raportare la"
        Dim inclneinst As Boolean = e.Argument(3)
        Dim luna, an As Integer
        Dim data1 As Date = Nothing
        Dim data2 As Date = Nothing
        ' The base name ends in a dot so that "pdf", "xlsx" or format can be appended later to
        ' build each output path.
        rf = p.outfolder(False) & "raport_datorii_" & p.timest(Date.Now) & "."

        ' The period text chooses the mode by its length. Empty means a snapshot of current debts
        ' with an = 0. Four characters mean a whole year. Seven characters mean year and month,
        ' e.g. "2023-05" gives an = 2023, luna = 5, data1 = 01.05.2023, and data2 = 01.06.2023
        ' minus one day = 31.05.2023.
        Select Case ani.Length
            Case 0
                interval = False
            Case 4
                an = Convert.ToInt32(ani)
                interval = False
            Case 7
                an = Convert.ToInt32(ani.Substring(0, 4))
                luna = Convert.ToInt32(ani.Substring(5, 2))
                data1 = New Date(an, luna, 1)
                data2 = data1.AddMonths(1).AddDays(-1)
        End Select
        ' In interval mode the text must be a full date, e.g. "15.03.2024" gives data2 =
        ' 15.03.2024, an = 2024 and luna = 3. ParseExact throws on any other shape, and that
        ' exception is not caught here.
        If interval Then
            data2 = Date.ParseExact(ani, "dd.MM.yyyy", CultureInfo.InvariantCulture)
            an = data2.Year
            luna = data2.Month
        End If

        'parsing
        Dim collumns As New Dictionary(Of Long, oRdat)
        ' Shared across all companies and filled through each record's line method; it later
        ' becomes the "Fisa" sheet.
        Dim ro As New List(Of oRrol)
        Dim bucket As New GridFSBucket(p.db)
        Dim idx As Integer = 0
        Dim total As Integer = sps.Count
        ' Becomes true once any record's TOTAL has a nonzero odd-index amount. It then widens both
        ' reports from four to eight value columns for every company.
        Dim hastaxare As Boolean = False

        For Each mySp In sps
            Dim l As Long = mySp.cui
            ' A "CIF=" value in the details overrides cui as the record key, but the selection
            ' test below still checks the original cui.
            Dim m = New Regex("CIF=(\d{2,13})", RegexOptions.Singleline).Match(mySp.detalii)
            If m.Success() Then
                l = Long.Parse(m.Groups(1).Captures(0).Value)
            End If
            If sels.Contains(mySp.cui) Then
                If Not collumns.ContainsKey(l) Then
                    ' "Document Fisa Rol" files are accepted unless interval mode is on and the
                    ' details mention "simplificat". "Obligatii de plata" files are accepted only
                    ' in snapshot mode (not interval, an = 0).
                    If (mySp.detalii.Contains("Document Fisa Rol") AndAlso Not (interval And mySp.detalii.Contains("simplificat"))) Or (mySp.detalii.Contains("Obligatii de plata") AndAlso Not interval AndAlso an = 0) Then
                        ' Parsing fills 0–95 % of the progress bar; e.g. idx 3 of total 10 gives
                        ' 28.5, which VB rounds to 28.
                        bgw.ReportProgress(idx / total * 95, {0, mySp.firma})
                        Dim r As New oRdat With {
                            .cui = l,
                            .firma = mySp.firma,
                            .sfluna = interval,
                            .ultzi = data2,
                            .myAn = an,
                            .myLuna = luna,
                            .neinst = inclneinst,
                            .format = format
                        }
                        ' Any exception from download, PDF reading or parsing is added to r.err
                        ' with the document id, and the record is still added below, so the
                        ' company still appears in the reports.
                        Try
                            Dim data() As Byte = bucket.DownloadAsBytes(mySp.file_PDF)
                            Dim dt As String = ""
                            Dim pdfin As New PdfReader(data)

                            ' Location-based extraction keeps the page layout, including the runs
                            ' of spaces and line breaks that the regular expressions below depend
                            ' on.
                            If mySp.detalii.Contains("Document Fisa Rol") Then
                                For page As Integer = 1 To pdfin.NumberOfPages
                                    dt += PdfTextExtractor.GetTextFromPage(pdfin, page, New LocationTextExtractionStrategy) + Environment.NewLine
                                Next

                                'extract embedded files .xls
                                Dim names As PdfDictionary = pdfin.Catalog.GetAsDict(PdfName.NAMES)
                                If names IsNot Nothing Then

                                    Dim ef As PdfDictionary = names.GetAsDict(PdfName.EMBEDDEDFILES)
                                    If ef IsNot Nothing Then
                                        Dim filespecs As PdfArray = ef.GetAsArray(PdfName.NAMES)
                                        If Not IsNothing(filespecs) Then
                                            ' The EmbeddedFiles name tree stores name and file
                                            ' spec in turns, so the loop steps by 2 and reads the
                                            ' spec at n + 1.
                                            For n As Integer = 0 To filespecs.Size - 1 Step 2
                                                Dim fileRef As PdfDictionary = filespecs.GetAsDict(n + 1)
                                                ' The Unicode file name (UF) is preferred over F.
                                                ' The check ignores case, so only files ending in
                                                ' .xls are read.
                                                If Convert.ToString(If(fileRef.GetAsString(PdfName.UF), fileRef.GetAsString(PdfName.F))).ToUpper.EndsWith(".XLS") Then
                                                    Dim refs As PdfDictionary = fileRef.GetAsDict(PdfName.EF)
                                                    ' The embedded stream is looked up under UF first
                                                    ' and under F if that is missing, matching the name
                                                    ' lookup above.
                                                    Dim streamRef As PRStream = PdfReader.GetPdfObject(refs.GetAsIndirectObject(PdfName.UF))
                                                    If IsNothing(streamRef) Then
                                                        streamRef = PdfReader.GetPdfObject(refs.GetAsIndirectObject(PdfName.F))
                                                    End If
                                                    Dim filebytes As Byte() = PdfReader.GetStreamBytes(streamRef)
                                                    Dim xls As New MemoryStream(filebytes)
                                                    Dim workbook As New ExcelLibrary.SpreadSheet.Workbook
                                                    Dim worksheet As ExcelLibrary.SpreadSheet.Worksheet = workbook.Load(xls).Worksheets(0)
                                                    ' Data starts at row index 2, past the heading rows.
                                                    ' Column 0 and column 1 together form the document
                                                    ' label.
                                                    For rx As Integer = 2 To worksheet.Cells.LastRowIndex
                                                        Dim myl As String = Convert.ToString(worksheet.Cells(rx, 0).Value) & " - " & Convert.ToString(worksheet.Cells(rx, 1).Value)
                                                        ' Slot 0 stays empty, and slots 1–14 take sheet
                                                        ' columns 3–16. This is the same 1-based layout that
                                                        ' the regex groups give at the text path below, so
                                                        ' line receives the same shape from both sources.
                                                        Dim v() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
                                                        For i As Integer = 1 To 14
                                                            v(i) = Convert.ToString(worksheet.Cells(rx, i + 2).Value)
                                                        Next
                                                        r.line(myl, v, ro)
                                                    Next

                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                                ' The reader can be closed here because all page text is already
                                ' in dt.
                                pdfin.Close()

                                ' If this date is missing, r.data stays at the Date default. The
                                ' PDF output later shows that record as failed, with a salmon
                                ' background. A date in the wrong format throws and is caught by
                                ' the Catch below.
                                Dim m2 = New Regex("Calcul accesorii pana la data de :([^\n]+)", RegexOptions.Singleline).Match(dt)
                                If m2.Success Then
                                    r.data = Date.ParseExact(m2.Groups(1).Captures(0).Value, "dd/MM/yyyy", CultureInfo.InvariantCulture)
                                Else
                                    r.err += "Nu s-a găsit data accesorii (" & mySp.anafId & "). "
                                End If

                                ' Each match is one tax block. Group 1 is the document number
                                ' after a line break and eleven spaces, group 2 the description up
                                ' to "\nCreditat", and group 3 the body up to the nearest "Total
                                ' impozit: ". Singleline lets the lazy groups span lines.
                                Dim re1 As New Regex("\n           (\d+)    (.+?)\nCreditat(.+?)Total impozit: ", RegexOptions.Singleline)
                                Dim m1 = re1.Match(dt)
                                If m1.Success Then
                                    While m1.Success
                                        ' Descriptions that wrap across lines are joined with
                                        ' spaces, so each document gets a one-line label such as
                                        ' "123 - description".
                                        Dim doc As String = m1.Groups(1).Captures(0).Value & " - " & m1.Groups(2).Captures(0).Value.ToString.Replace(Chr(10), " ")
                                        Dim oo As String = m1.Groups(3).Captures(0).Value
                                        ' Each rolx match inside the block is one detail row.
                                        ' Groups that did not take part stay as empty strings and
                                        ' the rest are trimmed.
                                        Dim m3 = rolx.Match(oo)
                                        While m3.Success()
                                            Dim v() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
                                            For i As Integer = 1 To 14
                                                If m3.Groups(i).Success Then
                                                    v(i) = m3.Groups(i).Captures(0).Value.ToString.Trim
                                                End If
                                            Next
                                            r.line(doc, v, ro)
                                            m3 = m3.NextMatch()
                                        End While
                                        m1 = m1.NextMatch()
                                    End While
                                Else
                                    r.err += "Nu s-a găsit ""Total impozit"" (" & mySp.anafId & "). "
                                End If

                                ' Reads the TOTAL entry that this code expects each record to
                                ' hold. Only the odd indexes count here; in the snapshot headers
                                ' these are the scheduled ("eșalonat") variants of each amount.
                                hastaxare = hastaxare Or Math.Abs(r.v.Item("TOTAL")(1)) + Math.Abs(r.v.Item("TOTAL")(3)) + Math.Abs(r.v.Item("TOTAL")(5)) + Math.Abs(r.v.Item("TOTAL")(7)) > 0

                            End If

                            If mySp.detalii.Contains("Obligatii de plata") Then
                                For page As Integer = 1 To pdfin.NumberOfPages
                                    ' Simple extraction is used for this document kind. Its output
                                    ' puts the rows on separate lines, which the Multiline pattern
                                    ' below matches.
                                    dt += PdfTextExtractor.GetTextFromPage(pdfin, page, New SimpleTextExtractionStrategy) + Environment.NewLine
                                Next
                                pdfin.Close()

                                Dim m0 = New Regex("Document generat la data ([^\n]+)", RegexOptions.Singleline).Match(dt)
                                If m0.Success Then
                                    r.data = Date.ParseExact(m0.Groups(1).Captures(0).Value, "dd/MM/yyyy", CultureInfo.InvariantCulture)
                                Else
                                    r.err += "Nu s-a găsit data (" & mySp.anafId & "). "
                                End If

                                ' Each match is the table body between the "Suma neachitata (lei)"
                                ' header line and the "Total suma obligatii de plata" footer.
                                Dim re1 As New Regex("Suma neachitata \(lei\)\n(.+?)Total suma obligatii de plata", RegexOptions.Singleline)
                                Dim m1 = re1.Match(dt)
                                If m1.Success Then
                                    While m1.Success()
                                        Dim c As String = m1.Groups(1).Captures(0).Value
                                        ' One row ends a line with a treasury account code and a
                                        ' signed whole amount. The lazy group 1 takes the
                                        ' description before it, and can include earlier lines.
                                        Dim re2 As New Regex("^([\s\S]+?)RO\d{2}TREZ[A-Z0-9]{16} (-?\d+)$", RegexOptions.Multiline)
                                        Dim m2 As Match = re2.Match(c)
                                        While m2.Success
                                            ' The label is collapsed onto one line and given a
                                            ' leading space, so it can never equal the "TOTAL"
                                            ' key.
                                            Dim l1 As String = " " & m2.Groups(1).Captures(0).Value.ToString.Replace(Chr(10), " ").Trim
                                            Dim l2 As Long = Convert.ToInt64(m2.Groups(2).Captures(0).Value.ToString.Trim)
                                            If Not r.v.ContainsKey(l1) Then
                                                ' An 8-slot array (indexes 0–7) is created the first
                                                ' time a label appears. Repeated labels add into the
                                                ' same slots.
                                                r.v.Add(l1, New Decimal(7) {})
                                            End If
                                            ' Positive amounts add to slot 0 (debit). Negative
                                            ' amounts are stored as positive in slot 6
                                            ' (difference). E.g. 1500 adds 1500 to slot 0 of the
                                            ' label and of TOTAL, while −200 adds 200 to slot 6 of
                                            ' both.
                                            If l2 < 0 Then
                                                r.v.Item(l1)(6) -= l2
                                                r.v.Item("TOTAL")(6) -= l2
                                            Else
                                                r.v.Item(l1)(0) += l2
                                                r.v.Item("TOTAL")(0) += l2
                                            End If
                                            m2 = m2.NextMatch()
                                        End While
                                        m1 = m1.NextMatch()
                                    End While
                                Else
                                    r.err += "Nu s-a găsit ""Total suma obligatii"" (" & mySp.anafId & "). "
                                End If
                            End If

                        Catch ex As Exception
                            r.err += ex.Message & " (" & mySp.anafId & "). "
                        End Try
                        collumns.Add(l, r)
                    End If
                End If
            End If
            ' Cancellation is checked once per document. Leaving here writes no report files.
            If bgw.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            idx += 1
        Next

        bgw.ReportProgress(95, {0, "Generare raport"})
        idx = 0
        Dim co As Integer = 0
        Dim ro2 As New List(Of oRdat)
        ' Lines whose eight slots are all zero are gathered first and removed afterwards, because
        ' removing keys while enumerating a Dictionary throws. TOTAL is always kept.
        For Each c In collumns
            Dim remlines As New List(Of String)
            For Each v In c.Value.v
                If v.Key <> "TOTAL" Then
                    If v.Value(0) = 0 AndAlso v.Value(1) = 0 AndAlso v.Value(2) = 0 AndAlso v.Value(3) = 0 AndAlso v.Value(4) = 0 AndAlso v.Value(5) = 0 AndAlso v.Value(6) = 0 AndAlso v.Value(7) = 0 Then
                        remlines.Add(v.Key)
                    End If
                End If
            Next
            For Each l In remlines
                c.Value.v.Remove(l)
            Next
            ro2.Add(c.Value)
        Next
        ' Records are ordered by company name, and the row numbers in both reports follow this
        ' order.
        ro2.Sort(Function(x, y) x.firma.CompareTo(y.firma))

        ' Widths are relative weights, one per column. The default eight columns are #, name, tax
        ' id, label and four amounts.
        Dim columnWidths() As Integer = {3, 15, 8, 46, 7, 7, 7, 7}
        Dim columnHeaders As New List(Of String)
        Dim rd As New List(Of Object)

        ' Snapshot mode (an = 0) shows debit, interest, penalty and difference columns, doubled
        ' with scheduled variants when hastaxare is set. Period modes show obligation, penalties,
        ' payment and remainder instead.
        If an = 0 Then
            If hastaxare Then
                columnWidths = {3, 12, 8, 29, 6, 6, 6, 6, 6, 6, 6, 6}
                columnHeaders.AddRange({"#", "Nume", "CIF", "Denumire", "Debit", "Debit eșalonat", "Dobândă", "Dobândă eșalonată", "Penalitate / Amendă", "Penalitate / Amendă eșalonată", "Diferență", "Diferență eșalonată"})
            Else
                columnHeaders.AddRange({"#", "Nume", "CIF", "Denumire", "Debit", "Dobândă", "Penalitate / Amendă", "Diferență"})
            End If
        Else
            columnHeaders.AddRange({"#", "Nume", "CIF", "Denumire", "Obligație", "Penalități", "Încasare", "Rest"})
        End If

        'pdf
        Using doc As New Document(PageSize.A4.Rotate(), 30, 30, 20, 30)
            Dim wri As PdfWriter = Nothing
            ' If the PDF cannot be created (e.g. the file is open elsewhere), the message is
            ' returned in e.Result and no Excel file is written either.
            Try
                wri = PdfWriter.GetInstance(doc, New FileStream(rf + "pdf", FileMode.Create))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try
            wri.PdfVersion = PdfWriter.VERSION_1_7
            doc.AddTitle("Raport datorii")
            doc.AddCreator("IxveBex")
            Dim pe As New proces.pdfevents
            wri.PageEvent = pe
            doc.Open()

            'fonts
            iTextSharp.text.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            Dim font_title As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Arial", "Identity-H", 12)
            Dim font_head As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
            Dim font_row As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Arial", "Identity-H", 8)
            Dim font_footer As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New iTextSharp.text.BaseColor(Color.Gray))

            ' Later conditions override earlier ones. A year gives "01.01.an - 31.12.an", a month
            ' gives data1–data2, and interval mode, which also sets luna, ends with the cumulative
            ' wording.
            Dim subtitlu As String = "datorii până la data fișei rol / situației obligațiilor de plată"
            If an <> 0 AndAlso luna = 0 Then
                subtitlu = "plăți cu termen în perioada 01.01." & an & " - 31.12." & an
            End If
            If an <> 0 AndAlso luna <> 0 Then
                subtitlu = "plăți cu termen în perioada " & data1.ToString("dd.MM.yyyy") & " - " & data2.ToString("dd.MM.yyyy")
            End If
            If interval Then
                subtitlu = "plăți cumulate până la data de " & data2.ToString("dd.MM.yyyy")
            End If
            Dim h1 As New iTextSharp.text.Paragraph("Raport " & subtitlu, font_title)
            h1.Alignment = Element.ALIGN_CENTER

            Dim tab As New PdfPTable(columnWidths.Length)
            tab.SetWidths(columnWidths)
            ' The first row is the header, and it repeats on every page.
            tab.HeaderRows = 1
            tab.WidthPercentage = 100
            tab.DefaultCell.BorderColor = New iTextSharp.text.BaseColor(Color.Black)
            tab.DefaultCell.Padding = 5

            For Each h In columnHeaders
                Dim cell As New PdfPCell(New iTextSharp.text.Phrase(h, font_head))
                cell.MinimumHeight = 30
                cell.VerticalAlignment = Element.ALIGN_MIDDLE
                tab.AddCell(cell)
            Next

            ' idx, reset to 0 before this loop, counts companies here. The number, name and tax id
            ' cells span all of the company's remaining lines, TOTAL included.
            For Each r In ro2
                idx += 1
                Dim cell As New PdfPCell(New iTextSharp.text.Phrase(idx, font_row))
                cell.VerticalAlignment = Element.ALIGN_MIDDLE
                cell.HorizontalAlignment = Element.ALIGN_RIGHT
                cell.Rowspan = r.v.Count
                tab.AddCell(cell)
                cell = New PdfPCell(New iTextSharp.text.Phrase(r.firma, font_row))
                cell.VerticalAlignment = Element.ALIGN_MIDDLE
                cell.Rowspan = r.v.Count
                tab.AddCell(cell)
                cell = New PdfPCell(New iTextSharp.text.Phrase(r.cui, font_row))
                cell.VerticalAlignment = Element.ALIGN_MIDDLE
                cell.HorizontalAlignment = Element.ALIGN_RIGHT
                cell.Rowspan = r.v.Count
                tab.AddCell(cell)
                If r.v.Count > 0 Then
                    For Each l In r.v
                        Dim y As String = l.Key
                        ' The TOTAL line's label carries any error text, then the source date,
                        ' e.g. "Informații disponibile la 31.03.2024 | TOTAL". Without a date it
                        ' reads as failed processing.
                        If y = "TOTAL" Then
                            If r.data = Nothing Then
                                y = "Procesarea fișei rol a eșuat"
                            Else
                                y = "Informații disponibile la " & r.data.ToString("dd.MM.yyyy") & " | " & y
                            End If
                            If r.err <> "" Then
                                y = r.err & y
                            End If
                            If l.Value(1) > 0 Then
                                co += 1
                            End If
                        End If
                        cell = New PdfPCell(New iTextSharp.text.Phrase(y, font_row))
                        If r.data = Nothing Then
                            cell.BackgroundColor = New iTextSharp.text.BaseColor(Color.LightSalmon)
                        End If
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        ' Only the TOTAL label ends with "TOTAL", so this right-aligns that label
                        ' and makes its amounts bold.
                        If y.EndsWith("TOTAL") Then
                            cell.HorizontalAlignment = Element.ALIGN_RIGHT
                        End If
                        If hastaxare Then
                            cell.MinimumHeight = 20
                        End If
                        tab.AddCell(cell)
                        ' Without scheduled amounts, only slots 0, 2, 4 and 6 are printed, giving
                        ' four value cells to match the four amount headers. With them, all eight
                        ' slots are printed.
                        For i As Integer = 0 To 7 Step If(hastaxare, 1, 2)
                            cell = New PdfPCell(New iTextSharp.text.Phrase(l.Value(i).ToString("N0"), If(y.EndsWith("TOTAL"), font_head, font_row)))
                            cell.VerticalAlignment = Element.ALIGN_MIDDLE
                            cell.HorizontalAlignment = Element.ALIGN_RIGHT
                            ' In period modes the remainder columns are coloured: green for
                            ' negative, salmon for positive, white for zero.
                            If i >= 6 AndAlso an <> 0 Then
                                Dim m As Color = Color.White
                                If l.Value(i) < 0 Then
                                    m = Color.SpringGreen
                                End If
                                If l.Value(i) > 0 Then
                                    m = Color.LightSalmon
                                End If
                                cell.BackgroundColor = New iTextSharp.text.BaseColor(m)
                            End If
                            tab.AddCell(cell)
                        Next
                    Next
                Else
                    ' A company with no lines gets one message cell spanning four columns:
                    ' "Indisponibil" in snapshot mode, "Fără tranzacții" for a period.
                    subtitlu = "Indisponibil"
                    If an <> 0 Then
                        subtitlu = "Fără tranzacții"
                    End If
                    cell = New PdfPCell(New iTextSharp.text.Phrase(subtitlu, font_row))
                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                    cell.Colspan = 4
                    tab.AddCell(cell)
                End If
            Next
            Dim h2 As New iTextSharp.text.Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), font_footer)
            h2.Alignment = Element.ALIGN_CENTER
            tab.SpacingBefore = 15

            ' Title, then the generation timestamp, then the table, then the legend.
            doc.Add(h1)
            doc.Add(h2)
            doc.Add(tab)
            subtitlu = ""
            If an <> 0 Then
                subtitlu = "Obligație = Valoare declarată / impusă. Penalități = Dobânzi + Amenzi + Penalități. Rest = Obligație + Penalități - Încasare."
            End If
            If inclneinst Then
                subtitlu = subtitlu & " Include dobânzi și penalități calculate și neinstituite."
            End If
            Dim h4 As New iTextSharp.text.Paragraph(subtitlu, font_row)
            h4.SpacingBefore = 5
            doc.Add(h4)
            ' No company rows were written, so a note is added explaining that no matching
            ' documents were found.
            If idx = 0 Then
                doc.Add(New iTextSharp.text.Paragraph("Nu au fost găsite documente tip ""Document fisa rol"" / ""Obligatii de plata"" în lista de mesaje SPV.", font_footer))
            End If

            doc.Close()
        End Using

        'xls
        Using pck As New ExcelPackage
            Dim ws As ExcelWorksheet = pck.Workbook.Worksheets.Add("Datorii")
            ws.Row(1).Height = 30
            'header
            columnHeaders.Add("Data fișei")
            ReDim Preserve columnWidths(columnWidths.Length)
            columnWidths(columnWidths.GetUpperBound(0)) = 8
            idx = 1
            For Each h In columnHeaders
                ' Sheet widths are the same relative weights scaled by 1.5.
                ws.Column(idx).Width = columnWidths(idx - 1) * 1.5
                ws.Cells(1, idx).Value = h
                idx += 1
            Next
            'data
            idx = 2
            ' Each non-TOTAL line becomes its own row, with a running row number in column 1.
            ' TOTAL is left out because the table's totals row sums the amounts.
            For Each r In ro2
                If r.v.Count > 0 Then
                    For Each l In r.v
                        If l.Key <> "TOTAL" Then
                            ws.Cells(idx, 1).Value = idx - 1
                            ws.Cells(idx, 2).Value = r.firma
                            ws.Cells(idx, 3).Value = r.cui
                            ws.Cells(idx, 4).Value = l.Key
                            Dim col As Integer = 5
                            For i As Integer = 0 To 7 Step If(hastaxare, 1, 2)
                                ws.Cells(idx, col).Value = l.Value(i)
                                col += 1
                            Next
                            ws.Cells(idx, col).Value = r.data
                            idx += 1
                        End If
                    Next
                Else
                    ws.Cells(idx, 1).Value = idx - 1
                    ws.Cells(idx, 2).Value = r.firma
                    ws.Cells(idx, 3).Value = r.cui
                    ws.Cells(idx, 4).Value = ""
                    Dim col As Integer = 5
                    For i As Integer = 0 To 7 Step If(hastaxare, 1, 2)
                        ws.Cells(idx, col).Value = ""
                        col += 1
                    Next
                    ws.Cells(idx, col).Value = ""
                    idx += 1
                End If
            Next
            ' The range covers at least row 2, so the table has a data row even when only the
            ' header was written.
            Using rng = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim tbl As ExcelTable = ws.Tables.Add(rng, "tblt")
                tbl.TableStyle = TableStyles.Light14
                tbl.ShowFilter = True
                tbl.ShowTotal = True
                tbl.Columns(0).TotalsRowLabel = "Total"
                ' The CIF column counts rows. The amount columns, zero-based 4 to 7 or 4 to 11,
                ' are summed and formatted. The date then sits just after them, in sheet column 9
                ' or 13.
                tbl.Columns(2).TotalsRowFunction = RowFunctions.Count
                Dim ul As Integer = If(hastaxare, 11, 7)
                For i As Integer = 4 To ul
                    ws.Column(i + 1).Style.Numberformat.Format = "#,##0"
                    tbl.Columns(i).TotalsRowFunction = RowFunctions.Sum
                Next
                ws.Column(If(hastaxare, 13, 9)).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
            End Using

            ' Second sheet: one row per entry collected in ro across all companies, in collection
            ' order.
            ws = pck.Workbook.Worksheets.Add("Fisa")
            ws.Row(1).Height = 30
            idx = 1
            columnHeaders.Clear()
            columnHeaders.AddRange({"Nume", "CIF", "Obligație", "1 Document", "2 Scadența", "3 Termen plată", "4 Ctg.sume", "5 Atribut", "6 Sumă obligații", "7 Obligație neachitată", "8 Dobândă neinstituită", "9 Penalități neinstituite", "10 Atribut", "11 Sumă încasări", "12 Sume de rambursat", "13 Diferență", "14 Modul"})
            For Each h In columnHeaders
                ws.Cells(1, idx).Value = h
                idx += 1
            Next
            'data
            idx = 2
            For Each r In ro
                Dim ws2 As Object = r.c2
                ' A date whose year is 1 is the DateTime default, so it is written as an empty
                ' cell instead.
                If r.C2.Year = 1 Then
                    ws2 = ""
                End If
                Dim ws3 As Object = r.c3
                If r.C3.Year = 1 Then
                    ws3 = ""
                End If
                rd.Clear()
                rd.AddRange({r.firma, r.cui, r.obl, r.c1, ws2, ws3, r.c4, r.c5, r.C6, r.C7, r.C8, r.C9, r.C10, r.C11, r.C12, r.C13, r.C14})
                Dim coloana As Integer = 1
                For Each r2 In rd
                    ws.Cells(idx, coloana).Value = r2
                    coloana += 1
                Next
                idx += 1
            Next
            Using rng = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                ' Table names must be unique within the workbook, so the two sheets use "tblt" and
                ' "tblf".
                Dim tbl As ExcelTable = ws.Tables.Add(rng, "tblf")
                tbl.TableStyle = TableStyles.Light14
                tbl.ShowFilter = True
                tbl.ShowTotal = True
                tbl.Columns(0).TotalsRowLabel = "Total"
                ws.Column(5).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                ws.Column(6).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                ' Zero-based table columns 8–11 and 13–15 are summed and number-formatted. The
                ' sheet column is one higher because sheet columns start at 1.
                For Each i In {8, 9, 10, 11, 13, 14, 15}
                    ws.Column(i + 1).Style.Numberformat.Format = "#,##0"
                    tbl.Columns(i).TotalsRowFunction = RowFunctions.Sum
                Next
            End Using

            p.xlsxfit(pck, "Raport Datorii")

            ' A save failure, e.g. a locked file, is returned in e.Result and skips opening the
            ' report.
            Try
                pck.SaveAs(New FileInfo(rf + "xlsx"))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try
        End Using

        ' Opens the report file whose name is the dotted base plus format.
        Process.Start(rf + format)

        bgw.ReportProgress(100, {0, "Gata"})

    End Sub

End Class
