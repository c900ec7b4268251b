' Builds a company status report for the selected fiscal codes, as a PDF and an Excel file. It
' runs as a BackgroundWorker DoWork handler. It sends the codes in batches of up to 100 to two
' get_tva queries and fills one row array per company from the JSON replies. It then writes the
' same rows to a PDF table and an Excel table, highlights identity fields that changed, and opens
' the result. Errors while writing a file stop the handler and return the message through
' e.Result.
Imports System.IO
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports OfficeOpenXml.Style
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects e.Argument(0) to hold the proces instance. It reads the shared cfs and sels
    ''' collections and writes rf. Progress is reported as 0, 50 and 100.
    ''' </summary>
    Private Sub raport_stare_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim p As proces = e.Argument(0)
        ' rf ends in a dot so that "pdf" and "xlsx" can be appended later to give the two output
        ' paths.
        rf = p.outfolder(False) + "raport_starefirme_" + CStr(p.timest(Date.Now)) + "."

        bgw.ReportProgress(0, {0, "Interogare servere"})

        Dim c As Integer = 0
        Dim cif As String = ""
        Dim verint As String = ""

        Dim z As String
        Dim o As String = ""

        Dim il As Integer()

        Dim azi As String = Date.Now.ToString("yyyy-MM-dd")
        Dim c_onrc As String = ""
        Dim c_anaf As String = ""
        Dim lraw As New List(Of String)

        ' xf holds the rows being built, keyed by _id, with nine columns: name, address, CIF,
        ' registry number, ANAF state, VAT payer, VAT on collection, ONRC state and ONRC date. xff
        ' keeps the starting values so changes can be detected when the PDF is drawn.
        Dim xf As New Dictionary(Of Long, String())
        Dim xff As New Dictionary(Of Long, String())
        For Each cf As KeyValuePair(Of Long, proces.oCf) In cfs
            Dim cfl As String = cf.Key.ToString
            ' Only selected keys below 10^12 are used. Keys of 9 or 10 digits that start with
            ' "642" are skipped.
            If sels.Contains(cf.Key) AndAlso cf.Key < 1000000000000 Then
                If cfl.Length < 9 OrElse cfl.Length > 10 OrElse Not cfl.StartsWith("642") Then
                    c += 1
                    ' Each entry becomes a JSON object with the code and today's date, ending in a
                    ' comma. Every 100 entries the text is stored as one batch and a new batch
                    ' starts.
                    cif = cif + "{""cui"":" + CStr(cf.Value._id) + ",""data"":""" + azi + """},"
                    If c = 100 Then
                        lraw.Add(cif)
                        c = 0
                        cif = ""
                    End If
                    ' Columns 4 to 6 start as "?" until a reply fills them. If two entries share
                    ' an _id, Add throws.
                    xf.Add(cf.Value._id, {cf.Value.firma, cf.Value.adresa, CStr(cf.Value._id), cf.Value.regcom, "?", "?", "?", cf.Value.onrcse, cf.Value.semnal.ToString("yyyy-MM-dd")})
                    xff.Add(cf.Value._id, {cf.Value.firma, cf.Value.adresa, CStr(cf.Value._id), cf.Value.regcom, "NU", "-", "-", "-", "-"})
                End If
            End If
        Next
        ' Stores the last partial batch; for example, 250 codes give batches of 100, 100 and 50.
        If c > 0 Then
            lraw.Add(cif)
        End If

        For Each cif In lraw
            If o <> "" Then Exit For
            ' Removes the trailing comma from the batch before the query.
            Dim lll As String = cif.Substring(0, cif.Length - 1)
            ' The first query fills name, address, registry number and the three status columns. A
            ' reply is used only when it looks like a JSON object.
            z = p.get_tva(lll, True, False)
            If z.StartsWith("{") AndAlso z.EndsWith("}") Then
                Dim alf = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(z)
                If alf.containskey("found") AndAlso DirectCast(alf("found"), Collections.ICollection).Count > 0 Then
                    For Each afr In alf("found")
                        ' The cui text indexes the Long-keyed dictionaries through implicit
                        ' conversion.
                        Dim cf As String = afr("date_generale")("cui").ToString
                        xf(cf)(0) = p.str_dia(afr("date_generale")("denumire").ToString.Replace("S.R.L.", "SRL").Replace("S.A.", "SA").Replace("?", "").Replace("*", "").Replace("""", "").Replace("  ", " "))
                        Dim adr As String = afr("date_generale")("adresa").ToString
                        xf(cf)(3) = afr("date_generale")("nrRegCom").ToString

                        adr = adr.Replace("MUNICIPIUL ", "")
                        adr = adr.Replace("JUD. ", "")
                        adr = p.str_dia(adr)
                        adr = StrConv(adr, VbStrConv.ProperCase)
                        ' After proper-casing, tokens that mix digits and letters such as "12a" or
                        ' "Bl3" are passed to p.upp through the regex.
                        adr = System.Text.RegularExpressions.Regex.Replace(adr, "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf p.upp)
                        xf(cf)(1) = adr
                        xf(cf)(2) = cf

                        ' Inactive takes priority over deregistration. Active is reported only
                        ' when neither flag applies. Each state adds ", din <date>" when a date
                        ' longer than one character is present.
                        If afr("stare_inactiv")("statusInactivi") Then
                            xf(cf)(4) = "INACTIVĂ"
                            verint = afr("stare_inactiv")("dataInactivare").ToString
                            If verint.Length > 1 Then
                                xf(cf)(4) += ", din " + verint
                            End If
                        ElseIf afr("date_generale")("stare_inregistrare").ToString.Contains("RADIERE") Then
                            verint = afr("date_generale")("stare_inregistrare").ToString
                            ' Takes the last 10 characters of the registration status as the date,
                            ' so the status text must be at least 10 characters long.
                            verint = verint.Substring(verint.Length - 10)
                            xf(cf)(4) = "RADIATĂ, din " + verint
                        Else
                            xf(cf)(4) = "ACTIVĂ"
                            verint = afr("stare_inactiv")("dataReactivare").ToString
                            If verint.Length > 1 Then
                                xf(cf)(4) += ", din " + verint
                            End If
                        End If

                        If afr("inregistrare_scop_Tva")("scpTVA") Then
                            xf(cf)(5) = "DA"
                            ' Uses the start date of the first VAT period. When not registered, it
                            ' uses the end date of the first period, but only if any periods
                            ' exist.
                            verint = afr("inregistrare_scop_Tva")("perioade_TVA")(0)("data_inceput_ScpTVA").ToString
                            If verint.Length > 1 Then
                                xf(cf)(5) += ", din " + verint
                            End If
                        Else
                            xf(cf)(5) = "NU"
                            If DirectCast(afr("inregistrare_scop_Tva")("perioade_TVA"), Collections.ICollection).Count > 0 Then
                                verint = afr("inregistrare_scop_Tva")("perioade_TVA")(0)("data_sfarsit_ScpTVA").ToString
                                If verint.Length > 1 Then
                                    xf(cf)(5) += ", din " + verint
                                End If
                            End If
                        End If

                        If afr("inregistrare_RTVAI")("statusTvaIncasare") Then
                            xf(cf)(6) = "DA"
                            verint = afr("inregistrare_RTVAI")("dataInceputTvaInc").ToString
                            If verint.Length > 1 Then
                                xf(cf)(6) += ", din " + verint
                            End If
                        Else
                            xf(cf)(6) = "NU"
                            verint = afr("inregistrare_RTVAI")("dataSfarsitTvaInc").ToString
                            If verint.Length > 1 Then
                                xf(cf)(6) += ", din " + verint
                            End If
                        End If
                    Next
                End If
            End If
            ' The second query returns ONRC data. dataOnrc is a date for the whole reply and is
            ' compared with each company's stored date.
            z = p.get_tva(lll, False, False)
            If z.StartsWith("{") AndAlso z.EndsWith("}") Then
                Dim alf = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(z)
                If alf.containskey("dataOnrc") Then
                    c_onrc = alf("dataOnrc").ToString
                End If
                If alf.containskey("found") AndAlso DirectCast(alf("found"), Collections.ICollection).Count > 0 Then
                    For Each afr In alf("found")
                        Dim cf As String = afr("date_generale")("cui").ToString
                        If xf.ContainsKey(cf) Then
                            c_anaf = xf(cf)(7)
                            ' Compares the dates as strings; with yyyy-MM-dd text this follows
                            ' date order. If the reply is newer, the new stareOnrc and date
                            ' replace the stored ones. Otherwise an empty stored value becomes
                            ' "OK" and a non-empty one is prefixed with "Probleme:,".
                            If c_onrc > xf(cf)(8) Then
                                c_anaf = afr("stareOnrc").ToString
                                xf(cf)(8) = c_onrc
                            ElseIf xf(cf)(7) = "" Then
                                c_anaf = "OK"
                            Else
                                c_anaf = "Probleme:," + c_anaf
                            End If
                            xf(cf)(7) = c_anaf
                        End If
                    Next
                End If
            End If
        Next
        ' Expands column 7 from comma-separated codes to readable text. Each code found in
        ' onrc_cod is replaced by its text, and unknown parts are kept as they are. Parts are
        ' joined by line breaks. For example, "Probleme:,X" gives "Probleme:" and X's text on two
        ' lines.
        For Each cf As KeyValuePair(Of Long, String()) In xf
            Dim onrc As String = ""
            Dim onrcs() As String = cf.Value(7).Split(",")
            For Each onr As String In onrcs
                If p.onrc_cod.ContainsKey(onr) Then
                    onrc += p.onrc_cod(onr)
                Else
                    onrc += onr
                End If
                onrc += Environment.NewLine
            Next
            If onrc <> "" Then
                ' Removes the last Environment.NewLine, which is two characters, carriage return
                ' and line feed.
                onrc = onrc.Substring(0, onrc.Length - 2)
            End If
            cf.Value(7) = onrc
        Next

        bgw.ReportProgress(50, {0, "Generare raport"})

        ' Relative widths of the nine PDF columns, in header order. The count must match
        ' lhead.Count or SetWidths fails.
        il = {15, 22, 6, 8, 7, 7, 7, 21, 7}
        Dim lhead As New List(Of String)
        Dim modvals As New List(Of Object)

        lhead.AddRange({"Nume", "Adresa", "CIF", "Nr.ONRC", "Stare ANAF", "Plătitor TVA", "TVA la încasare", "Stare ONRC", "Data ONRC"})

        ' A4 page in landscape with the margins in points. Using disposes the document if an early
        ' Exit Sub leaves the block.
        Using document As New Document(iTextSharp.text.PageSize.A4.Rotate, 30, 30, 20, 30)
            Dim writer As PdfWriter = Nothing
            Try
                ' If the PDF cannot be created, for example because it is open in another program,
                ' the message becomes the result and the handler stops before the Excel file.
                writer = PdfWriter.GetInstance(document, New FileStream(rf & "pdf", FileMode.Create))
            Catch sioe As Exception
                e.Result = sioe.Message
                Exit Sub
            End Try
            writer.PdfVersion = PdfWriter.VERSION_1_7
            document.AddTitle("Raport stare firme")
            document.AddCreator("IxveBex")

            Dim ev As New proces.pdfevents
            writer.PageEvent = ev

            document.Open()

            ' The Windows Fonts folder is registered so Arial can be found. IDENTITY_H encoding
            ' lets Romanian letters such as Ă print.
            FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") + "\Fonts")
            Dim hibFont = FontFactory.GetFont("Arial", BaseFont.IDENTITY_H, 12)
            Dim hibFont2 = FontFactory.GetFont("Arial", BaseFont.IDENTITY_H, 9, iTextSharp.text.Font.BOLD)
            Dim hibFont3 = FontFactory.GetFont("Arial", BaseFont.IDENTITY_H, 8)
            Dim hibFont4 = FontFactory.GetFont("Arial", BaseFont.IDENTITY_H, 6, iTextSharp.text.Font.NORMAL, New BaseColor(System.Drawing.Color.Gray))

            Dim p1 As New Paragraph("Raport stare firme", hibFont)
            p1.Alignment = Element.ALIGN_CENTER

            Dim table As New PdfPTable(lhead.Count)
            table.SetWidths(il)
            ' The first row is the header and repeats on every page.
            table.HeaderRows = 1
            table.WidthPercentage = 100
            table.DefaultCell.BorderColor = New BaseColor(System.Drawing.Color.Black)
            table.DefaultCell.Padding = 5

            Dim lf As Integer = 1
            For Each h In lhead
                Dim cell As New PdfPCell(New Phrase(h, hibFont2))
                cell.MinimumHeight = 30
                cell.VerticalAlignment = Element.ALIGN_MIDDLE
                table.AddCell(cell)
                lf += 1
            Next

            ' c is reused here to count the written companies, which appear in the final message.
            c = 0
            For Each rec In xf
                c += 1
                Dim lt As Integer = rec.Value.Length - 1
                lf = 0
                While lf <= lt
                    Dim cell As New PdfPCell(New Phrase(rec.Value(lf), hibFont3))
                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                    ' Only name, address, CIF and registry number are compared with the starting
                    ' values. A non-empty value that differs is highlighted in yellow.
                    If lf < 4 AndAlso rec.Value(lf) <> "" AndAlso xff(rec.Key)(lf) <> rec.Value(lf) Then
                        cell.BackgroundColor = New BaseColor(System.Drawing.Color.Yellow)
                    End If
                    table.AddCell(cell)
                    lf += 1
                End While
            Next

            ' Small grey line under the title with the generation time.
            Dim p4 As New Paragraph("BelriLix . " + Date.Now.ToString("dd.MM.yyyy HH:mm"), hibFont4)
            p4.Alignment = Element.ALIGN_CENTER
            table.SpacingBefore = 15.0F
            document.Add(p1)
            document.Add(p4)
            document.Add(table)
            document.Close()
        End Using

        Using pck As New ExcelPackage()
            Dim worksheet = pck.Workbook.Worksheets.Add("Sheet1")
            worksheet.Row(1).Height = 30

            ' The Excel sheet repeats the same headers and rows, starting at row 2.
            Dim lf As Integer = 1
            For Each h In lhead
                worksheet.Cells(1, lf).Value = h
                lf += 1
            Next

            Dim li As Integer = 2
            For Each rec In xf
                Dim lt As Integer = rec.Value.Length - 1
                lf = 0
                While lf <= lt
                    worksheet.Cells(li, lf + 1).Value = rec.Value(lf)
                    lf += 1
                End While
                li += 1
            Next

            ' The range is kept at least two rows high so the table can still be created when
            ' there are no data rows.
            Using rng = worksheet.Cells(worksheet.Dimension.Start.Row, worksheet.Dimension.Start.Column, Math.Max(2, worksheet.Dimension.End.Row), worksheet.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim tabel As ExcelTable = worksheet.Tables.Add(rng, "tbl")
                tabel.TableStyle = TableStyles.Light14
                tabel.ShowFilter = True
                rng.AutoFitColumns()
            End Using

            ' Further formatting of the sheet is done by p.xlsxfit before saving.
            p.xlsxfit(pck, "Raport Stare")

            Try
                pck.SaveAs(New FileInfo(rf & "xlsx"))
            Catch sioe As Exception
                e.Result = sioe.Message
                Exit Sub
            End Try
        End Using

        ' Opens the finished file, whose extension is given by format appended to rf.
        Process.Start(rf + format)
        bgw.ReportProgress(100, {0, "Raport generat pentru " + c.ToString + " firme"})
        ' o is returned as the result, and is empty unless it was set earlier.
        e.Result = o
    End Sub
End Class
