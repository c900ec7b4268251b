' Builds a report of company activities for a selected year or month, as a PDF and an Excel file,
' on a BackgroundWorker thread. activitati_bw reads activity records from the "ac" MongoDB
' collection and groups them by company, then contract, then activity name. It keeps only the
' companies in sels, so cfs, sels and bgw must be set before the worker starts. The same grouped
' list then feeds both exports, and the PDF and XLSX files share the path prefix held in rf.
' per2txt turns a period count into a Romanian label.
Imports MongoDB.Driver
Imports System.ComponentModel
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports OfficeOpenXml
Imports OfficeOpenXml.Table


Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as the DoWork handler. Errors from creating or saving a file come back as a message
    ''' string in e.Result.
    ''' </summary>
    Private Sub activitati_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        ' e.Argument is indexed as an array. Item 0 is the proces context, item 1 is the period
        ' text and item 3 is a flag that limits the report to in-progress activities.
        Dim f As Object = e.Argument
        Dim cf As proces = f(0)
        ' With a period of only four characters, the range covers months 1 to 12. With a
        ' seven-character period, the two characters from index 5 pick one month, and luna equals
        ' luna1.
        Dim luna As Integer = 1
        Dim luna1 As Integer = 12
        Dim an As Object = f(1).substring(0, 4)
        If f(1).length = 7 Then
            luna = Convert.ToInt32(f(1).substring(5, 2))
            luna1 = luna
        End If


        rf = cf.outfolder(False) & "raport_activitati_" & cf.timest(Date.Now) & "."

        FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
        Dim hdrFont As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
        Dim headFont As Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
        Dim txtFont As Font = FontFactory.GetFont("Arial", "Identity-H", 8)
        Dim minorFont As Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New BaseColor(Color.Gray))

        ' Month start is parsed as midnight in the cf.ROtime zone and converted to UTC, so the
        ' query below compares against UTC instants. For month 4 alone, t0 is the first of month 4
        ' and t1 is the first of month 5.
        Dim t0 As Date = TimeZoneInfo.ConvertTime(Date.ParseExact(an & "." & luna.ToString("D2") & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture), cf.ROtime, TimeZoneInfo.Utc)

        Dim t11 As Date = Date.ParseExact(an & "." & luna1.ToString("D2") & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture)
        ' AddMonths(1) makes the upper bound exclusive. For the whole year, t11 is the first of
        ' month 12 and t1 becomes the first of the next year.
        Dim t1 As Date = TimeZoneInfo.ConvertTime(t11.AddMonths(1), cf.ROtime, TimeZoneInfo.Utc)
        Dim t01 As Date = Date.ParseExact(an & "." & luna.ToString("D2") & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture)
        Dim t111 As Date = Date.ParseExact(an & "." & luna1.ToString("D2") & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture)

        Dim prg As Integer = 0

        bgw.ReportProgress(0, New Object() {0, "Centralizare firme"})

        Dim rac As New List(Of oRac)
        Dim acs As New Dictionary(Of Int64, List(Of proces.oAc))
        ' Half-open filter [t0, t1) on data_init loads every activity of the period in one query.
        Dim ac1 = cf.db.GetCollection(Of proces.oAc)("ac").Find(Builders(Of proces.oAc).Filter.And(
                                                  Builders(Of proces.oAc).Filter.Gte("data_init", t0),
                                                  Builders(Of proces.oAc).Filter.Lt("data_init", t1))).ToList()
        ' Groups the activities by company cui so that each company below is a dictionary lookup
        ' rather than a new query.
        For Each ac In ac1
            If Not acs.ContainsKey(ac.cui) Then acs.Add(ac.cui, New List(Of proces.oAc))
            acs(ac.cui).Add(ac)
        Next

        For Each kvp In cfs

            ' Progress is reported before the selection check, so unselected companies also
            ' advance the bar up to 95. With 10 companies and prg = 5, 5 / 10 * 95 = 47.5, which
            ' is converted to an Integer.
            bgw.ReportProgress(prg / cfs.Count * 95, New Object() {0, kvp.Value.firma})
            prg += 1

            'lista firme selectate
            If Not sels.Contains(kvp.Key) Then Continue For

            ' One oRac per selected company collects contracts, each with a sorted dictionary of
            ' activities.
            Dim racc As New oRac With {
                .nume = kvp.Value.firma,
                .cui = kvp.Value._id,
                .res = kvp.Value.res
            }
            ' Activities without a contract are skipped. When f(3) is true, only statuses of 10 or
            ' below are taken.
            If acs.ContainsKey(racc.cui) Then
                For Each ac In acs(racc.cui)
                    'raport activități care au contract, dat tip
                    If ac.contract <> "" AndAlso (ac.stare_tip <= 10 Or Not f(3)) Then
                        ' racc.activitati counts distinct contract and activity pairs. The PDF
                        ' later uses it as the row span of the name and CIF cells.
                        If Not racc.contracte.ContainsKey(ac.contract) Then racc.contracte.Add(ac.contract, New oRContract() With {.activitati = New SortedDictionary(Of String, oRActivitate)})
                        If Not racc.contracte(ac.contract).activitati.ContainsKey(ac.activitate) Then
                            racc.contracte(ac.contract).activitati.Add(ac.activitate, New oRActivitate())
                            racc.activitati += 1
                        End If
                        With racc.contracte(ac.contract).activitati(ac.activitate)
                            ' Status codes map to counters: 10 or below is in progress, 22 is
                            ' rejected, and 20 or 21 is finalised. Any other status is counted
                            ' nowhere.
                            If ac.stare_tip <= 10 Then .inlucru += 1
                            If ac.stare_tip = 22 Then .respins += 1
                            If ac.stare_tip = 20 Or ac.stare_tip = 21 Then .finalizat += 1
                            ' An amount is added only when the currency has a rate in cursvalutar;
                            ' otherwise the counts still rise. The unit price is converted and
                            ' rounded first, then multiplied and rounded. For example, tarif 10 at
                            ' rate 4.97 gives 49.70, and quantity 3 gives 149.10.
                            If cf.cursvalutar.ContainsKey(ac.mon) Then
                                Dim val As Decimal = Math.Round(ac.cant * Math.Round(ac.tarif * cf.cursvalutar(ac.mon), 2), 2)
                                ' Status 21 adds to the unbilled total and status 20 adds to the
                                ' billed total.
                                If ac.stare_tip = 21 Then .defacturat += val
                                If ac.stare_tip = 20 Then .facturat += val
                            End If
                        End With
                    End If
                Next
            End If


            ' Companies with no counted activity are left out of both exports.
            If racc.activitati > 0 Then rac.Add(racc)
        Next

        ' Sorts companies by name using the culture-aware String.CompareTo.
        rac.Sort(Function(x, y) x.nume.CompareTo(y.nume))

        bgw.ReportProgress(95, New Object() {0, "Generare raport"})
        ' exportare PDF
        Dim fields As New List(Of String)
        ' Widths are relative weights, one per field. The five-column layout is used when f(3) is
        ' true, and the nine-column layout adds the rejected, finalised and two amount columns.
        Dim widths As Integer() = {25, 10, 10, 48, 6}

        fields.AddRange({"Nume", "CIF", "Contract", "Activitate", "În lucru"})
        If Not f(3) Then
            widths = {25, 10, 10, 18, 6, 6, 6, 9, 9}
            fields.AddRange({"Respins", "Finalizat", "Nefacturat RON", "Facturat RON"})

        End If

        rf = cf.outfolder(False) & "raport_activitati_" & cf.timest(Date.Now) & "."
        ' The A4 page is rotated to landscape. If the PDF file cannot be created, the method
        ' returns with the message, and the Excel export is skipped as well.
        Using doc As New Document(iTextSharp.text.PageSize.A4.Rotate, 30, 30, 20, 30)
            Dim writer As PdfWriter
            Try
                writer = PdfWriter.GetInstance(doc, New FileStream(rf & "pdf", FileMode.Create))
            Catch ex As Exception
                e.Result = ex.Message
                Return
            End Try
            writer.PdfVersion = PdfWriter.VERSION_1_7
            doc.AddTitle("Raport activități firme")
            doc.AddCreator("IxveBex")
            Dim ev As New proces.pdfevents
            writer.PageEvent = ev
            doc.Open()

            Dim hdr As New iTextSharp.text.Paragraph("Raport activități firme inițiate în " & f(1), hdrFont)
            hdr.Alignment = Element.ALIGN_CENTER
            doc.Add(hdr)
            Dim org = "BelriLix . "
            Dim mn = New Paragraph(org & Date.Now.ToString("dd.MM.yyyy HH:mm"), minorFont)
            mn.Alignment = Element.ALIGN_CENTER
            doc.Add(mn)

            ' HeaderRows = 1 repeats the header row on every page.
            Dim ptable As New iTextSharp.text.pdf.PdfPTable(widths.Length)
            ptable.HeaderRows = 1

            ptable.SetWidths(widths)
            ptable.WidthPercentage = 100
            ptable.DefaultCell.BorderColor = New BaseColor(Color.Black)
            ptable.DefaultCell.Padding = 5
            For Each s In fields
                Dim c As New PdfPCell(New Phrase(s, headFont))
                ' Vertical alignment 5 is iText's Element.ALIGN_MIDDLE. Horizontal alignment 1 is
                ' centre and 2 is right.
                c.VerticalAlignment = 5
                c.MinimumHeight = 20
                ptable.AddCell(c)
            Next

            Dim sum1, sum2, sum3 As Int32
            sum1 = 0 : sum2 = 0 : sum3 = 0
            ' PdfPTable fills cells left to right, and a spanned cell reserves its place in later
            ' rows. So name and CIF are added once per company, contract once per contract, and
            ' each activity row adds only the remaining columns. Adding a different number of
            ' cells would shift every following row.
            For Each racc In rac
                Dim c As New PdfPCell(New Phrase(racc.nume, txtFont))
                c.VerticalAlignment = 5
                ' Math.Max keeps the span at 1 or more. Only companies with activitati > 0 reach
                ' this loop.
                c.Rowspan = Math.Max(1, racc.activitati)
                ptable.AddCell(c)
                c = New PdfPCell(New Phrase(racc.cui, txtFont))
                c.VerticalAlignment = 5
                c.HorizontalAlignment = 2
                c.Rowspan = Math.Max(1, racc.activitati)
                ptable.AddCell(c)
                For Each ctr In racc.contracte
                    c = New PdfPCell(New Phrase(ctr.Key, txtFont))
                    c.VerticalAlignment = 5
                    c.Rowspan = ctr.Value.activitati.Count
                    ptable.AddCell(c)
                    For Each act In ctr.Value.activitati
                        c = New PdfPCell(New Phrase(act.Key, txtFont))
                        c.VerticalAlignment = 5
                        ptable.AddCell(c)
                        Dim sc As String = ""
                        Dim bc As Color = Color.White
                        ' Zero counts are left blank. A non-zero in-progress count is highlighted
                        ' in light salmon.
                        If act.Value.inlucru > 0 Then
                            bc = Color.LightSalmon
                            sc = act.Value.inlucru
                        End If
                        c = New PdfPCell(New Phrase(sc, txtFont))
                        c.VerticalAlignment = 5
                        c.HorizontalAlignment = 1
                        c.BackgroundColor = New BaseColor(bc)
                        sum1 += act.Value.inlucru
                        ptable.AddCell(c)
                        ' The rejected, finalised and amount cells exist only in the nine-column
                        ' layout, so they are added under the same f(3) test as the header.
                        If Not f(3) Then
                            sc = "" : If act.Value.respins > 0 Then sc = act.Value.respins
                            c = New PdfPCell(New Phrase(sc, txtFont))
                            c.VerticalAlignment = 5
                            c.HorizontalAlignment = 1
                            ptable.AddCell(c)
                            sum2 += act.Value.respins
                            sc = "" : If act.Value.finalizat > 0 Then sc = act.Value.finalizat
                            c = New PdfPCell(New Phrase(sc, txtFont))
                            c.VerticalAlignment = 5
                            c.HorizontalAlignment = 1
                            ptable.AddCell(c)
                            sum3 += act.Value.finalizat

                            sc = ""
                            bc = Color.White
                            ' The unbilled amount is highlighted in light salmon like the
                            ' in-progress count. Amounts use the N2 format of the current culture.
                            If act.Value.defacturat > 0 Then
                                bc = Color.LightSalmon
                                sc = act.Value.defacturat.ToString("N2")
                            End If
                            c = New PdfPCell(New Phrase(sc, txtFont))
                            c.VerticalAlignment = 5
                            c.HorizontalAlignment = 2
                            c.BackgroundColor = New BaseColor(bc)
                            ptable.AddCell(c)
                            sc = "" : If act.Value.facturat > 0 Then sc = act.Value.facturat.ToString("N2")
                            c = New PdfPCell(New Phrase(sc, txtFont))
                            c.VerticalAlignment = 5
                            c.HorizontalAlignment = 2
                            ptable.AddCell(c)
                        End If
                    Next
                Next
            Next

            ptable.SpacingBefore = 15
            doc.Add(ptable)

            ' The summary table is added only when at least one company was listed. Its six
            ' columns alternate a total with its label. When f(3) is true, sum2 and sum3 stay 0.
            If rac.Count > 0 Then
                ptable = New Global.iTextSharp.text.pdf.PdfPTable(6)
                ptable.SetWidths({4, 26, 4, 26, 4, 36})
                ptable.WidthPercentage = 100
                Dim pc As New PdfPCell(New Phrase(sum1, headFont)) With {
                    .FixedHeight = 20, .HorizontalAlignment = 1, .VerticalAlignment = 5, .BackgroundColor = New BaseColor(Color.LightSalmon)
                }
                ptable.AddCell(pc)
                pc = New PdfPCell(New Phrase("Activități în lucru", txtFont)) With {
                    .BorderWidth = 0, .Padding = 5, .VerticalAlignment = 5
                }
                ptable.AddCell(pc)
                pc = New PdfPCell(New Phrase(sum2, headFont)) With {
                    .HorizontalAlignment = 1, .VerticalAlignment = 5,
                    .BackgroundColor = New BaseColor(Color.White)
                }
                ptable.AddCell(pc)
                pc = New PdfPCell(New Phrase("Activități respinse", txtFont)) With {
                    .BorderWidth = 0, .Padding = 5, .VerticalAlignment = 5
                }
                ptable.AddCell(pc)
                pc = New PdfPCell(New Phrase(sum3, headFont)) With {
                    .HorizontalAlignment = 1, .VerticalAlignment = 5,
                    .BackgroundColor = New BaseColor(Color.White)
                }
                ptable.AddCell(pc)
                pc = New PdfPCell(New Phrase("Activități finalizate", txtFont)) With {
                    .BorderWidth = 0, .Padding = 5, .VerticalAlignment = 5
                }
                ptable.AddCell(pc)
                ptable.SpacingBefore = 15
                doc.Add(ptable)
            End If
            ' end pdf
            doc.Close()
        End Using

        ' excel
        Dim xlsxFile = New FileInfo(rf & "xlsx")
        ' The Excel sheet repeats the PDF data as flat rows, one per activity, with company and
        ' contract values written on every row instead of spanned.
        Using xlsx As New ExcelPackage
            Dim wsh As ExcelWorksheet = xlsx.Workbook.Worksheets.Add("Sheet1")
            Dim j As Integer = 1
            wsh.Row(1).Height = 30

            ' The last column holds the responsible person, written from racc.res.
            fields.Add("Responsabil")
            ' The header takes its text from fields, which by this point has one more entry than
            ' the PDF layout. That gives 6 columns when f(3) is true, or 10 otherwise.
            Dim c As Integer = 1
            For Each v In fields
                wsh.Cells(1, c).Value = v
                c += 1
            Next
            For Each racc In rac

                For Each ctr In racc.contracte

                    For Each act In ctr.Value.activitati
                        j += 1
                        wsh.Cells(j, 1).Value = racc.nume
                        wsh.Cells(j, 2).Value = racc.cui
                        wsh.Cells(j, 3).Value = ctr.Key
                        wsh.Cells(j, 4).Value = act.Key
                        wsh.Cells(j, 5).Value = act.Value.inlucru
                        If Not f(3) Then
                            wsh.Cells(j, 6).Value = act.Value.respins
                            wsh.Cells(j, 7).Value = act.Value.finalizat
                            wsh.Cells(j, 8).Value = act.Value.defacturat
                            wsh.Cells(j, 9).Value = act.Value.facturat
                        End If
                        ' fields.Count puts res in the last column in both layouts.
                        wsh.Cells(j, fields.Count).Value = racc.res
                    Next
                Next
            Next
            ' Math.Max(2, ...) ensures the table range includes at least one row below the header,
            ' even when no company was listed.
            Using rng As ExcelRange = wsh.Cells(wsh.Dimension.Start.Row, wsh.Dimension.Start.Column,
                                                    Math.Max(2, wsh.Dimension.End.Row), wsh.Dimension.End.Column)
                rng.Style.VerticalAlignment = Style.ExcelVerticalAlignment.Center

                Dim tbl As ExcelTable = wsh.Tables.Add(rng, "tbl")

                tbl.TableStyle = TableStyles.Light14
                tbl.ShowFilter = True
                tbl.ShowTotal = True
                tbl.Columns(0).TotalsRowLabel = "Total"
                ' Table columns are zero-based. Index 3 is the activity column, which gets a
                ' count. Indexes 4 to fields.Count - 2 are summed: indexes 4 to 8 in the
                ' ten-column layout, or only index 4 otherwise.
                tbl.Columns(3).TotalsRowFunction = RowFunctions.Count
                For i = 4 To fields.Count - 2
                    tbl.Columns(i).TotalsRowFunction = RowFunctions.Sum
                Next
                ' Worksheet columns are one-based, so i + 1 formats columns 8 and 9, which hold
                ' the unbilled and billed amounts.
                For i = 7 To 8
                    wsh.Column(i + 1).Style.Numberformat.Format = "#,##0.00"
                Next
                rng.AutoFitColumns()
            End Using
            cf.xlsxfit(xlsx, "Raport activități firme în " & f(1))
            ' If saving fails, the message is set in e.Result and the method still continues to
            ' the final progress report.
            Try
                xlsx.SaveAs(xlsxFile)
            Catch ex As Exception
                e.Result = ex.Message
            End Try
        End Using
        ' end excel

        bgw.ReportProgress(100, New Object() {0, "Gata"})
        ' Opens the output whose extension is appended to the shared rf prefix, using the shell's
        ' default application.
        Process.Start(rf & format)
    End Sub
    ''' <summary>
    ''' Turns a period length in months into a Romanian label. Cases that assign nothing, and values
    ''' without a case, return the empty string.
    ''' </summary>
    Private Function per2txt(ByVal v As Integer) As String
        Dim res As String = ""
        Select Case v
            Case 0
                res = "Nedefinită"
            Case 1
                res = "Lunară"
            Case 2
            Case 4
            Case 3
                res = "Trimestrială"
            Case 5
            Case 6
                res = "Semestrială"
            Case 12
                res = "Anuală"
        End Select
        Return res
    End Function
End Class
