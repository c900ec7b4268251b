' Builds the Treasury bank-statement report as a BackgroundWorker DoWork job. For each selected
' document of type "EXTRAS DE CONT", it downloads the PDF from GridFS and parses the XML text that
' p.extract_xml returns. The movements are merged into the rtrz tree: company, then account IBAN,
' then statement date, then movement, with a running balance kept on every movement. It then
' either writes one XML statement per account into a fresh time-stamped folder, or writes a PDF
' and an XLSX workbook, and opens the result. Progress runs from 0 to 95 while collecting, then 95
' and 100, and error text builds up in e.Result.
Imports Xml = System.Xml
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports OfficeOpenXml.Table
Imports System.Globalization
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

#Region "Raport extrastrez"
    ''' <summary>
    ''' e.Argument(0) must hold the proces instance; its db gives both the GridFS bucket and the
    ''' "sp" collection. Progress payloads are two-element arrays, {0, text}.
    ''' </summary>
    Private Sub raport_extrastrez_bw(sender As Object, e As DoWorkEventArgs)
        Dim p As proces = e.Argument(0)
        bgw.ReportProgress(0, {0, "Centralizare documente"})
        Dim bucket As New GridFSBucket(p.db)
        Dim spc As IMongoCollection(Of proces.oSp) = p.db.GetCollection(Of proces.oSp)("sp")

        Dim rtrz As New Dictionary(Of String, oRtrz)
        Dim crt As Integer = 0
        ' The en-US culture is needed because Data_extras uses English three-letter month
        ' abbreviations in the "dd-MMM-yyyy" pattern.
        Dim nfi As CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US")
        For Each mySp In sps
            ' Only documents whose cui is in sels and whose tip is exactly "EXTRAS DE CONT" are
            ' processed. All other entries still advance the counter below.
            If sels.Contains(mySp.cui) AndAlso mySp.tip = "EXTRAS DE CONT" Then
                ' The share is taken over the whole sps list and scaled to 95, leaving the last 5%
                ' for report generation. For example, item 10 of 40 gives 10/40*95 = 23.75, which
                ' the Integer parameter receives as 24.
                bgw.ReportProgress(crt / sps.Count * 95, {0, mySp.firma})
                Dim dt() As Byte, rdr As iTextSharp.text.pdf.PdfReader, inf As String, xml As Xml.XmlDocument,
                    dta_extras As Date, extras As XmlNode
                Try
                    dt = bucket.DownloadAsBytes(mySp.file_PDF)
                    rdr = New iTextSharp.text.pdf.PdfReader(dt)
                    inf = p.extract_xml(rdr)
                    ' Text that does not start with "<" is skipped silently, with no error added
                    ' to e.Result.
                    If inf.StartsWith("<") Then
                        xml = New Xml.XmlDocument()
                        xml.LoadXml(inf)
                        ' The statement date is read from an attribute on the root element. A
                        ' missing attribute or a different format throws, and the catch below
                        ' records it against this company.
                        dta_extras = Date.ParseExact(xml.DocumentElement.Attributes("Data_extras").Value, "dd-MMM-yyyy", nfi)
                        ' A single statement may carry several cont_ext blocks, one per account.
                        ' Each block is merged into the same tree, keyed by IBAN.
                        For Each extras In xml.SelectNodes("/extras/cont_ext")
                            Dim cod_iban As String = extras.SelectSingleNode("cont").Attributes("Cod_IBAN").Value.ToString
                            Dim denumire_cont As String = extras.SelectSingleNode("cont").InnerText
                            ' Companies and accounts are created on first sight only. Later
                            ' statements for the same cui and IBAN add their days to the existing
                            ' entries, and the first account name seen is kept.
                            If Not rtrz.ContainsKey(mySp.cui) Then
                                rtrz.Add(mySp.cui, New oRtrz With {.cui = mySp.cui, .firma = mySp.firma})
                            End If
                            If Not rtrz(mySp.cui).conts.ContainsKey(cod_iban) Then
                                rtrz(mySp.cui).conts.Add(cod_iban, New oRcnt With {.cn = denumire_cont})
                            End If
                            ' The opening balance is credit minus debit, so Sumac 1000.00 and
                            ' Sumad 250.00 give 750.00. InvariantCulture makes "." the decimal
                            ' separator.
                            Dim sold As Decimal = Decimal.Parse(extras.SelectSingleNode("Sold_precedent/Sumac").InnerText,
                                     Globalization.CultureInfo.InvariantCulture) -
                                    Decimal.Parse(extras.SelectSingleNode("Sold_precedent/Sumad").InnerText,
                                     Globalization.CultureInfo.InvariantCulture)
                            ' Everything below runs once per movement. An account block with no
                            ' cont_misc therefore adds no day and never updates the account's date
                            ' or opening balance.
                            For Each mis As XmlNode In extras.SelectNodes("cont_misc")
                                ' When this statement is earlier than the date stored on the
                                ' account, the account takes this statement's date and opening
                                ' balance. The account thus ends up with the opening balance of
                                ' its earliest statement.
                                If rtrz(mySp.cui).conts(cod_iban).data > dta_extras Then
                                    rtrz(mySp.cui).conts(cod_iban).data = dta_extras
                                    rtrz(mySp.cui).conts(cod_iban).sold = sold
                                End If
                                ' Movements are grouped under the statement date, not under each
                                ' movement's own datadoc.
                                If rtrz(mySp.cui).conts(cod_iban).days.ContainsKey(dta_extras) = False Then
                                    rtrz(mySp.cui).conts(cod_iban).days.Add(dta_extras, New oRdta)
                                End If
                                Dim sumac As Decimal = Decimal.Parse(mis.SelectSingleNode("sumac").InnerText,
                                          Globalization.CultureInfo.InvariantCulture)
                                Dim sumad As Decimal = Decimal.Parse(mis.SelectSingleNode("sumad").InnerText,
                                          Globalization.CultureInfo.InvariantCulture)
                                ' This is the running balance after the movement. For example,
                                ' 750.00 plus a 200.00 credit with no debit gives 950.00, which is
                                ' stored on this movement.
                                sold += sumac - sumad
                                ' The partner's bank name is derived from the partner IBAN through
                                ' p.iban2banca and kept alongside it for the PDF and Excel
                                ' outputs.
                                Dim ibanbfpl As String = mis.SelectSingleNode("ibanbfpl").InnerText, bancabfpl As String =
                                        p.iban2banca(ibanbfpl)
                                rtrz(mySp.cui).conts(cod_iban).days(dta_extras).miscs.Add(
                                    New oRmsc With {.nrdoc = mis.SelectSingleNode("nrdoc").InnerText,
                                    .datadoc = Date.ParseExact(mis.SelectSingleNode("datadoc").InnerText, "yyyyMMdd",
                                     Globalization.CultureInfo.InvariantCulture),
                    .databan = mis.SelectSingleNode("databan").InnerText,
                                    .nrrefdest = mis.SelectSingleNode("nrrefdest").InnerText,
                                    .ibanbfpl = ibanbfpl, .bancabfpl = bancabfpl,
                                    .cui = mis.SelectSingleNode("platitor").InnerText,
                                    .numepb = mis.SelectSingleNode("numepb").InnerText.Trim, .sumad = sumad,
                                    .sumac = sumac, .sold = sold,
                                    .codcontract = mis.SelectSingleNode("codcontract").InnerText.Trim,
                                    .randcontract = mis.SelectSingleNode("randcontract").InnerText.Trim,
                                    .codprogram = mis.SelectSingleNode("codprogram").InnerText.Trim,
                                    .explicatii = mis.SelectSingleNode("explicatii").InnerText.Trim})
                            Next
                        Next
                    End If
                Catch ex As Exception
                    ' Failures are appended rather than assigned, so several companies' errors
                    ' collect in one message and the loop moves on to the next document. Movements
                    ' added before the failure stay in the tree.
                    e.Result &= ex.Message & " (" & mySp.firma & "). "
                End Try
            End If
            ' Cancellation is checked after every list entry. On cancel the method exits before
            ' any report is written.
            crt += 1
            If bgw.CancellationPending = True Then
                e.Cancel = True
                Exit Sub
            End If
        Next

        ' The list copy exists only so it can be sorted with k.sort_rtrz. Only the PDF uses this
        ' sorted order; the XML and Excel outputs walk the rtrz dictionary directly.
        Dim lrtrz As New List(Of oRtrz)
        For Each kvp As KeyValuePair(Of String, oRtrz) In rtrz
            lrtrz.Add(kvp.Value)
        Next
        lrtrz.Sort(AddressOf k.sort_rtrz)
        bgw.ReportProgress(95, {0, "Generare raport"})
        ' In the "xml" branch one file is written per company and account. In the other branch a
        ' PDF and an XLSX are both written, and the file whose extension equals format is opened.
        If format = "xml" Then
            ' en-US number formatting with "F2" always yields "." and two decimals, so 1234.5
            ' becomes "1234.50".
            Dim nroFmt As NumberFormatInfo = New CultureInfo("en-US").NumberFormat
            ' Each run gets its own time-stamped subfolder, cleared by p.folder_clear before files
            ' are written.
            rf = p.outfolder() & "\extrastrez_" & p.timest(Date.Now) & "\"
            p.folder_clear(rf)
            For Each trz As KeyValuePair(Of String, oRtrz) In rtrz
                For Each kvp2 As KeyValuePair(Of String, oRcnt) In trz.Value.conts
                    ' Accounts with no days would produce an empty root with no header, so they
                    ' are skipped.
                    If kvp2.Value.days.Count = 0 Then Continue For
                    ' The file name is the company name as passed through p.str_firma, an
                    ' underscore, and the IBAN.
                    Using writer As New XmlTextWriter(rf & p.str_firma(trz.Value.firma) & "_" & kvp2.Key & ".xml",
                                                    System.Text.Encoding.UTF8)
                    writer.Formatting = Formatting.Indented
                    writer.WriteStartDocument()
                    ' The root's attributes are written on the first movement below. This works
                    ' only because they come before any child element is started.
                    writer.WriteStartElement("extras", "")
                    ' ffsold starts at the account's opening balance and is moved by each movement
                    ' to give the closing balance. The sd/sc pairs hold the debit and credit sides
                    ' of each total.
                    Dim ctr As Integer = 0,
                        ffsold As Decimal = kvp2.Value.sold, sd_prec As Double = 0, sc_prec As Double = 0,
                        sd_ziua As Double = 0, sc_ziua As Double = 0, sd_final As Double = 0, sc_final As Double = 0
                    ' The sign picks the side: a balance of -300.00 becomes debit 300.00 with
                    ' credit 0, a positive balance goes to credit, and zero leaves both at 0.
                    If kvp2.Value.sold < 0 Then sd_prec = kvp2.Value.sold * -1
                    If kvp2.Value.sold > 0 Then sc_prec = kvp2.Value.sold
                    For Each dta As KeyValuePair(Of Date, oRdta) In kvp2.Value.days
                        ' The header, the account element and Sold_precedent are written only
                        ' once, before the first movement. Data_extras therefore comes from the
                        ' first day in iteration order.
                        If ctr = 0 Then
                            writer.WriteAttributeString("Data_extras", dta.Key.ToString("dd-MMM-yyyy",
                                 System.Globalization.CultureInfo.CreateSpecificCulture("en-US")))
                            writer.WriteAttributeString("Denumire_EP", trz.Value.firma)
                            writer.WriteAttributeString("Nr_ext", "1")
                            writer.WriteStartElement("cont_ext", "")
                            writer.WriteStartElement("cont", "")
                            writer.WriteAttributeString("Cod_IBAN", kvp2.Key)
                            writer.WriteAttributeString("Nr_op", "1")
                            writer.WriteString(kvp2.Value.cn)
                            writer.WriteEndElement()

                            writer.WriteStartElement("Sold_precedent", "")
                            writer.WriteElementString("Sumad", sd_prec.ToString("F2", nroFmt))
                            writer.WriteElementString("Sumac", sc_prec.ToString("F2", nroFmt))
                            writer.WriteEndElement()
                        End If
                        ' All movements of all days are written into the single cont_ext element
                        ' opened in the header.
                        For Each misc As oRmsc In dta.Value.miscs
                            writer.WriteStartElement("cont_misc", "")
                            writer.WriteElementString("nrdoc", misc.nrdoc)
                            writer.WriteElementString("datadoc", misc.datadoc.ToString("yyyyMMdd"))
                            writer.WriteElementString("databan", misc.databan)
                            writer.WriteElementString("nrrefdest", misc.nrrefdest)
                            writer.WriteElementString("ibanbfpl", misc.ibanbfpl)
                            writer.WriteElementString("platitor", misc.cui)
                            writer.WriteElementString("numepb", misc.numepb)
                            writer.WriteElementString("sumad", misc.sumad.ToString("F2", nroFmt))
                            writer.WriteElementString("sumac", misc.sumac.ToString("F2", nroFmt))
                            writer.WriteElementString("codcontract", misc.codcontract)
                            writer.WriteElementString("randcontract", misc.randcontract)
                            writer.WriteElementString("codprogram", misc.codprogram)
                            writer.WriteElementString("explicatii", misc.explicatii)
                            writer.WriteEndElement()

                            ' These totals add up every movement of every day of the account, not
                            ' of one day. They feed Rulaj_zi and Total_sume.
                            sd_ziua += misc.sumad
                            sc_ziua += misc.sumac
                            ffsold += misc.sumac - misc.sumad
                            ctr += 1
                        Next
                    Next
                    ' The closing balance is split by sign the same way as the opening one.
                    If ffsold < 0 Then sd_final = ffsold * -1
                    If ffsold > 0 Then sc_final = ffsold

                    writer.WriteStartElement("Rulaj_zi", "")
                    writer.WriteElementString("Sumad", sd_ziua.ToString("F2", nroFmt))
                    writer.WriteElementString("Sumac", sc_ziua.ToString("F2", nroFmt))
                    writer.WriteEndElement()

                    writer.WriteStartElement("Total_sume", "")
                    ' Totals are the opening side plus turnover. For example, opening debit 300.00
                    ' plus debits of 120.00 gives Sumad 420.00.
                    writer.WriteElementString("Sumad", (sd_prec + sd_ziua).ToString("F2", nroFmt))
                    writer.WriteElementString("Sumac", (sc_prec + sc_ziua).ToString("F2", nroFmt))
                    writer.WriteEndElement()

                    writer.WriteStartElement("Sold_final", "")
                    writer.WriteElementString("Sumad", sd_final.ToString("F2", nroFmt))
                    writer.WriteElementString("Sumac", sc_final.ToString("F2", nroFmt))
                    writer.WriteEndElement()

                    ' The first end closes cont_ext and the second closes the extras root.
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                    writer.Close()
                    End Using
                Next
            Next
            ' The output folder is opened, not an individual file.
            Process.Start(rf)
        Else
            ' rf ends with "." so that "pdf", "xlsx" or format can be appended as the extension.
            rf = p.outfolder & "raport_extrastrez_" & p.timest(Date.Now) & "."

            Using doc As New Document(PageSize.A4, 30, 30, 20, 30)
                ' The column widths are relative, 9:35:35:11:11, and there is one width per header
                ' text.
                Dim lw As Integer() = {9, 35, 35, 11, 11}, ltxt As New List(Of String), lval As New List(Of Object)
                ltxt.AddRange({"Data", "Beneficiar / Ordonator", "Detalii tranzacție", "Sumă", "Sold"})
                Dim wr As PdfWriter = Nothing
                ' If the PDF file cannot be created, the message replaces e.Result and the method
                ' exits. In that case no workbook is written and no final progress is reported.
                Try
                    wr = PdfWriter.GetInstance(doc, New FileStream(rf & "pdf", FileMode.Create))
                Catch ex As Exception
                    e.Result = ex.Message
                    Exit Sub
                End Try
                wr.PdfVersion = PdfWriter.VERSION_1_7
                doc.AddTitle("Raport extrase Trezorerie")
                doc.AddCreator("IxveBex")
                Dim ev As New proces.pdfevents
                wr.PageEvent = ev
                doc.Open()
                ' Registering the Windows fonts folder lets "Arial" resolve by name. The
                ' Identity-H encoding allows Romanian diacritics such as ț and ă to render.
                FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
                Dim fnth As Font = FontFactory.GetFont("Arial", "Identity-H", 12),
                    fntc As Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD),
                    fntt As Font = FontFactory.GetFont("Arial", "Identity-H", 8),
                    fnts As Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL,
                                                       New BaseColor(Color.Gray))
                ' trc counts header columns and is reset to 1 for every account. It stays 0 only
                ' when there are no accounts at all, which triggers the "nothing found" paragraph
                ' below.
                Dim trc As Integer = 0
                For Each trz As oRtrz In lrtrz
                    For Each cont As KeyValuePair(Of String, oRcnt) In trz.conts
                        ' Each account starts on a new page with its own title and table.
                        doc.NewPage()
                        Dim ph As New Paragraph("Raport extras Trezorerie pentru " & trz.firma & " - " & trz.cui _
                                                & Environment.NewLine & cont.Key, fnth) With {.Alignment = Element.ALIGN_CENTER}
                        Dim pt As New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), fnts) _
                            With {.Alignment = Element.ALIGN_CENTER}
                        doc.Add(ph)
                        doc.Add(pt)
                        Dim ppt As New PdfPTable(lw.Length)
                        ppt.SetWidths(lw)
                        ' The header row repeats on every page the table spills onto.
                        ppt.HeaderRows = 1
                        ppt.WidthPercentage = 100
                        ppt.DefaultCell.BorderColor = New BaseColor(Color.Black)
                        ppt.DefaultCell.Padding = 5

                        trc = 1
                        For Each txt As String In ltxt
                            Dim pc As New PdfPCell(New Phrase(txt, fntc)) With {.MinimumHeight = 30}
                            pc.VerticalAlignment = Element.ALIGN_MIDDLE
                            ' Only the fourth and fifth header cells, Sumă and Sold, are
                            ' right-aligned to match their numeric columns.
                            If trc > 3 Then pc.HorizontalAlignment = Element.ALIGN_RIGHT
                            pc.Border = Rectangle.BOTTOM_BORDER
                            ppt.AddCell(pc)
                            trc += 1
                        Next
                        ' The opening row is a date cell, a label spanning three columns and the
                        ' balance, which makes five cells and fills exactly one row.
                        Dim pcf As New PdfPCell(New Phrase(cont.Value.data.ToString("dd.MM.yyyy"), fntt)) With _
                            {.Border = Rectangle.BOTTOM_BORDER}
                        ppt.AddCell(pcf)
                        pcf = New PdfPCell(New Phrase("Sold inițial", fntc)) With {.Border = Rectangle.BOTTOM_BORDER,
                                                                                   .Colspan = 3}
                        ppt.AddCell(pcf)

                        pcf = New PdfPCell(New Phrase(cont.Value.sold.ToString("N2"), fntt)) _
                            With {.HorizontalAlignment = Element.ALIGN_RIGHT, .Border = Rectangle.BOTTOM_BORDER}
                        ppt.AddCell(pcf)

                        For Each kvp As KeyValuePair(Of Date, oRdta) In cont.Value.days
                            ' Each movement adds exactly five cells, one full row, using the
                            ' document's own date.
                            For Each misc As oRmsc In kvp.Value.miscs
                                pcf = New PdfPCell(New Phrase(misc.datadoc.ToString("dd.MM.yyyy"), fntt)) _
                                    With {.Border = Rectangle.TOP_BORDER Or Rectangle.BOTTOM_BORDER}
                                ppt.AddCell(pcf)
                                Dim par As New Phrase
                                par.Add(New Chunk(misc.numepb, fntc))
                                par.Add(New Chunk(" (" & misc.cui & ")" & Environment.NewLine & misc.ibanbfpl _
                                    & Environment.NewLine & misc.bancabfpl, fntt))
                                pcf = New PdfPCell(par) With {.Border = Rectangle.BOTTOM_BORDER}
                                ppt.AddCell(pcf)
                                ' The description reads "Încasare" when there is a credit amount
                                ' and "Plată" otherwise.
                                Dim desc As String = "Plată"
                                If misc.sumac > 0 Then desc = "Încasare"
                                desc = desc & Environment.NewLine & misc.nrdoc & Environment.NewLine & misc.explicatii
                                pcf = New PdfPCell(New Phrase(desc, fntt)) _
                                     With {.Border = Rectangle.BOTTOM_BORDER}
                                ppt.AddCell(pcf)

                                ' A debit shows with a "- " prefix. If a movement had both
                                ' amounts, the credit assignment overwrites the debit one.
                                desc = ""
                                If misc.sumad > 0 Then desc = "- " & misc.sumad.ToString("N2")
                                If misc.sumac > 0 Then desc = misc.sumac.ToString("N2")

                                pcf = New PdfPCell(New Phrase(desc, fntc)) _
                                         With {.HorizontalAlignment = Element.ALIGN_RIGHT, .Border = Rectangle.BOTTOM_BORDER}
                                ppt.AddCell(pcf)
                                pcf = New PdfPCell(New Phrase(misc.sold.ToString("N2"), fntt)) _
                                    With {.HorizontalAlignment = Element.ALIGN_RIGHT, .Border = Rectangle.BOTTOM_BORDER}
                                ppt.AddCell(pcf)
                            Next
                        Next
                        ppt.SpacingBefore = 15
                        doc.Add(ppt)
                    Next
                Next
                If trc = 0 Then doc.Add(New Paragraph("Nu au fost găsite documente tip ""EXTRAS DE CONT""" _
                                                      & " în lista de mesaje SPV.", fnts))
                doc.Close()
            End Using

            ' The workbook has 13 columns, written in the header order below.
            Using ep As New OfficeOpenXml.ExcelPackage
                Dim ltxt As New List(Of String),
                    lvals As New List(Of Object)
                ltxt.AddRange({"Firmă", "CIF Firmă", "IBAN Firmă", "Document", "Data", "Partener", "CIF Partener",
                                "IBAN Partener", "Bancă Partener", "Detalii", "Plată", "Încasare", "Sold"})

                Dim ws As ExcelWorksheet = ep.Workbook.Worksheets.Add("Sheet1")
                ws.Row(1).Height = 30
                Dim col As Integer = 1
                For Each txt As String In ltxt
                    ws.Cells(1, col).Value = txt
                    ' Only the "Data" header, column 5, matches, so only that column gets the
                    ' local short-date format.
                    If txt.Contains("Data") Then ws.Column(col).Style.Numberformat.Format =
                        DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                    col += 1
                Next
                Dim row As Integer = 2
                For Each trz As KeyValuePair(Of String, oRtrz) In rtrz
                    lvals.Clear()
                    For Each cont As KeyValuePair(Of String, oRcnt) In trz.Value.conts
                        lvals.Clear()
                        ' The opening row fills all 13 columns: the date goes in column 5, the
                        ' label in Detalii and the balance in Sold. Empty strings keep the rest
                        ' aligned.
                        lvals.AddRange({trz.Value.firma, trz.Value.cui, "", "", cont.Value.data, "", "", "",
                                        "", "Sold inițial", "", "", cont.Value.sold})
                        col = 1
                        For Each val As Object In lvals
                            ws.Cells(row, col).Value = val
                            col += 1
                        Next
                        row += 1
                        For Each kvp As KeyValuePair(Of Date, oRdta) In cont.Value.days
                            For Each misc As oRmsc In kvp.Value.miscs
                                lvals.Clear()
                                ' Zero amounts become empty strings so that the debit and credit
                                ' cells stay blank.
                                Dim dbt As Object = If(misc.sumad > 0, misc.sumad, ""),
                                    cdt As Object = If(misc.sumac > 0, misc.sumac, "")
                                ' The Data column receives the statement date kvp.Key, whereas the
                                ' PDF shows each movement's datadoc.
                                lvals.AddRange({trz.Value.firma, trz.Value.cui, cont.Key, misc.nrdoc, kvp.Key, misc.numepb,
                                               misc.cui, misc.ibanbfpl, misc.bancabfpl, misc.explicatii, dbt, cdt, misc.sold})
                                col = 1
                                For Each val As Object In lvals
                                    ws.Cells(row, col).Value = val
                                    col += 1
                                Next
                                row += 1
                            Next
                        Next
                    Next
                Next
                ' The table covers the used area, with at least two rows, so that with only the
                ' header row written it still gets one data row.
                Using rng As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column,
                                                     Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                    rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tabel As ExcelTable = ws.Tables.Add(rng, "tbl")
                    tabel.TableStyle = TableStyles.Light14
                    tabel.ShowFilter = True
                    tabel.ShowTotal = True
                    tabel.Columns(0).TotalsRowLabel = "Total"
                    ' Table columns are zero-based and worksheet columns one-based. Indices 10 and
                    ' 11 are therefore Plată and Încasare, which are worksheet columns 11 and 12,
                    ' and both get a Sum total.
                    For col = 10 To 11
                        ws.Column(col + 1).Style.Numberformat.Format = "#,##0.00"
                        tabel.Columns(col).TotalsRowFunction = RowFunctions.Sum
                    Next
                    ' Sold, column 13, is formatted but has no total, since a sum of running
                    ' balances has no meaning.
                    ws.Column(13).Style.Numberformat.Format = "#,##0.00"
                    rng.AutoFitColumns()
                End Using
                p.xlsxfit(ep, "Raport extrase Trezorerie")
                Try
                    ' If saving fails, for example because the file is open elsewhere, the message
                    ' replaces e.Result and the method exits before opening anything.
                    ep.SaveAs(New FileInfo(rf & "xlsx"))
                Catch ex As Exception
                    e.Result = ex.Message
                    Exit Sub
                End Try
            End Using
            Process.Start(rf & format)
        End If

        bgw.ReportProgress(100, {0, "Gata"})
    End Sub

#End Region

End Class
