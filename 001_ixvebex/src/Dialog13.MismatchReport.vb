' Builds a mismatch report in PDF and Excel form on a background worker from the entries in sps
' whose cui is in sels and whose detalii starts with the "Document NeconcordanteD394" prefix. Each
' matching entry is expanded through myProces.neconcordante_xls into oVtva rows, and the rows are
' merged per cui into oRnec groups. The groups are sorted by firm, with each group's rows sorted
' by month, and then written to rf & "pdf" and rf & "xlsx" under the shared timestamped base name.
' Failures to create either file are returned through e.Result, and cancellation is honoured only
' while the entries are being scanned.
Imports System.ComponentModel
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as a BackgroundWorker DoWork handler; e.Argument(0) must be a proces, and the shared
    ''' field rf is set here so both outputs and the final Process.Start use one base name ending in
    ''' a dot.
    ''' </summary>
    Private Sub raport_neconcordante_bw(sender As Object, e As DoWorkEventArgs)
        Dim myProces As proces = e.Argument(0)
        Dim ds As New Dictionary(Of String, oRnec)
        Dim j = 0
        rf = myProces.outfolder(False) & "raport_neconcordante_" & myProces.timest(DateTime.Now) & "."
        For Each mySp In sps
            ' Progress covers 0–95 and j counts only matching entries, so with 3 matches out of 10
            ' entries the value is CInt(28.5) = 28 (rounded to even); the second slot carries the
            ' firm name for display.
            bgw.ReportProgress(CInt((j / sps.Count * 95)), {0, mySp.firma})
            If sels.Contains(mySp.cui) AndAlso mySp.detalii.StartsWith("Document NeconcordanteD394") Then
                Dim ds1 As New List(Of proces.oVtva)
                Dim dm = ""
                myProces.neconcordante_xls(mySp, "", ds1, dm, False)

                ' Several matching documents for the same cui append to one group rather than
                ' producing duplicate firms in the report.
                If ds.ContainsKey(mySp.cui) Then
                    ds(mySp.cui).v.AddRange(ds1)
                Else
                    Dim myNec As New oRnec With {.cui = mySp.cui, .firma = mySp.firma, .v = ds1}
                    ds.Add(mySp.cui, myNec)
                End If
                j += 1
            End If
            ' Cancellation is checked once per scanned entry; after this loop, report generation
            ' can no longer be cancelled.
            If bgw.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
        Next
        Dim k = 0
        Dim l As New List(Of oRnec)
        For Each a In ds

            ' Rows are ordered by comparing luna as text, not as a date.
            a.Value.v.Sort(Function(x, y) String.Compare(x.luna, y.luna))
            l.Add(a.Value)
        Next
        bgw.ReportProgress(95, {0, "Generare raport"})
        l.Sort(Function(x, y) String.Compare(CStr(x.firma), CStr(y.firma)))
        ' Relative column widths, one per header in NL; the PDF uses them as proportions and the
        ' Excel sheet scales each by 1.5.
        Dim myWidths() = {3, 16, 7, 5, 2, 26, 7, 2, 7, 7, 18}
        Dim NL As New List(Of String)
        Dim vv As New List(Of Object)
        NL.AddRange({"#", "Nume", "CIF", "Lună", "T", "Partener", "CIF partener", "C", "Bază firmă SPV", "Bază partener SPV", "Neconcordanțe"})
        Using d As New Document(PageSize.A4.Rotate, 30, 30, 20, 30)
            Dim iwriter As PdfWriter = Nothing
            Try
                ' If the PDF file cannot be created (for example it is open elsewhere), the
                ' message becomes the worker result and neither file is written.
                iwriter = PdfWriter.GetInstance(d, New FileStream(rf & "pdf", FileMode.Create))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try

            iwriter.PdfVersion = "7"c
            d.AddTitle("Raport neconcordante")
            d.AddCreator("IxveBex")

            Dim ev As New proces.pdfevents
            iwriter.PageEvent = ev

            d.Open()

            FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            ' Identity-H encoding lets the Arial fonts render the diacritics used in the headers
            ' and data.
            Dim f14 = FontFactory.GetFont("Arial", "Identity-H", 12)
            Dim f2 = FontFactory.GetFont("Arial", "Identity-H", 9, 1)
            Dim f1 = FontFactory.GetFont("Arial", "Identity-H", 8)
            Dim f8 = FontFactory.GetFont("Arial", "Identity-H", 6, 0, New BaseColor(System.Drawing.Color.Gray))
            Dim p = New Paragraph("Raport verificare neconcordanțe", f14)
            p.Alignment = 1

            Dim table As PdfPTable = New PdfPTable(11)
            table.SetWidths(myWidths)
            ' Marks the first row as a header so it repeats on each PDF page.
            table.HeaderRows = 1
            table.WidthPercentage = 100
            table.DefaultCell.BorderColor = New BaseColor(System.Drawing.Color.Black)
            table.DefaultCell.Padding = 5
            j = 1
            For Each s In NL
                Dim c = New PdfPCell(New Phrase(s, f2))
                c.MinimumHeight = 30
                c.VerticalAlignment = Element.ALIGN_MIDDLE
                table.AddCell(c)
                j += 1
            Next
            For Each t In l
                k += 1
                ' k numbers firms, not rows; the firm's number, name and cui cells span all of its
                ' rows.
                Dim c1 = New PdfPCell(New Phrase(k, f1))
                c1.VerticalAlignment = Element.ALIGN_MIDDLE
                c1.HorizontalAlignment = Element.ALIGN_RIGHT
                c1.Rowspan = t.v.Count
                table.AddCell(c1)
                c1 = New PdfPCell(New Phrase(t.firma, f1))
                c1.VerticalAlignment = Element.ALIGN_MIDDLE
                c1.Rowspan = t.v.Count
                table.AddCell(c1)
                c1 = New PdfPCell(New Phrase(t.cui, f1))
                c1.VerticalAlignment = Element.ALIGN_MIDDLE
                c1.HorizontalAlignment = Element.ALIGN_RIGHT
                c1.Rowspan = t.v.Count
                table.AddCell(c1)
                If t.v.Count > 0 Then
                    For Each a In t.v
                        c1 = New PdfPCell(New Phrase(a.luna, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.tip, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.firma, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.cui, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.cota, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        c1.HorizontalAlignment = Element.ALIGN_RIGHT
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.baza_f, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        c1.HorizontalAlignment = Element.ALIGN_RIGHT
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.baza_p, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        c1.HorizontalAlignment = Element.ALIGN_RIGHT
                        table.AddCell(c1)
                        c1 = New PdfPCell(New Phrase(a.msg, f1))
                        c1.VerticalAlignment = Element.ALIGN_MIDDLE
                        ' Highlights a row when the two base amounts differ as text, so equal
                        ' values written differently are also highlighted.
                        If a.baza_f <> a.baza_p Then
                            c1.BackgroundColor = New BaseColor(System.Drawing.Color.LightSalmon)
                        End If
                        table.AddCell(c1)
                    Next
                Else
                    ' A firm with no rows gets a single message cell spanning the eight detail
                    ' columns.
                    c1 = New PdfPCell(New Phrase("Nu există neconcordanțe", f1))
                    c1.VerticalAlignment = Element.ALIGN_MIDDLE
                    c1.Colspan = 8
                    table.AddCell(c1)
                End If
            Next
            Dim p55 = New Paragraph("BelriLix . " & DateTime.Now.ToString("dd.MM.yyyy HH:mm"), f8)
            p55.Alignment = 1
            table.SpacingBefore = 15
            ' Order on the page: title, timestamp line, then the table; the extra note is added
            ' only when no firm was reported.
            d.Add(p)
            d.Add(p55)
            d.Add(table)
            If k = 0 Then
                d.Add(New Paragraph("Nu au fost găsite documente tip ""Document NeconcordanteD394"" în lista de mesaje SPV.", f8))
            End If
            d.Close()
        End Using

        Using pk As New ExcelPackage
            Dim ws = pk.Workbook.Worksheets.Add("Sheet1")
            ws.Row(1).Height = 30
            j = 1
            For Each s In NL
                ' Columns are 1-based in the worksheet, so width index j - 1 maps to the same
                ' entry the PDF used.
                ws.Column(j).Width = myWidths(j - 1) * 1.5
                ws.Cells(1, j).Value = s
                j += 1
            Next

            Dim i = 2
            For Each t In l
                vv.Clear()
                If t.v.Count > 0 Then
                    For Each a In t.v
                        Dim cota As Decimal = 0
                        ' Non-numeric rate or base text becomes 0, and numeric text is parsed with
                        ' invariant culture so a dot is read as the decimal separator.
                        If IsNumeric(a.cota) Then
                            cota = Decimal.Parse(a.cota, System.Globalization.CultureInfo.InvariantCulture)
                        End If
                        Dim baza_f As Decimal = 0
                        If IsNumeric(a.baza_f) Then
                            baza_f = Decimal.Parse(a.baza_f, System.Globalization.CultureInfo.InvariantCulture)
                        End If
                        Dim baza_p As Decimal = 0
                        If IsNumeric(a.baza_p) Then
                            baza_p = Decimal.Parse(a.baza_p, System.Globalization.CultureInfo.InvariantCulture)
                        End If
                        vv.Clear()
                        ' Each detail row repeats the firm name and cui instead of merging cells,
                        ' so the Excel filter works on every row; the first column holds the sheet
                        ' row number i.
                        vv.AddRange({i, t.firma, t.cui, a.luna, a.tip, a.firma, a.cui, cota, baza_f, baza_p, a.msg})
                        j = 1
                        For Each v In vv
                            ws.Cells(i, j).Value = v
                            j += 1
                        Next
                        i += 1
                    Next
                Else
                    vv.Clear()
                    ' A firm with no rows still gets one line, with the detail columns left empty.
                    vv.AddRange({i, t.firma, t.cui, "", "", "", "", "", "", "", ""})
                    j = 1
                    For Each v In vv
                        ws.Cells(i, j).Value = v
                        j += 1
                    Next
                    i += 1
                End If
            Next
            ' Math.Max keeps at least one body row under the header when no firm was written, so
            ' the table range is never the header row alone.
            Using ra = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                ra.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim tblg As ExcelTable = ws.Tables.Add(ra, "tbl")
                tblg.TableStyle = TableStyles.Light14
                tblg.ShowFilter = True
            End Using
            ' Runs after the table is added, so the shared helper sees the finished sheet.
            myProces.xlsxfit(pk, "Raport Neconcordanțe")
            Try
                ' A save failure is reported through e.Result the same way as the PDF failure, and
                ' the opening of the report is skipped.
                pk.SaveAs(New FileInfo(rf & "xlsx"))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try
        End Using

        ' Opens the generated file whose extension is appended from format, then reports
        ' completion at 100.
        Process.Start(rf & format)
        bgw.ReportProgress(100, {0, "Gata"})
    End Sub
End Class
