' Builds, on a background worker, a report of the differences between the first and the last
' declared value of each obligation per month, for the selected firms over one month or one year.
' Declarations in the period are read from the MongoDB "de" collection and grouped by firm. For
' each obligation and month the code keeps the entries with the lowest and highest recip_id, and
' drops those whose values did not change. The remaining rows go to a landscape PDF table through
' iTextSharp and to an Excel table through EPPlus. Both files share the path prefix in rf, and
' progress is reported through bgw.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports OfficeOpenXml
Imports System.IO
Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DoWork handler: e.Argument must be an object array holding a proces at index 0 and the
    ''' period string at index 1, either a four-character year or a month value.
    ''' </summary>
    Private Sub rectificative_bw(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim input As Object = e.Argument
        Dim p As proces = CType(input(0), proces)
        Dim per As String = CType(input(1), String)
        ' rf ends with a dot, so appending "pdf" or "xlsx" gives the two output file names with
        ' the same timestamp.
        rf = p.outfolder(False) & "raport_rectificative_" & p.timest(DateTime.Now) & "."
        Dim doc As New Document()
        iTextSharp.text.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
        Dim times As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 12)
        Dim timesbig As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
        Dim timessmall As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 8)
        Dim timextra As iTextSharp.text.Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New BaseColor(Color.Gray))
        ' The Using block wraps the whole report, so the package is disposed even when an early
        ' Exit Sub leaves after a file error.
        Using package As New ExcelPackage()
        Dim pf As String = per
        Dim ps As String = per
        ' A four-character year is widened to the range year.01 to year.12; any other value leaves
        ' pf and ps equal, so only that one luna matches. The filter compares luna as strings, so
        ' it relies on luna having the same fixed-width form.
        If per.Length = 4 Then
            pf = per + ".01"
            ps = per + ".12"
        End If
        Dim ncf As Integer = 0

        bgw.ReportProgress(0, New Object() {0, "Centralizare firme"})
        Dim cds As New List(Of oRdf)
        ' Maps each cui to its declarations, in the descending _id order returned by the query.
        Dim des0 As New Dictionary(Of Long, List(Of proces.oDe))
        Dim gridFS = New MongoDB.Driver.GridFS.GridFSBucket(p.db)
        Dim dels As List(Of proces.oDe) = p.db.GetCollection(Of proces.oDe)("de").Find(Builders(Of proces.oDe).Filter.And(
            Builders(Of proces.oDe).Filter.Gte(Of String)("luna", pf),
            Builders(Of proces.oDe).Filter.Lte(Of String)("luna", ps),
            Builders(Of proces.oDe).Filter.In(Of Integer)("stare_tip", New Integer() {20, 21}))).Sort(Builders(Of proces.oDe).Sort.Descending("_id")).ToList
        For Each de As proces.oDe In dels
            If Not des0.ContainsKey(de.cui) Then des0.Add(de.cui, New List(Of proces.oDe))
            des0(de.cui).Add(de)
        Next
        ' Progress is advanced before the selection check, so skipped firms still move the bar;
        ' for example, firm 5 of 20 reports 5/20*95 = 23.75, passed on as 24.
        For Each cf As KeyValuePair(Of Long, proces.oCf) In cfs
            bgw.ReportProgress(ncf / cfs.Count * 95, New Object() {0, cf.Value.firma})
            ncf += 1
            ' Only firms whose key is in sels get a report entry.
            If Not sels.Contains(cf.Key) Then
                Continue For
            End If
            Dim cd As New oRdf With {.nume = cf.Value.firma, .cui = cf.Value._id, .res = cf.Value.res}
            Dim prio As String = ""
            With cd
                If des0.ContainsKey(cf.Value._id) Then
                    For Each de As proces.oDe In des0(cf.Value._id)
                        For Each pl As proces.oPlata In de.plati
                            ' Payments whose oblig has no entry in trez_obl are ignored and never
                            ' reach the report.
                            If p.trez_obl.ContainsKey(pl.oblig) Then
                                Dim des As String = p.trez_obl(pl.oblig).des
                                prio = pl.oblig
                                If Not .obes.ContainsKey(prio) Then
                                    .obes.Add(prio, New oRdst With {.nue = des})
                                End If
                                If Not .obes(prio).luns.ContainsKey(de.luna) Then
                                    ' The first declaration seen for a month seeds both ends with
                                    ' its own recip_id, date and value. The checks below then move
                                    ' each end outward.
                                    .obes(prio).luns.Add(de.luna, New oRdsl With {.data_init = de.recip_data.toRomanianTime, .data_final = de.recip_data.toRomanianTime, .recip_init = de.recip_id, .recip_final = de.recip_id, .val_init = pl.val, .val_final = pl.val})
                                End If
                                ' Example: recip_ids 5, 9, 3 in that order give a seed of 5/5,
                                ' then final becomes 9, then init becomes 3. The order of the
                                ' declarations therefore does not change the result.
                                With .obes(prio).luns(de.luna)
                                    If .recip_init > de.recip_id Then
                                        .data_init = de.recip_data.toRomanianTime
                                        .val_init = pl.val
                                        .recip_init = de.recip_id
                                    End If
                                    If .recip_final < de.recip_id Then
                                        .data_final = de.recip_data.toRomanianTime
                                        .val_final = pl.val
                                        .recip_final = de.recip_id
                                    End If
                                End With
                            End If
                        Next
                    Next
                    ' Keys to remove are collected first and removed afterwards, because removing
                    ' from a Dictionary while enumerating it throws.
                    Dim rms As New List(Of String)
                    For Each rs As KeyValuePair(Of String, oRdst) In .obes
                        prio = rs.Key
                        Dim rms0 As New List(Of String)
                        For Each rr As KeyValuePair(Of String, oRdsl) In rs.Value.luns
                            ' A month whose initial and final values are equal has no correction
                            ' worth reporting. This includes months with a single declaration.
                            If rr.Value.val_init = rr.Value.val_final Then
                                rms0.Add(rr.Key)
                            End If
                        Next
                        For Each rr As String In rms0
                            rs.Value.luns.Remove(rr)
                        Next
                        ' An obligation left with no months is removed too, so every remaining
                        ' obligation has at least one row.
                        If rs.Value.luns.Count = 0 Then rms.Add(rs.Key)
                    Next
                    For Each rr As String In rms
                        .obes.Remove(rr)
                    Next
                End If
            End With
            ' Firms with no remaining obligations are dropped, so every firm in cds produces at
            ' least one table row.
            If cd.obes.Count > 0 Then cds.Add(cd)
        Next
        ' Firms are ordered by name using the culture-sensitive String.CompareTo.
        cds.Sort(Function(r1, r2) r1.nume.CompareTo(r2.nume))
        bgw.ReportProgress(95, New Object() {0, "Generare raport"})
        Dim writer As PdfWriter = Nothing
        doc = New Document(PageSize.A4.Rotate, 30, 30, 20, 30)
        Try
            ' If the PDF file cannot be created, the error message becomes the worker result and
            ' no Excel file is written.
            writer = PdfWriter.GetInstance(doc, New FileStream(rf & "pdf", FileMode.Create))
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try
        writer.PdfVersion = PdfWriter.VERSION_1_7
        doc.AddTitle("Raport Rectificative")
        doc.AddCreator("IxveBex")
        Dim evento As New proces.pdfevents
        writer.PageEvent = evento
        doc.Open()
        ' The title says "anul" for a year period and "luna" otherwise.
        Dim header As New Paragraph("Diferențe dintre obligațiile inițiale și rectificative în " & If(per.Length = 4, "anul", "luna") & " " & per, times)
        header.Alignment = Element.ALIGN_CENTER
        ' The twelve relative widths line up with the twelve headers in colh.
        Dim wi As Integer() = {20, 8, 3, 23, 5, 6, 6, 5, 6, 6, 5, 6}
        Dim colh As New List(Of String)
        colh.AddRange({"Nume", "CIF", "Obiect", "Descriere",
                      "Luna", "Data inițială", "Index inițială", "Valoare inițială", "Data finală", "Index finală", "Valoare finală", "Valoare diferență"})

        Dim table As New PdfPTable(wi.Length)
        ' The first row repeats as the header on each PDF page.
        table.HeaderRows = 1
        table.SetWidths(wi)
        table.WidthPercentage = 100
        table.DefaultCell.BorderColor = New BaseColor(Color.Black)
        table.DefaultCell.Padding = 5
        Dim pdfCell As PdfPCell
        For Each cl As String In colh
            pdfCell = New PdfPCell(New Phrase(cl, timesbig))
            pdfCell.MinimumHeight = 30
            pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
            table.AddCell(pdfCell)
        Next
        Dim ct As Integer = 0
        For Each cd1 In cds
            ct += 1
            ' oct counts all month rows of the firm, so the name and CIF cells span them. For
            ' example, two obligations with 2 and 1 months give a rowspan of 3, while the
            ' obligation cells span 2 and 1.
            Dim oct As Integer = 0
            For Each rs As KeyValuePair(Of String, oRdst) In cd1.obes
                oct += rs.Value.luns.Count
            Next
            pdfCell = New PdfPCell(New Phrase(cd1.nume, timessmall))
            pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
            pdfCell.Rowspan = oct
            table.AddCell(pdfCell)
            pdfCell = New PdfPCell(New Phrase(cd1.cui, timessmall))
            pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
            pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
            pdfCell.Rowspan = oct
            table.AddCell(pdfCell)
            For Each rs As KeyValuePair(Of String, oRdst) In cd1.obes
                pdfCell = New PdfPCell(New Phrase(rs.Key, timessmall))
                pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                pdfCell.Rowspan = rs.Value.luns.Count
                table.AddCell(pdfCell)
                pdfCell = New PdfPCell(New Phrase(rs.Value.nue, timessmall))
                pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                pdfCell.Rowspan = rs.Value.luns.Count
                table.AddCell(pdfCell)
                ' Each month fills the eight remaining columns, which completes one full row of
                ' twelve cells together with the spanning cells above.
                For Each rr As KeyValuePair(Of String, oRdsl) In rs.Value.luns
                    pdfCell = New PdfPCell(New Phrase(rr.Key, timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.data_init), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.recip_init), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.val_init), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.data_final), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.recip_final), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.val_final), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                    ' The difference is the final value minus the initial one; for example, 100
                    ' corrected to 130 shows 30.
                    pdfCell = New PdfPCell(New Phrase(CStr(rr.Value.val_final - rr.Value.val_init), timessmall))
                    pdfCell.VerticalAlignment = Element.ALIGN_MIDDLE
                    pdfCell.HorizontalAlignment = Element.ALIGN_RIGHT
                    table.AddCell(pdfCell)
                Next
            Next

        Next
        Dim footer As New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), timextra)
        footer.Alignment = Element.ALIGN_CENTER
        table.SpacingBefore = 10.0F
        ' The footer is added before the table, so it appears between the title and the table
        ' rather than at the end.
        doc.Add(header)
        doc.Add(footer)
        doc.Add(table)
        ' Closing the document writes out and finishes the PDF before the Excel part starts.
        doc.Close()
        Dim xws As ExcelWorksheet = package.Workbook.Worksheets.Add("Rectificative" & per)
        Dim row As New List(Of Object)
        xws.Row(1).Height = 30
        ' The Responsabil column is added only now, after the PDF is done, so it appears in the
        ' Excel sheet only. This gives the 13 columns that match the 13 values in each row below.
        colh.Add("Responsabil")
        Dim cc As Integer = 1
        For Each cl As String In colh
            xws.Cells(1, cc).Value = cl
            ' Formats are chosen by header text, so both "Data" columns get the short date pattern
            ' of the current culture. All three "Valoare" columns, including the difference, get
            ' two decimals.
            If cl.Contains("Data") Then xws.Column(cc).Style.Numberformat.Format = System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
            If cl.Contains("Valoare") Then xws.Column(cc).Style.Numberformat.Format = "#,##0.00"
            cc += 1
        Next
        ' Data rows start at row 2, under the header row.
        Dim x As Integer = 2
        For Each cd In cds
            For Each rs As KeyValuePair(Of String, oRdst) In cd.obes
                For Each rr As KeyValuePair(Of String, oRdsl) In rs.Value.luns
                    row.Clear()
                    ' The values are written as they are, not as strings, so the number and date
                    ' formats set on the columns apply to them.
                    row.AddRange(New Object() {cd.nume, cd.cui, rs.Key, rs.Value.nue, rr.Key,
                                               rr.Value.data_init, rr.Value.recip_init, rr.Value.val_init, rr.Value.data_final, rr.Value.recip_final, rr.Value.val_final, rr.Value.val_final - rr.Value.val_init,
                                               cd.res})
                    cc = 1
                    For Each c In row
                        xws.Cells(x, cc).Value = c
                        cc += 1
                    Next
                    x += 1
                Next
            Next

        Next

        ' When no firm has differences, only the header row exists; Math.Max stretches the range
        ' to row 2 so the table still has a data row.
        Using rgs As ExcelRange = xws.Cells(xws.Dimension.Start.Row, xws.Dimension.Start.Column, Math.Max(2, xws.Dimension.End.Row), xws.Dimension.End.Column)
            rgs.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
            Dim t2 As OfficeOpenXml.Table.ExcelTable = xws.Tables.Add(rgs, "tbla")
            t2.TableStyle = OfficeOpenXml.Table.TableStyles.Light14
            t2.ShowFilter = True
            t2.ShowTotal = True
            ' Column indices are zero-based. Index 2 counts the obligation column, while indices
            ' 7, 10 and 11 sum the initial, final and difference values.
            t2.Columns(0).TotalsRowLabel = "Total"
            t2.Columns(2).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Count
            t2.Columns(7).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Sum
            t2.Columns(10).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Sum
            t2.Columns(11).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Sum
            rgs.AutoFitColumns()
        End Using
        p.xlsxfit(package, "Raport Rectificate")
        Try
            ' On a save failure the error message is returned as the result, and the PDF already
            ' written stays on disk.
            package.SaveAs(New FileInfo(rf & "xlsx"))
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try
        Diagnostics.Process.Start(rf & format)
        bgw.ReportProgress(100, New Object() {0, "Gata"})
        ' The failure paths above put a message in e.Result; this line sets the result once both
        ' files have been written.
        e.Result = ""
        End Using
    End Sub
End Class
