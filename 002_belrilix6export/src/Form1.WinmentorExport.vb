' Builds the month's cash-register export for the current firm on a background worker: one text
' import file per selected AMEF and a summary workbook, or, when called with "DEL", deletes those
' same files. Receipts for the firm and the selected date range are read from the "rz" collection,
' checked against the firm's AMEF settings, and grouped by AMEF, Z report, payment type and VAT
' rate. The markup for each VAT rate comes from the firm's monthly account balances and turns
' sales into purchase values. The grouped data is then written as text sections whose layout
' depends on the firm's software setting, and each item line is also written as a worksheet row.
' Any failure stops the work and is passed back through e.Result.
Imports MongoDB.Driver
Imports MongoDB
Imports MongoDB.Bson
Imports OfficeOpenXml
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as the DoWork handler and reports progress through _backgroundWorker.ReportProgress as
    ''' a bar style plus a caption. e.Argument "DEL" selects deletion, and any other value selects
    ''' export.
    ''' </summary>
    Private Sub export_winmentor_bw(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' An empty pair means success; every failure path below sets {"E", message} and returns at
        ' once, so nothing later in the run happens.
        e.Result = {"", ""}
        Dim locf As String = Me.Desktop
        ' The firm's own folder is used only if it is set and exists; otherwise the desktop path
        ' is used and created when missing. File names are appended directly to this string.
        If Me._currentFirm.Location <> "" AndAlso System.IO.Directory.Exists(Me._currentFirm.Location) Then
            locf = Me._currentFirm.Location
        Else
            If Not System.IO.Directory.Exists(locf) Then
                System.IO.Directory.CreateDirectory(locf)
            End If
        End If
        Dim fName As String
        If e.Argument = "DEL" Then
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Ștergere"})

            ' This is the same name the export saves the workbook under, so deletion removes this
            ' month's earlier output for the firm.
            fName = locf & Me._currentFirm.Id & "_" & myLuna & ".xlsx"
            If System.IO.File.Exists(fName) Then
                Try
                    System.IO.File.Delete(fName)
                Catch ex As Exception
                    e.Result = {"E", ex.Message}
                    Exit Sub
                End Try
            End If

            ' There is one text file per AMEF configured on the firm, whether or not it is
            ' selected, named the same way as at export time.
            For Each kvp_amef As KeyValuePair(Of String, oAmef) In Me._currentFirm.amefs
                fName = locf & Me._currentFirm.Id & "_" & Me.myLuna & "_" & kvp_amef.Key & ".txt"
                If System.IO.File.Exists(fName) Then
                    Try
                        System.IO.File.Delete(fName)
                    Catch ex As Exception
                        e.Result = {"E", ex.Message}
                        Exit Sub
                    End Try
                End If
            Next

            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, "Gata"})
            Exit Sub
        End If

        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Calcul"})

        Dim amefs As New SortedDictionary(Of String, oAmef_wm)


        ' Selects receipts of this firm whose nrB is above myZzero and whose date falls from
        ' selLuna up to, but not including, selendLuna.
        Dim qrz = Database.GetCollection(Of Receipt)("rz").Find(Builders(Of Receipt).Filter.And(Builders(Of Receipt).Filter.Eq(Of Long)("cui", Me._currentFirm.Id), Builders(Of Receipt).Filter.Gt(Of Integer)("nrB", Me.myZzero),
            Builders(Of Receipt).Filter.Gte(Of Date)("data", Me.selLuna), Builders(Of Receipt).Filter.Lt(Of Date)("data", Me.selendLuna))).ToList

        For Each r In qrz
            ' A receipt from an AMEF unknown to the firm aborts the whole export, even if the
            ' other AMEFs are fine; known but unselected AMEFs are just skipped.
            If Not _currentFirm.amefs.ContainsKey(r.Nui) Then
                e.Result = {"E", "AMEF " & r.Nui & " nedefinit în BelriLix"}
                Exit Sub
            End If

            If _currentFirm.amefs(r.Nui).IsSelected Then

                If _currentFirm.amefs(r.Nui).WarehouseCode = "" Then
                    e.Result = {"E", "Gestiune nedefinită în BelriLix pentru AMEF " & r.Nui}
                    Exit Sub
                End If
                ' Only the Winmentor layout writes a Casa line from casalei, so only it requires
                ' one.
                If _currentFirm.SoftwareName = "Winmentor" AndAlso _currentFirm.amefs(r.Nui).casalei = "" Then
                    e.Result = {"E", "Casa lei nedefinită în BelriLix pentru AMEF " & r.Nui}
                    Exit Sub
                End If
                ' The warehouse key keeps "·" in place of "." because the month balances in lunas
                ' are looked up with that form; the export turns it back to dots.
                Dim ggg As String = _currentFirm.amefs(r.Nui).WarehouseCode.Replace(".", "·")
                If Not amefs.ContainsKey(r.Nui) Then
                    amefs.Add(r.Nui, New oAmef_wm With {.gest = ggg})
                End If
                If Not amefs(r.Nui).zets.ContainsKey(r.ZNumber) Then
                    ' The Z report's date is taken from the first receipt seen for it and stored
                    ' as yyyy-MM-dd, which the export later slices by position.
                    amefs(r.Nui).zets.Add(r.ZNumber, New WmDailyReport With {.data = r.data_RO.ToString("yyyy-MM-dd")})
                End If
                amefs(r.Nui).zets(r.ZNumber).ReceiptCount += r.ReceiptCount
                For Each kvp In r.PaymentLines
                    Dim tip_incasare As String = ""
                    ' A firm-specific mapping takes precedence over the built-in defaults; under
                    ' Winmentor it must name one of the five accepted payment types.
                    If _currentFirm.amefs(r.Nui).PaymentAccounts.ContainsKey(kvp.Key) Then
                        tip_incasare = _currentFirm.amefs(r.Nui).PaymentAccounts(kvp.Key)
                        If _currentFirm.SoftwareName = "Winmentor" Then
                            If Not {"Cash", "NUMERAR", "CARD", "BONVALORIC", "CEC"}.Contains(_currentFirm.amefs(r.Nui).PaymentAccounts(kvp.Key)) Then
                                e.Result = {"E", "Tip de încasare necunoscut (" & _currentFirm.amefs(r.Nui).PaymentAccounts(kvp.Key) & ") pentru AMEF " & r.Nui}
                                Exit Sub
                            End If
                        End If
                    Else
                        ' Default mapping by payment code: 1 is card, 4 and 5 are vouchers, 6 to 9
                        ' are cheques, and every other code, such as 0, 2 or 3, counts as cash.
                        Select Case kvp.Key
                            Case 1
                                tip_incasare = "CARD"
                            Case 4, 5
                                tip_incasare = "BONVALORIC"
                            Case 6, 7, 8, 9
                                tip_incasare = "CEC"
                            Case Else
                                tip_incasare = "Cash"
                        End Select
                    End If

                    ' NUMERAR is merged into Cash, so both sum into one bucket and both are left
                    ' out of the payment lines written later.
                    If tip_incasare = "NUMERAR" Then tip_incasare = "Cash"
                    If _currentFirm.SoftwareName = "WME" Then
                        ' WME needs a cash account for each payment code; for each payment type
                        ' only the first code's cash line is kept, and later codes mapping to the
                        ' same type do not replace it.
                        If _currentFirm.amefs(r.Nui).CashLines.ContainsKey(kvp.Key) Then
                            If Not amefs(r.Nui).casl.ContainsKey(tip_incasare) Then
                                amefs(r.Nui).casl.Add(tip_incasare, _currentFirm.amefs(r.Nui).CashLines(kvp.Key))
                            End If
                        Else
                            ' afis_incas is indexed from zero, hence the code minus one.
                            e.Result = {"E", "Casa" & afis_incas(CInt(kvp.Key - 1)) & " nedefinită în BelriLix pentru AMEF " & r.Nui}
                            Exit Sub
                        End If
                    End If
                    ' Payment totals are summed per payment type within the Z report.
                    If Not amefs(r.Nui).zets(r.ZNumber).incas.ContainsKey(tip_incasare) Then
                        amefs(r.Nui).zets(r.ZNumber).incas.Add(tip_incasare, 0)
                    End If
                    amefs(r.Nui).zets(r.ZNumber).incas(tip_incasare) += kvp.Value
                Next
                For Each kvpZ In r.coteZ
                    ' The item code for a VAT rate is fixed when the rate first appears in a Z
                    ' report; a rate with no configured code aborts the export.
                    If Not amefs(r.Nui).zets(r.ZNumber).cots.ContainsKey(kvpZ.Key) Then
                        If Not _currentFirm.amefs(r.Nui).Quotas.ContainsKey(kvpZ.Key) Then
                            e.Result = {"E", "Cod Intern vânzări cu TVA " & kvpZ.Key & "% nedefinit în BelriLix pentru AMEF " & r.Nui}
                            Exit Sub
                        End If
                        amefs(r.Nui).zets(r.ZNumber).cots.Add(kvpZ.Key, New WmQuotaLine With {.item = _currentFirm.amefs(r.Nui).Quotas(kvpZ.Key)})
                    End If
                    Dim ada As Decimal = 0
                    Dim msg As String = ""

                    ' msg records why markup is missing: the month, the warehouse or the 371/378
                    ' pair for this rate is absent, or the ratio is zero. ada is non-zero only
                    ' when msg is OK.
                    If _currentFirm.lunas.ContainsKey(myLuna) Then
                        If _currentFirm.lunas(myLuna).gests.ContainsKey(ggg) Then
                            If _currentFirm.lunas(myLuna).gests(ggg).conts.ContainsKey("371_" & kvpZ.Key) AndAlso _currentFirm.lunas(myLuna).gests(ggg).conts.ContainsKey("378_" & kvpZ.Key) Then
                                ' The markup ratio is account 378 over account 371 for this month,
                                ' warehouse and VAT rate. For example, 2500 / 10000 = 0.25.
                                If _currentFirm.lunas(myLuna).gests(ggg).conts("371_" & kvpZ.Key) <> 0 Then ada = _currentFirm.lunas(myLuna).gests(ggg).conts("378_" & kvpZ.Key) / _currentFirm.lunas(myLuna).gests(ggg).conts("371_" & kvpZ.Key)
                                If ada <> 0 Then
                                    msg = "OK"
                                Else
                                    msg = "Adaos_0"
                                End If
                            Else
                                msg = "CT371/381_nedefinite"
                            End If
                        Else
                            msg = "Gestiune_nedefinita"
                        End If
                    Else
                        msg = "Luna_nedefinita"
                    End If

                    ' The ratio depends only on month, warehouse and rate, so rewriting it for each
                    ' receipt keeps the same value.
                    amefs(r.Nui).zets(r.ZNumber).cots(kvpZ.Key).Markup = ada
                    ' The purchase value is the net sale reduced by markup. For example, valOp
                    ' 119, Vat 19 and ada 0.25 give (119 - 19) * 0.75 = 75. Without a positive
                    ' markup nothing is added.
                    If ada > 0 Then amefs(r.Nui).zets(r.ZNumber).cots(kvpZ.Key).Purchases += (kvpZ.Value.valOp - kvpZ.Value.Vat) * (1 - ada)
                    ' val sums gross sales, VAT included.
                    amefs(r.Nui).zets(r.ZNumber).cots(kvpZ.Key).val += kvpZ.Value.valOp
                    ' Statuses are appended once per receipt, so two receipts in the same Z report
                    ' and rate give a message such as OKOK.
                    amefs(r.Nui).zets(r.ZNumber).cots(kvpZ.Key).err += msg
                Next
            End If
        Next

        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Export..."})

        ' The workbook collects one row per exported item line, alongside the per-AMEF text files
        ' written inside the loop.
        Using pckg As New ExcelPackage
            Dim wks = pckg.Workbook.Worksheets.Add("Sheet1")
            Dim lista As New List(Of String)
            Dim listav As New List(Of Object)
            Dim ri As Integer = 1, ex As Integer = 0
            ' There are ten columns; the row lists built later follow this order, and the table
            ' totals below address them by position.
            lista.AddRange({"AMEF", "Gestiune", "Data", "RaportZ", "Item", "Cota_TVA", "Vanzare_cu_TVA", "Achizitie_fara_TVA", "Adaos_mediu", "Mesaj"})
            wks.Row(1).Height = 30
            Dim ci As Integer = 1
            For Each hdr As String In lista
                wks.Cells(1, ci).Value = hdr
                ci += 1
            Next

            ' SortedDictionary keeps AMEFs in key order, so files and sheet rows are produced
            ' sorted by AMEF.
            For Each kvp_amef As KeyValuePair(Of String, oAmef_wm) In amefs
                Dim strTXT As String = ""
                Dim nzet As Integer = 0
                Dim gest As String = kvp_amef.Value.gest.Replace("·", ".")
                For Each kvp_zet As KeyValuePair(Of String, WmDailyReport) In kvp_amef.Value.zets
                    ' Turns the stored yyyy-MM-dd date into dd.MM.yyyy by character position.
                    Dim dataRO As String = kvp_zet.Value.data.Substring(8, 2) & "." & kvp_zet.Value.data.Substring(5, 2) & "." & kvp_zet.Value.data.Substring(0, 4)
                    Dim nArt As Integer = 0

                    nzet += 1
                    ' Sections are numbered from 1 in each file, and the same number links a
                    ' Monetar section to its Items section.
                    strTXT &= "[Monetar_" & nzet & "]" & vbCrLf

                    Select Case _currentFirm.SoftwareName
                        Case "Winmentor"
                            strTXT &= "Operat=D" & vbCrLf
                            strTXT &= "NrDoc=" & kvp_zet.Key & vbCrLf
                            strTXT &= "SimbolCarnet=" & kvp_amef.Key & vbCrLf
                            strTXT &= "Operatie=A" & vbCrLf
                            strTXT &= "CasaDeMarcat=D" & vbCrLf
                            strTXT &= "NumarBonuri=" & kvp_zet.Value.ReceiptCount & vbCrLf
                            strTXT &= "Data=" & dataRO & vbCrLf
                            strTXT &= "Casa=" & _currentFirm.amefs(kvp_amef.Key).casalei & vbCrLf
                            ' TotalArticole is a placeholder because the item count is known only
                            ' after the items loop; it is replaced before the next Z report.
                            strTXT &= "TotalArticole={TOTALARTICOLE}" & vbCrLf
                            For Each kvpInc As KeyValuePair(Of String, Decimal) In kvp_zet.Value.incas
                                ' Cash is not listed as a payment line; the other types are
                                ' written with two decimals using _numberFormat.
                                If kvpInc.Key <> "Cash" Then
                                    strTXT &= kvpInc.Key & "=" & kvpInc.Value.ToString("F2", _numberFormat) & vbCrLf
                                End If
                            Next
                        Case "WME"
                            strTXT &= "NumarBonuri=" & kvp_zet.Value.ReceiptCount & vbCrLf
                            strTXT &= "NrDoc=" & kvp_zet.Key & vbCrLf
                            strTXT &= "Data=" & dataRO & vbCrLf
                            Dim tLC As String = ""
                            For Each kvpInc As KeyValuePair(Of String, Decimal) In kvp_zet.Value.incas
                                If kvpInc.Key <> "Cash" Then
                                    strTXT &= kvpInc.Key & "=" & kvpInc.Value.ToString("F2", _numberFormat) & vbCrLf
                                End If
                                ' Every payment type, cash included, gets a Casa line from casl,
                                ' which was filled for each type during the calculation.
                                tLC &= "Casa" & kvpInc.Key & "=" & kvp_amef.Value.casl(kvpInc.Key) & vbCrLf
                            Next
                            strTXT &= tLC
                            strTXT &= "TotalArticole={TOTALARTICOLE}" & vbCrLf
                            strTXT &= "SimbolCarnetLivr=" & kvp_amef.Key & vbCrLf
                            strTXT &= "NrLivr=" & kvp_zet.Key & vbCrLf
                    End Select
                    strTXT &= vbCrLf & "[Items_" & nzet & "]" & vbCrLf
                    For Each kvpC As KeyValuePair(Of String, WmQuotaLine) In kvp_zet.Value.cots
                        Dim vanz As Decimal = Math.Round(kvpC.Value.val, 2)
                        ' Rates whose rounded sales do not exceed myZzero are left out of both the
                        ' file and the sheet, and do not count toward TotalArticole.
                        If vanz > myZzero Then
                            Dim ach As Decimal = Math.Round(kvpC.Value.Purchases, 2)
                            Dim val_ns As Decimal = vanz
                            ' With no purchase value, the sale value field is written as 0 while
                            ' the sales field keeps the real amount.
                            If ach = 0 Then
                                val_ns = 0
                            End If
                            nArt += 1
                            ' Item line fields are the item code, unit BUC, quantity 1, gross
                            ' sales, the warehouse with dots, the value set above, and purchases.
                            strTXT &= "Item_" & nArt & "=" & kvpC.Value.item & ";BUC;1;" & vanz.ToString("F2", _numberFormat) & ";" & gest & ";" & val_ns.ToString("F2", _numberFormat) & ";" & ach.ToString("F2", _numberFormat) & vbCrLf
                            listav.Clear()
                            listav.AddRange({kvp_amef.Key, gest, kvp_zet.Value.data, kvp_zet.Key, kvpC.Value.item, kvpC.Key, vanz, ach, kvpC.Value.Markup, kvpC.Value.err})
                            Dim lc As Integer = 1
                            ri += 1
                            For Each o In listav
                                wks.Cells(ri, lc).Value = o
                                lc += 1
                            Next
                        End If
                    Next
                    ' A Z report with no VAT rate still gets a sheet row flagged Z=0 so it stays
                    ' visible; a Z report whose rates were all filtered out above gets no row.
                    If kvp_zet.Value.cots.Count = 0 Then
                        listav.Clear()
                        listav.AddRange({kvp_amef.Key, gest, kvp_zet.Value.data, kvp_zet.Key, "", "", "", "", "", "Z=0"})
                        Dim lc As Integer = 1
                        ri += 1
                        For Each o In listav
                            wks.Cells(ri, lc).Value = o
                            lc += 1
                        Next
                    End If
                    ' The placeholder is replaced per Z report, so each section gets its own
                    ' count.
                    strTXT = strTXT.Replace("{TOTALARTICOLE}", nArt) & vbCrLf
                Next
                ' The package header goes in front once all sections are known, because it carries
                ' the section count. AnLucru takes the first four characters of myLuna and
                ' LunaLucru takes characters six and seven.
                strTXT = "[InfoPachet]" & vbCrLf & "AnLucru=" & myLuna.Substring(0, 4) & vbCrLf & "LunaLucru=" & myLuna.Substring(5, 2) & vbCrLf & "TipDocument=MONETAR" & vbCrLf & "TotalMonetare=" & nzet & vbCrLf & vbCrLf & strTXT

                ' The file name matches the one the DEL branch deletes, and an existing file is
                ' overwritten.
                Using sw As New System.IO.StreamWriter(locf & Me._currentFirm.Id & "_" & Me.myLuna & "_" & kvp_amef.Key & ".txt")
                    sw.Write(strTXT)
                End Using
                ex += 1
                ' Progress is the share of AMEFs written so far; for example, 3 of 4 gives 75.
                _backgroundWorker.ReportProgress(ex / amefs.Count * 100, {ProgressBarStyle.Blocks, "Export " & kvp_amef.Key})

            Next

            ' The end row is at least 2, so the table gets one body row even when no data rows
            ' were written below the header.
            Using rng = wks.Cells(wks.Dimension.Start.Row, wks.Dimension.Start.Column, Math.Max(2, wks.Dimension.End.Row), wks.Dimension.End.Column)
                'style the cells
                rng.Style.VerticalAlignment = Style.ExcelVerticalAlignment.Center
                'Add as table and enable totals
                Dim tbl = wks.Tables.Add(rng, "tbl")
                tbl.TableStyle = Table.TableStyles.Light14
                tbl.ShowFilter = True
                tbl.ShowTotal = True
                ' tbl.Columns is zero-based, so 3 is RaportZ (count) and 8 is Adaos_mediu
                ' (average), while wks.Column is one-based, so column 9 is that same Adaos_mediu
                ' shown as a percentage.
                tbl.Columns(0).TotalsRowLabel = "Total"
                tbl.Columns(3).TotalsRowFunction = Table.RowFunctions.Count
                tbl.Columns(8).TotalsRowFunction = Table.RowFunctions.Average
                wks.Column(9).Style.Numberformat.Format = "0%"
                ' ci is reused here; 6 and 7 are the sales and purchase columns of the table,
                ' formatted as sheet columns 7 and 8 and summed.
                For ci = 6 To 7
                    wks.Column(ci + 1).Style.Numberformat.Format = "#,##0"
                    tbl.Columns(ci).TotalsRowFunction = Table.RowFunctions.Sum
                Next
            End Using

            wks.Cells.AutoFitColumns()


            ' The text files are already on disk at this point, so if the save below fails they
            ' remain.
            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, ex & " AMEF exportate"})

            Try
                pckg.SaveAs(New System.IO.FileInfo(locf & Me._currentFirm.Id & "_" & Me.myLuna & ".xlsx"))
            Catch ex1 As Exception
                e.Result = {"E", ex1.Message}
                Exit Sub
            End Try

        End Using
        ' This runs only after the workbook was saved, and it opens the output folder in Explorer.
        Process.Start("explorer.exe", locf)
    End Sub

End Class
