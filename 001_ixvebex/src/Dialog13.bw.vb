Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports OfficeOpenXml
Imports System.IO
Imports System.Text.RegularExpressions
Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Report "R" (Declarații). e.Argument is {proces, year, fper, finex}. For every selected
    ''' company it counts, per declaration type and per month of the chosen year, the declarations
    ''' filed with an OK receipt (stare 20 or 21). Writes rf & "pdf" and rf & "xlsx", opens the one
    ''' matching format, and sets e.Result to "" or the error text.
    ''' </summary>
    Private Sub decr_bw(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim input As Object = e.Argument
        Dim p As proces = CType(input(0), proces)
        Dim an As String = CType(input(1), String)
        ' rf ends with a dot, and the pdf and xlsx extensions are appended to it later.
        rf = p.outfolder(False) & "raport_declaratii_" & p.timest(DateTime.Now) & "."
        Dim luni As String() = {"Ian", "Feb", "Mar", "Apr", "Mai", "Iun", "Iul", "Aug", "Sep", "Oct", "Noi", "Dec"}
        Dim ncf As Integer = 0

        bgw.ReportProgress(0, New Object() {0, "Centralizare declarații"})
        Dim des0 As New Dictionary(Of Long, List(Of proces.oDe))
        Dim dels As List(Of proces.oDe) = p.db.GetCollection(Of proces.oDe)("de").Find(Builders(Of proces.oDe).Filter.And(
            Builders(Of proces.oDe).Filter.Gte(Of String)("luna", an & ".01"),
            Builders(Of proces.oDe).Filter.Lte(Of String)("luna", an & ".12"),
            Builders(Of proces.oDe).Filter.In(Of Long)("cui", sels),
            Builders(Of proces.oDe).Filter.In(Of Integer)("stare_tip", New Integer() {20, 21}))).ToList
        For Each de As proces.oDe In dels
            If Not des0.ContainsKey(de.cui) Then des0.Add(de.cui, New List(Of proces.oDe))
            des0(de.cui).Add(de)
        Next
        Dim cds As New List(Of oRdr)
        For Each cf As KeyValuePair(Of Long, proces.oCf) In cfs
            If pas(ncf, cfs.Count, cf.Value.firma) Then
                e.Cancel = True
                Exit Sub
            End If
            ncf += 1
            If Not sels.Contains(cf.Key) Then Continue For
            Dim cd As New oRdr With {.nume = cf.Value.firma, .cui = cf.Value._id, .res = cf.Value.res}
            If des0.ContainsKey(cf.Key) Then
                For Each de As proces.oDe In des0(cf.Key)
                    ' luna is "yyyy.MM", so the month is read from positions 5-6.
                    Dim lu As Integer = 0
                    If de.luna.Length = 7 AndAlso Integer.TryParse(de.luna.Substring(5, 2), lu) AndAlso lu >= 1 AndAlso lu <= 12 Then
                        Dim tp As String = de.tip & If(de.tip = "A4200" AndAlso de.amef.Length >= 10, " " & de.amef.Substring(0, 10), "")
                        If Not cd.tips.ContainsKey(tp) Then cd.tips.Add(tp, New Integer(11) {})
                        cd.tips(tp)(lu - 1) += 1
                    End If
                Next
            Else
                ' A company with nothing filed in the year is kept, with a single empty row.
                cf.Value.obs = "Nicio declarație depusă în " & an
            End If
            cds.Add(cd)
        Next
        ' Sorted by company name so the PDF and the sheet list companies in the same order.
        cds.Sort(Function(r1, r2) r1.nume.CompareTo(r2.nume))
        bgw.ReportProgress(95, New Object() {0, "Generare raport"})

        Dim colh As New List(Of String)
        colh.AddRange({"Nume", "CIF", "Declarație"})
        colh.AddRange(luni)
        colh.Add("Total")
        Dim xrows As New List(Of Object())
        For Each cd In cds
            For Each rs As KeyValuePair(Of String, Integer()) In cd.tips
                Dim row As New List(Of Object) From {cd.nume, cd.cui, rs.Key}
                For lu As Integer = 0 To 11
                    row.Add(rs.Value(lu))
                Next
                row.Add(rs.Value.Sum)
                row.Add(cd.res)
                xrows.Add(row.ToArray)
            Next
        Next
        ' Columns 3 to 15 of the sheet are the twelve months and the yearly total.
        e.Result = raport(p, "Raport Declaratii", "Declarații depuse în anul " & an & " (număr pe luna de raportare)",
            colh, {22, 8, 8, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 3, 4},
            Sub(table, timessmall, timesbig)
                For Each cd1 In cds
                    ' Name and CIF span one row per declaration type, or the single empty row.
                    Dim oct As Integer = Math.Max(1, cd1.tips.Count)
                    Dim pdfCell As PdfPCell = celula(cd1.nume, timessmall)
                    pdfCell.Rowspan = oct
                    table.AddCell(pdfCell)
                    pdfCell = celula(cd1.cui, timessmall, Element.ALIGN_RIGHT)
                    pdfCell.Rowspan = oct
                    table.AddCell(pdfCell)
                    If cd1.tips.Count = 0 Then
                        pdfCell = celula("-", timessmall)
                        pdfCell.Colspan = 14
                        table.AddCell(pdfCell)
                    End If
                    For Each rs As KeyValuePair(Of String, Integer()) In cd1.tips
                        table.AddCell(celula(rs.Key, timessmall))
                        For lu As Integer = 0 To 11
                            table.AddCell(celula(If(rs.Value(lu) > 0, CStr(rs.Value(lu)), ""), timessmall, Element.ALIGN_CENTER))
                        Next
                        table.AddCell(celula(CStr(rs.Value.Sum), timesbig, Element.ALIGN_CENTER))
                    Next
                Next
            End Sub,
            "Declaratii" & an, xrows, Enumerable.Range(3, 13))
    End Sub

    ''' <summary>
    ''' Report "BIL" (Bilanțuri anuale). e.Argument is {proces, year, fper, finex}. The SPV
    ''' documents "duplicat Istoric bilant" of the selected companies are read, and each text line
    ''' that names a financial year gives that year's registration number (index). The report shows
    ''' the five financial years ending with the chosen year; a year with no entry is "lipsă", and a
    ''' year before the company's first listed balance sheet is left empty.
    ''' </summary>
    Private Sub bilanturi_bw(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim input As Object = e.Argument
        Dim p As proces = CType(input(0), proces)
        Dim an As Integer = Integer.Parse(CType(input(1), String))
        rf = p.outfolder(False) & "raport_bilanturi_" & p.timest(DateTime.Now) & "."
        Dim ani As New List(Of Integer)
        For a As Integer = an - 4 To an
            ani.Add(a)
        Next
        ' A year standing alone (not part of a date such as 25.05.2023) and a number of at least
        ' six digits, the registration index.
        Dim rean As New Regex("(?<![\d\.\/\-])(20[0-9]{2})(?![\d\.\/\-])")
        Dim reidx As New Regex("(?<![\d\.\/])(\d{6,18})(?![\d\.\/])")

        Dim bucket As New GridFSBucket(p.db)
        Dim cds As New Dictionary(Of Long, oRbil)
        Dim j As Integer = 0
        For Each mySp In sps
            If pas(j, sps.Count, mySp.firma) Then
                e.Cancel = True
                Exit Sub
            End If
            j += 1
            If Not (sels.Contains(mySp.cui) AndAlso mySp.detalii.Contains("duplicat Istoric bilant") AndAlso cfs.ContainsKey(mySp.cui)) Then Continue For
            If Not cds.ContainsKey(mySp.cui) Then
                Dim cf As proces.oCf = cfs(mySp.cui)
                cds.Add(mySp.cui, New oRbil With {.cui = cf._id, .firma = cf.firma, .res = cf.res})
            End If
            Dim cd As oRbil = cds(mySp.cui)
            Try
                Dim pdfin As New PdfReader(bucket.DownloadAsBytes(mySp.file_PDF))
                Dim dt As String = ""
                For page As Integer = 1 To pdfin.NumberOfPages
                    dt += PdfTextExtractor.GetTextFromPage(pdfin, page, New LocationTextExtractionStrategy) + Environment.NewLine
                Next
                pdfin.Close()
                For Each ln As String In dt.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
                    Dim ma As Match = rean.Match(ln)
                    If ma.Success Then
                        Dim a As Integer = Integer.Parse(ma.Groups(1).Value)
                        If a >= 2000 AndAlso a <= Date.Today.Year Then
                            Dim mi As Match = reidx.Match(ln)
                            ' -1 marks a balance sheet listed without a readable index.
                            Dim idx As Long = -1
                            If mi.Success Then idx = Long.Parse(mi.Groups(1).Value)
                            ' The first document read for a year wins; a later one only fills a
                            ' missing index.
                            If Not cd.ans.ContainsKey(a) Then
                                cd.ans.Add(a, idx)
                            ElseIf cd.ans(a) = -1 Then
                                cd.ans(a) = idx
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                cfs(mySp.cui).obs &= ex.Message & Environment.NewLine
            End Try
        Next
        Dim l As New List(Of oRbil)
        For Each cd In cds.Values
            ' startan is the first financial year listed for the company.
            If cd.ans.Count > 0 Then cd.startan = cd.ans.Keys.First
            For Each a In ani
                If a >= cd.startan AndAlso Not cd.ans.ContainsKey(a) AndAlso a < Date.Today.Year Then
                    cfs(CLng(cd.cui)).obs &= "Bilanț lipsă pentru " & a & Environment.NewLine
                End If
            Next
            l.Add(cd)
        Next
        l.Sort(Function(r1, r2) r1.firma.CompareTo(r2.firma))
        bgw.ReportProgress(95, New Object() {0, "Generare raport"})

        Dim colh As New List(Of String)
        colh.AddRange({"Nume", "CIF"})
        For Each a In ani
            colh.Add(a.ToString)
        Next
        Dim xrows As New List(Of Object())
        For Each cd In l
            Dim row As New List(Of Object) From {cd.firma, cd.cui}
            For Each a In ani
                row.Add(If(cd.ans.ContainsKey(a) AndAlso cd.ans(a) > 0, CObj(cd.ans(a)), CObj(bilval(cd, a))))
            Next
            row.Add(cd.res)
            xrows.Add(row.ToArray)
        Next
        e.Result = raport(p, "Raport Bilanturi", "Bilanțuri anuale depuse " & ani(0) & " - " & an & " (index înregistrare)",
            colh, {30, 10, 10, 10, 10, 10, 10},
            Sub(table, timessmall, timesbig)
                For Each cd In l
                    table.AddCell(celula(cd.firma, timessmall))
                    table.AddCell(celula(cd.cui, timessmall, Element.ALIGN_RIGHT))
                    For Each a In ani
                        Dim pdfCell As PdfPCell = celula(bilval(cd, a), timessmall, Element.ALIGN_RIGHT)
                        ' A missing balance sheet is shaded.
                        If bilval(cd, a) = "lipsă" Then pdfCell.BackgroundColor = New BaseColor(Color.MistyRose)
                        table.AddCell(pdfCell)
                    Next
                Next
            End Sub,
            "Bilanturi" & an, xrows, Nothing)
    End Sub

    ''' <summary>
    ''' Cell text for financial year a: the index, "depus" when listed without one, "lipsă" from
    ''' the first listed year on, and "" before it.
    ''' </summary>
    Private Function bilval(cd As oRbil, a As Integer) As String
        If cd.ans.ContainsKey(a) Then Return If(cd.ans(a) > 0, cd.ans(a).ToString, "depus")
        If a >= cd.startan AndAlso a < Date.Today.Year Then Return "lipsă"
        Return ""
    End Function

    ''' <summary>
    ''' Progress of item i of n (up to 95%, the rest is the writing) with its name; True when the
    ''' user has cancelled.
    ''' </summary>
    Private Function pas(i As Integer, n As Integer, nume As String) As Boolean
        bgw.ReportProgress(CInt(i / Math.Max(1, n) * 95), New Object() {0, nume})
        Return bgw.CancellationPending
    End Function

    ''' <summary>
    ''' A vertically centred table cell; al is the horizontal alignment, -1 keeps the default.
    ''' </summary>
    Private Function celula(s As String, f As iTextSharp.text.Font, Optional al As Integer = -1) As PdfPCell
        Dim c As New PdfPCell(New Phrase(s, f))
        c.VerticalAlignment = Element.ALIGN_MIDDLE
        If al >= 0 Then c.HorizontalAlignment = al
        Return c
    End Function

    ''' <summary>
    ''' Writes a report as the other report workers write theirs: rf & "pdf" (landscape A4, the
    ''' title antet, a table of the column heads colh with the relative widths wi and the rows that
    ''' pdfrows adds with the row and bold fonts, then the footer), and rf & "xlsx" (sheet foaie, the
    ''' heads colh and "Responsabil" over xrows; with sume, a totals row summing those columns).
    ''' Opens the file of the chosen format and returns "", or the error text.
    ''' </summary>
    Private Function raport(p As proces, titlu As String, antet As String, colh As List(Of String), wi As Integer(),
                            pdfrows As Action(Of PdfPTable, iTextSharp.text.Font, iTextSharp.text.Font),
                            foaie As String, xrows As List(Of Object()), sume As IEnumerable(Of Integer)) As String
        ' Fonts are registered from the Windows folder so "Arial" resolves, and Identity-H encodes
        ' the Romanian diacritics.
        iTextSharp.text.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
        Dim times As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 12)
        Dim timesbig As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
        Dim timessmall As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 8)
        Dim timextra As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New BaseColor(Color.Gray))
        Dim writer As PdfWriter = Nothing
        Dim doc As New Document(PageSize.A4.Rotate, 30, 30, 20, 30)
        Try
            writer = PdfWriter.GetInstance(doc, New FileStream(rf & "pdf", FileMode.Create))
        Catch ex As Exception
            Return ex.Message
        End Try
        writer.PdfVersion = PdfWriter.VERSION_1_7
        doc.AddTitle(titlu)
        doc.AddCreator("IxveBex")
        writer.PageEvent = New proces.pdfevents
        doc.Open()
        Dim header As New Paragraph(antet, times)
        header.Alignment = Element.ALIGN_CENTER
        Dim table As New PdfPTable(wi.Length)
        table.HeaderRows = 1
        table.SetWidths(wi)
        table.WidthPercentage = 100
        table.DefaultCell.BorderColor = New BaseColor(Color.Black)
        table.DefaultCell.Padding = 5
        For Each cl As String In colh
            Dim pdfCell As PdfPCell = celula(cl, timesbig)
            pdfCell.MinimumHeight = 30
            table.AddCell(pdfCell)
        Next
        pdfrows(table, timessmall, timesbig)
        Dim footer As New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), timextra)
        footer.Alignment = Element.ALIGN_CENTER
        table.SpacingBefore = 10.0F
        doc.Add(header)
        doc.Add(footer)
        doc.Add(table)
        doc.Close()

        Dim package As New ExcelPackage()
        Dim xws As ExcelWorksheet = package.Workbook.Worksheets.Add(foaie)
        xws.Row(1).Height = 30
        Dim x As Integer = 1
        For Each row As Object() In New List(Of Object()) From {colh.Concat({"Responsabil"}).ToArray}.Concat(xrows)
            For cc As Integer = 1 To row.Length
                xws.Cells(x, cc).Value = row(cc - 1)
            Next
            x += 1
        Next
        Using rgs As ExcelRange = xws.Cells(xws.Dimension.Start.Row, xws.Dimension.Start.Column, Math.Max(2, xws.Dimension.End.Row), xws.Dimension.End.Column)
            rgs.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
            Dim t2 As OfficeOpenXml.Table.ExcelTable = xws.Tables.Add(rgs, "tbla")
            t2.TableStyle = OfficeOpenXml.Table.TableStyles.Light14
            t2.ShowFilter = True
            If sume IsNot Nothing Then
                t2.ShowTotal = True
                t2.Columns(0).TotalsRowLabel = "Total"
                For Each ci In sume
                    t2.Columns(ci).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Sum
                Next
            End If
            rgs.AutoFitColumns()
        End Using
        p.xlsxfit(package, titlu)
        Try
            package.SaveAs(New FileInfo(rf & "xlsx"))
        Catch ex As Exception
            Return ex.Message
        End Try
        Diagnostics.Process.Start(rf & format)
        bgw.ReportProgress(100, New Object() {0, "Gata"})
        Return ""
    End Function
End Class
