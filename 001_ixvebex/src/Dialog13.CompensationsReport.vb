' Builds a report of tax amounts that could be offset against each other, from "Document Fisa Rol"
' PDFs stored in GridFS, and writes it both as a PDF and as an xlsx workbook. compensari_bw runs
' on a background worker. For each selected message it sets the shared field mySp, which rol_lines
' reads to download and parse the PDF into rows of an oRdat. rol_comps then reduces those rows to
' signed differences in the shared dictionary sld. Positive differences are reported as arrears
' and negative ones as overpayments. The results are sorted by company name, laid out as one table
' in both files, and the file named by the report path plus format is then opened.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports MongoDB.Bson
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports ExcelLibrary.SpreadSheet
Imports OfficeOpenXml
Imports System.IO
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills rv with one line per tax row, taken from the record PDF of the current mySp. Rows come
    ''' from any embedded .XLS attachments and from the page text. Returns "" on success, or the
    ''' exception message plus ". " if any step throws, so the caller can append it to rv.err.
    ''' </summary>
    Private Function rol_lines(pr As proces, rv As oRdat) As String
        rol_lines = ""
        Dim gfs As New GridFSBucket(pr.db)
        Try
            ' The whole PDF is loaded into memory. It is downloaded even when the document type
            ' check below fails, and in that case nothing is parsed and "" is returned.
            Dim jpdf() As Byte = gfs.DownloadAsBytes(mySp.file_PDF)
            Dim ts As String = ""
            Dim pReader As PdfReader = New PdfReader(jpdf)
            ' Only record documents are parsed; any other message leaves rv untouched.
            If mySp.detalii.Contains("Document Fisa Rol") Then
                For page As Integer = 1 To pReader.NumberOfPages
                    Dim currentText As String = PdfTextExtractor.GetTextFromPage(pReader, page, New LocationTextExtractionStrategy)
                    ts &= currentText & Environment.NewLine
                Next
                ' Embedded attachments sit in the catalog's Names/EmbeddedFiles name tree. Each
                ' missing level simply skips the attachment pass and leaves only the text pass.
                Dim catalog As PdfDictionary = pReader.Catalog.GetAsDict(PdfName.NAMES)
                If Not catalog Is Nothing Then
                    Dim embeddedFiles As PdfDictionary = catalog.GetAsDict(PdfName.EMBEDDEDFILES)
                    If Not embeddedFiles Is Nothing Then
                        Dim fileArray As PdfArray = embeddedFiles.GetAsArray(PdfName.NAMES)
                        If Not IsNothing(fileArray) Then
                            ' The Names array alternates name and file specification, so the loop
                            ' steps by two and reads the specification at i + 1.
                            For i As Integer = 0 To fileArray.Size() - 1 Step 2
                                Dim fileSpec As PdfDictionary = fileArray.GetAsDict(i + 1)
                                ' Prefers the Unicode file name (UF) and falls back to F. The
                                ' upper-casing makes the ".XLS" test case-insensitive, so ".xlsx"
                                ' files do not match.
                                Dim ss As String = If(fileSpec.GetAsString(PdfName.UF), fileSpec.GetAsString(PdfName.F)).ToString.ToUpper
                                If ss.EndsWith(".XLS") Then
                                    Dim refs As PdfDictionary = fileSpec.GetAsDict(PdfName.EF)
                                    ' The embedded stream is looked up under the same two keys, UF
                                    ' first, then F.
                                    Dim l_stream As PRStream = PdfReader.GetPdfObject(refs.GetAsIndirectObject(PdfName.UF))
                                    If IsNothing(l_stream) Then l_stream = PdfReader.GetPdfObject(refs.GetAsIndirectObject(PdfName.F))
                                    Dim fBytes As Byte() = PdfReader.GetStreamBytes(l_stream)
                                    Dim inpFile As New MemoryStream(fBytes)
                                    Dim wb As New ExcelLibrary.SpreadSheet.Workbook
                                    wb = Workbook.Load(inpFile)
                                    Dim ws As Worksheet = wb.Worksheets(0)
                                    Dim lri As Integer = ws.Cells.LastRowIndex
                                    ' Data starts at row index 2 of the first sheet. The key joins
                                    ' columns 0 and 1, and columns 3 to 16 fill cota(1) to
                                    ' cota(14), while cota(0) stays empty.
                                    For j As Integer = 2 To lri
                                        Dim firm As String = Convert.ToString(ws.Cells(j, 0).Value) & " - " & Convert.ToString(ws.Cells(j, 1).Value)
                                        Dim cota() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
                                        For p As Integer = 1 To 14
                                            cota(p) = Convert.ToString(ws.Cells(j, p + 2).Value)
                                        Next p
                                        rv.line(firm, cota, Nothing)
                                    Next
                                End If
                            Next
                        End If
                    End If
                End If
                pReader.Close()
                catre = pr.valueintre(ts, vbLf, vbLf)
                ' The date the amounts were computed up to; it must read exactly dd/MM/yyyy. A
                ' missing date is recorded in rv.err, and the report later shows that entry as
                ' failed.
                Dim regex0 = New Regex("Calcul accesorii pana la data de :([^\n]+)", RegexOptions.Singleline)
                Dim mt As Match = regex0.Match(ts)
                If mt.Success Then
                    rv.data = DateTime.ParseExact(mt.Groups(1).Captures(0).Value, "dd/MM/yyyy", CultureInfo.InvariantCulture)
                Else
                    rv.err &= "Nu s-a găsit data accesorii (" & CStr(mySp.anafId) & "). "
                End If
                ' " & vbLf & "           1    Pasibil impozabil sediu supraveghere    DIVIDENDE 0.00  6025.13  0.54  0.00  0  6025.13  0.54  0.00  0  0.00  6025.13  5193.68  0.00  0  5193.68  0.00 
                Dim rx = New Regex("\n           (\d+)    (.+?)\nCreditat(.+?)Total impozit: ", RegexOptions.Singleline)
                ' The pattern is a newline, eleven spaces, a row number, four spaces and a
                ' description, then everything from "Creditat" up to "Total impozit: ". That block
                ' holds the numeric lines for the row.
                mt = rx.Match(ts)
                If mt.Success Then
                    Do While mt.Success
                        ' The key is "number - description", with line breaks inside the
                        ' description turned into spaces.
                        Dim ks As String = mt.Groups(1).Captures(0).Value & " - " & mt.Groups(2).Captures(0).Value.ToString.Replace(vbLf, " ")
                        Dim l_line As String = mt.Groups(3).Captures(0).Value
                        ' rolx is applied repeatedly within one block, so one row may yield
                        ' several lines under the same key. Groups that did not match stay "".
                        Dim matx = rolx.Match(l_line)
                        Do While matx.Success()
                            Dim cota() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
                            For ip As Integer = 1 To 14
                                If matx.Groups(ip).Success Then
                                    cota(ip) = matx.Groups(ip).Captures(0).Value.ToString.Trim
                                End If
                            Next ip
                            rv.line(ks, cota, Nothing)
                            matx = matx.NextMatch
                        Loop
                        mt = mt.NextMatch()
                    Loop
                End If
            End If
        Catch ex As Exception
            ' The error is returned rather than thrown, so processing moves on to the next
            ' company.
            rol_lines &= ex.Message & ". "
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds sld with one signed difference per line of rv.v. It also widens min and max so the
    ''' caller can tell whether both positive and negative differences occurred.
    ''' </summary>
    Private Sub rol_comps(ByRef rv As oRdat, ByRef min As Long, ByRef max As Long)
        sld.Clear()
        For Each kvp As KeyValuePair(Of String, Decimal()) In rv.v
            'kvp.Key = 1 Pasibil impozabil sediu supraveghere
            ' " & vbLf & "           1    Pasibil impozabil sediu supraveghere    DIVIDENDE 0.00  6025.13  0.54  0.00  0  6025.13  0.54  0.00  0  0.00  6025.13  5193.68  0.00  0  5193.68  0.00 
            If Not (kvp.Key.StartsWith("99") Or kvp.Key.StartsWith("1 ") Or kvp.Key = "TOTAL") Then
                ' The difference is the first six values minus the seventh and eighth. For
                ' example, values 100, 0, 0, 0, 0, 0, 30, 20 give 50.
                Dim dif As Decimal = kvp.Value(0) + kvp.Value(1) + kvp.Value(2) + kvp.Value(3) + kvp.Value(4) + kvp.Value(5) - kvp.Value(6) - kvp.Value(7)
                If Not dif = 0 Then
                    ' min and max are Long while dif is Decimal, so the stored result is rounded.
                    ' A difference such as -0.4 leaves min at 0.
                    min = Math.Min(min, dif)
                    max = Math.Max(max, dif)
                    ' Keys come straight from rv.v, so they are unique here.
                    sld.Add(kvp.Key, dif)
                End If
            End If
        Next kvp
    End Sub

    ''' <summary>
    ''' Handler for the background worker: it runs the whole report and stops early on cancellation
    ''' or on a file error. Errors are reported through e.Result.
    ''' </summary>
    Private Sub compensari_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim c As proces = e.Argument(0)
        ' The extension is appended later, as "pdf" or "xlsx".
        rf = c.outfolder(False) & "raport_compensari_" & c.timest(Date.Now) & "."
        Dim rvs As New Dictionary(Of Long, oRdat)
        Dim pos As Integer = 0
        Dim count As Integer = sps.Count
        For Each m_Sp In sps
            ' rol_lines reads mySp, so it has to be set before that call.
            mySp = m_Sp
            If mySp.detalii.Contains("Document Fisa Rol") Then
                Dim k As Long = mySp.cui
                Dim vmin As Long = 0
                Dim vmax As Long = 0
                ' The key is the CIF found in the message details, falling back to mySp.cui when
                ' none is present.
                Dim mx As New Regex("CIF=(\d{2,13})", RegexOptions.Singleline)
                Dim mc = mx.Match(mySp.detalii)
                If mc.Success Then
                    k = Long.Parse(mc.Groups(1).Captures(0).Value)
                End If
                ' Selection is checked on mySp.cui. Only the first record per key is processed;
                ' later ones for the same key are skipped.
                If sels.Contains(mySp.cui) AndAlso Not rvs.ContainsKey(k) Then
                    ' Scaling is by the count of all messages, while pos only advances on record
                    ' documents, so progress can stay below 95 during this loop.
                    bgw.ReportProgress(CInt(pos / count * 95), New Object() {0, mySp.firma})
                    Dim rv As New oRdat With {.cui = k, .firma = mySp.firma}
                    rv.err &= rol_lines(c, rv)
                    ' rv.v is replaced by the report rows. A company that parsed cleanly but lacks
                    ' differences of both signs ends with an empty rv.v and is left out of the
                    ' report.
                    If rv.err = "" Then
                        rol_comps(rv, vmin, vmax)
                        rv.v.Clear()
                        ' vmin is non-zero only if some difference was negative, and vmax only if
                        ' some was positive.
                        If vmin <> 0 AndAlso vmax <> 0 Then
                            rv.v.Add("TOTAL", New Decimal(1) {})
                            For Each kvp As KeyValuePair(Of String, Decimal) In sld
                                Dim ff(1) As Decimal
                                ' Positive differences go to the first column (arrears) and the
                                ' absolute value of negative ones to the second (surplus). For
                                ' example, sld {A: 1200, B: -300} gives A [1200, 0], B [0, 300]
                                ' and TOTAL [1200, 300].
                                If kvp.Value > 0 Then
                                    ff(0) = kvp.Value
                                Else
                                    ff(1) = Math.Abs(kvp.Value)
                                End If
                                rv.v.Add(kvp.Key, ff)
                                rv.v("TOTAL")(0) += ff(0)
                                rv.v("TOTAL")(1) += ff(1)
                            Next
                        End If
                    Else
                        ' A failed company keeps a single zero TOTAL row, so the report still
                        ' lists it, with its error text.
                        rv.v.Clear()
                        rv.v.Add("TOTAL", New Decimal(1) {})
                    End If
                    rvs.Add(k, rv)
                End If
                ' Checked after each record document; on cancellation neither file is written.
                If bgw.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If
                pos += 1
            End If
        Next m_Sp
        bgw.ReportProgress(95, New Object() {0, "Generare raport"})

        pos = 0
        Dim kt As Integer = 0
        Dim lrv As New List(Of oRdat)
        For Each kvp As KeyValuePair(Of Long, oRdat) In rvs
            ' Empty entries are dropped here, so they get neither a number nor rows.
            If kvp.Value.v.Count > 0 Then lrv.Add(kvp.Value)
        Next kvp
        lrv.Sort(Function(ByVal x As oRdat, ByVal y As oRdat) x.firma.CompareTo(y.firma))
        ' Relative column widths for the PDF. A seventh width is added later for the xlsx date
        ' column.
        Dim w() As Integer = {3, 15, 8, 46, 14, 14}
        Dim hRaport As New List(Of String)
        Dim tp As New List(Of Object)
        hRaport.AddRange({"#", "Nume", "CIF", "Denumire", "Restanță", "În plus"})
        Dim myDoc As New Document(PageSize.A4.Rotate, 30, 30, 20, 30)
        Using myDoc
            Dim wPdf As PdfWriter = Nothing
            Try
                ' If the output file cannot be created, the message becomes the worker result and
                ' nothing else is produced.
                wPdf = pdf.PdfWriter.GetInstance(myDoc, New FileStream(rf & "pdf", FileMode.Create))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try
            wPdf.PdfVersion = PdfWriter.VERSION_1_7
            myDoc.AddTitle("Raport compensări")
            myDoc.AddCreator("IxveBex")
            Dim j_events As New proces.pdfevents
            wPdf.PageEvent = j_events
            myDoc.Open()
            ' Fonts are loaded from the Windows font folder. Identity-H encoding lets Romanian
            ' diacritics render.
            FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            Dim fontHeading As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
            Dim fontColHeading As Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
            Dim fontReg As Font = FontFactory.GetFont("Arial", "Identity-H", 8)
            Dim fontFoot As Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New BaseColor(System.Drawing.Color.Gray))
            Dim myP As New Paragraph("Raport sume ce pot fi compensate", fontHeading)
            myP.Alignment = Element.ALIGN_CENTER
            Dim myT As New PdfPTable(w.Length)
            myT.SetWidths(w)
            ' The heading row repeats on every page the table spans.
            myT.HeaderRows = 1
            myT.WidthPercentage = 100
            myT.DefaultCell.BorderColor = New BaseColor(System.Drawing.Color.Black)
            myT.DefaultCell.Padding = 5
            For Each z As String In hRaport
                Dim hCol As New PdfPCell(New Phrase(z, fontColHeading))
                hCol.MinimumHeight = 30
                hCol.VerticalAlignment = Element.ALIGN_MIDDLE
                myT.AddCell(hCol)
            Next z

            For Each rv As oRdat In lrv
                pos += 1
                Dim pCell As New PdfPCell(New Phrase(CStr(pos), fontReg))
                pCell.VerticalAlignment = Element.ALIGN_MIDDLE
                pCell.HorizontalAlignment = Element.ALIGN_RIGHT
                ' The number, name and CIF cells span all rows of the company, so their Rowspan
                ' must equal the count of entries emitted in the loop below.
                pCell.Rowspan = rv.v.Count
                myT.AddCell(pCell)

                pCell = New PdfPCell(New Phrase(rv.firma, fontReg))
                pCell.VerticalAlignment = Element.ALIGN_MIDDLE
                pCell.Rowspan = rv.v.Count
                myT.AddCell(pCell)

                pCell = New PdfPCell(New Phrase(rv.cui, fontReg))
                pCell.VerticalAlignment = Element.ALIGN_MIDDLE
                pCell.HorizontalAlignment = Element.ALIGN_RIGHT
                pCell.Rowspan = rv.v.Count
                myT.AddCell(pCell)

                For Each kvp As KeyValuePair(Of String, Decimal()) In rv.v
                    Dim ks As String = kvp.Key
                    ' The TOTAL row carries the status. With no parsed date it reads as a failure;
                    ' otherwise it shows the date and still ends in "TOTAL". Any error text is put
                    ' in front.
                    If ks = "TOTAL" Then
                        If rv.data = Date.MinValue Then
                            ks = "Procesarea fișei rol a eșuat"
                        Else
                            ks = "Informații disponibile la " & rv.data.ToString("dd.MM.yyyy") & " | " & ks
                        End If
                        If Not rv.err = "" Then
                            ks = rv.err & ks
                        End If
                        If kvp.Value(1) > 0 Then
                            kt += 1
                        End If
                    End If
                    pCell = New PdfPCell(New Phrase(ks, fontReg))
                    ' Every row of a company whose date was not parsed is shaded, as a visual
                    ' flag.
                    If rv.data = Date.MinValue Then
                        pCell.BackgroundColor = New BaseColor(System.Drawing.Color.LightSalmon)
                    End If
                    pCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    ' Text ending in "TOTAL" marks the summary row, which is right-aligned and has
                    ' bold amounts.
                    If ks.EndsWith("TOTAL") Then
                        pCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    End If
                    myT.AddCell(pCell)
                    For ds As Integer = 0 To 1
                        pCell = New PdfPCell(New Phrase(kvp.Value(ds).ToString("N0"), If(ks.EndsWith("TOTAL"), fontColHeading, fontReg)))
                        pCell.VerticalAlignment = Element.ALIGN_MIDDLE
                        pCell.HorizontalAlignment = Element.ALIGN_RIGHT
                        myT.AddCell(pCell)
                    Next ds
                Next kvp
            Next rv
            ' The table is added after the heading and timestamp, and the legend follows it.
            Dim footx As Paragraph = New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), fontFoot)
            footx.Alignment = Element.ALIGN_CENTER
            myT.SpacingBefore = 15
            myDoc.Add(myP)
            myDoc.Add(footx)
            myDoc.Add(myT)
            footx = New Paragraph("Restanță = Coloana 7.Obligația de plată neachitată. În plus = Coloana 13.Diferență", fontReg)
            footx.SpacingBefore = 5
            myDoc.Add(footx)

            ' pos now counts the companies written to the table; zero means the table has no body
            ' rows.
            If pos = 0 Then
                myDoc.Add(New Paragraph("Nu au fost găsite documente tip ""Document fisa rol"" în lista de mesaje SPV.", fontFoot))
            End If
            myDoc.Close()
        End Using
        Using z As New ExcelPackage
            Dim ws As ExcelWorksheet
            ws = z.Workbook.Worksheets.Add("Compensari")
            ws.Row(1).Height = 30
            hRaport.Add("Data fișei")
            ' The workbook gains a date column of width 8. Sheet widths are the PDF widths times
            ' 1.5.
            ReDim Preserve w(w.Length)
            w(w.GetUpperBound(0)) = 8
            Dim ow As Integer = 1
            For Each q As String In hRaport
                ws.Column(ow).Width = w(ow - 1) * 1.5
                ws.Cells(1, ow).Value = q
                ow += 1
            Next q
            Dim row As Integer = 2
            For Each rv As oRdat In lrv
                For Each kvp As KeyValuePair(Of String, Decimal()) In rv.v
                    If Not kvp.Key = "TOTAL" Then
                        ' TOTAL rows are left out of the sheet. The number runs across all
                        ' companies, from 1.
                        ws.Cells(row, 1).Value = row - 1
                        ws.Cells(row, 2).Value = rv.firma
                        ws.Cells(row, 3).Value = rv.cui
                        ws.Cells(row, 4).Value = kvp.Key
                        Dim k As Integer = 5
                        For ds As Integer = 0 To 1
                            ws.Cells(row, k).Value = kvp.Value(ds)
                            k += 1
                        Next ds
                        'data
                        ws.Cells(row, k).Value = rv.data
                        row += 1
                    End If
                Next kvp
            Next rv
            ' The range keeps at least one body row under the header, so the table can be created
            ' even when no rows were written.
            Using er As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                er.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim myTable As ExcelTable = ws.Tables.Add(er, "tblt")
                myTable.TableStyle = (TableStyles.Light14)
                myTable.ShowFilter = True
                myTable.ShowTotal = True
                myTable.Columns(0).TotalsRowLabel = "Total"
                ' In the totals row, the CIF column counts rows and the two amount columns, sheet
                ' columns 5 and 6, are summed.
                myTable.Columns(2).TotalsRowFunction = (RowFunctions.Count)
                For ow = 4 To 5
                    ws.Column(ow + 1).Style.Numberformat.Format = "#,##0"
                    myTable.Columns(ow).TotalsRowFunction = RowFunctions.Sum
                Next ow
                ' The date column uses the short date pattern of the current culture.
                ws.Column(7).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
            End Using
            c.xlsxfit(z, "Raport compensări")
            Try
                z.SaveAs(New FileInfo(rf & "xlsx"))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try
        End Using
        ' Opens whichever of the two files matches the extension held in format.
        Process.Start(rf & format)
        bgw.ReportProgress(100, New Object() {0, "Gata"})
    End Sub

End Class
