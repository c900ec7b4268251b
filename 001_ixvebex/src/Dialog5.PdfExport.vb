' Exports the stored declaration, SPV, invoice and transport records to a four-sheet Excel report
' on a background worker, and starts the PDF import worker from the dialog. exportPDF_bw reads
' each MongoDB collection and narrows it by the month range, CIF list, day and state held in the
' settings object. It hands each record that passes and has the needed files to the matching
' proces export method, and writes the returned string array as one table row. Counters n1 to n6
' are shared across the sheets and sent through ReportProgress as a status string followed by
' those values. The import button checks the form, picks a folder and starts a fresh
' BackgroundWorker. That worker's progress handler formats a ten-element state array into the
' status label.
Imports System.ComponentModel
Imports System.IO
Imports ExcelLibrary.CompoundDocumentFormat
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table
Imports WK.Libraries.BetterFolderBrowserNS

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DoWork handler: e.Argument must be an array whose element 0 is the proces instance and
    ''' element 1 the settings object; progress and counts reach the form only through
    ''' bgw.ReportProgress.
    ''' </summary>
    Private Sub exportPDF_bw(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim pr As proces = e.Argument(0)
        Dim sy As proces.oSy = e.Argument(1)

        ' n1 to n3 count de records with a PDF, with a receipt, and with both; n4 counts de rows
        ' whose export returned "ok"; n5 and n6 are the matched and "ok" counts, summed over the
        ' sp, fa and tr sheets.
        Dim n1 As Integer = 0
        Dim n2 As Integer = 0
        Dim n3 As Integer = 0
        Dim n4 As Integer = 0
        Dim n5 As Integer = 0
        Dim n6 As Integer = 0
        bgw.ReportProgress(0, {"Export...", n1, n2, n3, n4, n5, n6})

        Dim bucket = New GridFSBucket(pr.db)

        Dim ws As ExcelWorksheet
        Dim col As Integer
        Dim row As Integer

        Dim fout As String
        ' The package is disposed when the Using block ends, including on the early Exit Sub for
        ' cancellation, which leaves before SaveAs so no report file is written.
        Using package As ExcelPackage = New ExcelPackage()
            ws = package.Workbook.Worksheets.Add("de")
            ws.Row(1).Height = 30
            col = 1 'header row
            ' Thirteen headers; export_de must return values in this order, since the loop below
            ' writes them left to right and reads index 12 as the Rezultat column.
            For Each val As String In New String() {"Nume", "CIF", "Luna", "Tip", "Index", "file_PDF", "file_edit", "file_vtva", "file_XML", "file_XFA", "file_ZIP", "file_recip", "Rezultat"}
                ws.Cells(1, col).Value = val
                col = col + 1
            Next
            row = 2
            ' ie_tip 0 selects all four sheets and 1 to 4 select one; unselected sheets still get
            ' their header row and an empty table.
            If sy.ie_tip = 0 Or sy.ie_tip = 1 Then
                Dim myfiles As New List(Of proces.oDe)
                Dim col1 As IMongoCollection(Of proces.oDe) = pr.db.GetCollection(Of proces.oDe)("de")
                Dim mc As New List(Of FilterDefinition(Of proces.oDe))
                ' Starting from the Empty filter keeps Filter.And valid when no optional condition
                ' is added.
                mc.Add(Builders(Of proces.oDe).Filter.Empty)
                ' The CUI restriction depends on the form's mySy flag, not on the sy argument, and
                ' applies only when pr.modpasiv is positive.
                If mySy.pasvcui Then
                    If pr.modpasiv > 0 Then mc.Add(Builders(Of proces.oDe).Filter.In(Of Long)("cui", pr.myFilterCui))
                End If
                If pr.myExclD112 Then mc.Add(Builders(Of proces.oDe).Filter.Ne(Of String)("tip", "D112"))
                Dim filter As FilterDefinition(Of proces.oDe) = Builders(Of proces.oDe).Filter.And(mc)
                ' Only the CUI and D112 conditions go to the server; the month, CIF, day and state
                ' checks run in memory over the whole result list.
                Dim myrez = col1.Find(filter).ToList
                For Each riga In myrez
                    ' Months are compared as strings, which orders correctly for zero-padded
                    ' yyyy.MM text, e.g. "2023.09" < "2023.10"; an empty bound is open. Or does
                    ' not short-circuit, so both sides are always evaluated.
                    If riga.luna >= sy.ie_luna_start Or sy.ie_luna_start = "" Then
                        If riga.luna <= sy.ie_luna_stop Or sy.ie_luna_stop = "" Then
                            ' An empty CIF list accepts every cui.
                            If sy.ie_cifs.Count = 0 OrElse sy.ie_cifs.Contains(riga.cui) Then
                                ' With ie_data left at Nothing, no single-day filter applies;
                                ' otherwise the receipt time converted by toRomanianTime must
                                ' equal it exactly.
                                If sy.ie_data = Nothing OrElse riga.recip_data.toRomanianTime = sy.ie_data Then
                                    ' States 20 and 21 are accepted here; the other sheets accept
                                    ' only 20.
                                    If riga.stare_tip = 20 Or riga.stare_tip = 21 Then
                                        If riga.file_PDF <> pr.Object0 Then n1 += 1
                                        If riga.file_recip <> pr.Object0 Then n2 += 1
                                        ' A record is exported only when both its PDF and its
                                        ' receipt differ from pr.Object0, so n3 never exceeds n1
                                        ' or n2.
                                        If riga.file_PDF <> pr.Object0 AndAlso riga.file_recip <> pr.Object0 Then
                                            n3 += 1
                                            myfiles.Add(riga)
                                        End If
                                        bgw.ReportProgress(0, {"Căutare...", n1, n2, n3, n4, n5, n6})
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                For Each fi As proces.oDe In myfiles
                    Dim val() As String = pr.export_de(fi, sy, "")
                    col = 1
                    ' Each returned string fills one cell from column 1 onwards, so the array
                    ' length sets how many columns the row uses.
                    For Each x As String In val : ws.Cells(row, col).Value = x : col = col + 1 : Next
                    row = row + 1
                    If val(12) = "ok" Then n4 += 1
                    bgw.ReportProgress(0, {"Export...", n1, n2, n3, n4, n5, n6})
                    ' Cancellation is checked only between exported rows, not during the search
                    ' loop.
                    If bgw.CancellationPending = True Then Exit Sub
                Next
            End If
            ' The range runs from the sheet's first used cell to its last used column. The end row
            ' is raised to at least 2, so a sheet holding only headers still gets a table with one
            ' body row. Table names must differ within the workbook, which is why each sheet uses
            ' its own name.
            Using rng As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim myTable As ExcelTable = ws.Tables.Add(rng, "tblde")
                myTable.TableStyle = TableStyles.Light14
                myTable.ShowFilter = True
            End Using

            ws = package.Workbook.Worksheets.Add("sp")
            ws.Row(1).Height = 30
            col = 1 'header row
            For Each val As String In New String() {"Nume", "CIF", "Data", "Detalii", "Index", "file_PDF", "Rezultat"}
                ws.Cells(1, col).Value = val
                col = col + 1
            Next
            row = 2
            If sy.ie_tip = 0 Or sy.ie_tip = 2 Then
                Dim myfiles As New List(Of proces.oSp)
                Dim col1 As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
                Dim mc As New List(Of FilterDefinition(Of proces.oSp))
                mc.Add(Builders(Of proces.oSp).Filter.Empty)
                If mySy.pasvcui Then
                    If pr.modpasiv > 0 Then mc.Add(Builders(Of proces.oSp).Filter.In(Of Long)("cui", pr.myFilterCui))
                End If
                Dim filter As FilterDefinition(Of proces.oSp) = Builders(Of proces.oSp).Filter.And(mc)
                Dim myrez = col1.Find(filter).ToList
                For Each riga In myrez
                    ' The record date becomes a yyyy.MM month key, so the same string bounds used
                    ' for the de sheet apply.
                    Dim s As String = riga.data.toRomanianTime.ToString("yyyy.MM")
                    If s >= sy.ie_luna_start Or sy.ie_luna_start = "" Then
                        If s <= sy.ie_luna_stop Or sy.ie_luna_stop = "" Then
                            If sy.ie_cifs.Count = 0 OrElse sy.ie_cifs.Contains(riga.cui) Then
                                If sy.ie_data = Nothing OrElse riga.data.toRomanianTime = sy.ie_data Then
                                    If riga.stare_tip = 20 Then
                                        ' In a single-line If the statements after the colon
                                        ' belong to Then, so the record is added only when it has
                                        ' a PDF.
                                        If riga.file_PDF <> pr.Object0 Then n5 += 1 : myfiles.Add(riga)
                                        bgw.ReportProgress(0, {"Căutare...", n1, n2, n3, n4, n5, n6})
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                For Each fi As proces.oSp In myfiles
                    Dim val() As String = pr.export_sp(fi, sy, "")
                    col = 1
                    For Each x As String In val : ws.Cells(row, col).Value = x : col = col + 1 : Next
                    row = row + 1
                    ' Index 6 is the Rezultat column of the seven sp headers.
                    If val(6) = "ok" Then n6 += 1
                    bgw.ReportProgress(0, {"Export...", n1, n2, n3, n4, n5, n6})
                    If bgw.CancellationPending = True Then Exit Sub
                Next
            End If
            Using rng As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim myTable As ExcelTable = ws.Tables.Add(rng, "tblsp")
                myTable.TableStyle = TableStyles.Light14
                myTable.ShowFilter = True
            End Using

            ws = package.Workbook.Worksheets.Add("fa")
            ws.Row(1).Height = 30
            col = 1 'header row
            For Each val As String In New String() {"Nume", "CIF", "Data", "NrFact", "Index", "file_XML", "file_ZIP", "file_PDF", "Rezultat"}
                ws.Cells(1, col).Value = val
                col = col + 1
            Next
            row = 2
            If sy.ie_tip = 0 Or sy.ie_tip = 3 Then
                Dim myfiles As New List(Of proces.oFa)
                Dim col1 As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
                Dim mc As New List(Of FilterDefinition(Of proces.oFa))
                mc.Add(Builders(Of proces.oFa).Filter.Empty)
                If mySy.pasvcui Then
                    If pr.modpasiv > 0 Then mc.Add(Builders(Of proces.oFa).Filter.In(Of Long)("cui", pr.myFilterCui))
                End If
                Dim filter As FilterDefinition(Of proces.oFa) = Builders(Of proces.oFa).Filter.And(mc)
                Dim myrez = col1.Find(filter).ToList
                For Each riga In myrez
                    Dim s As String = riga.fact_data.toRomanianTime.ToString("yyyy.MM")
                    If s >= sy.ie_luna_start Or sy.ie_luna_start = "" Then
                        If s <= sy.ie_luna_stop Or sy.ie_luna_stop = "" Then
                            If sy.ie_cifs.Count = 0 OrElse sy.ie_cifs.Contains(riga.cui) Then
                                If sy.ie_data = Nothing OrElse riga.fact_data.toRomanianTime = sy.ie_data Then
                                    If riga.stare_tip = 20 Then
                                        ' fa records qualify by their XML file rather than the
                                        ' PDF, and add to the same n5 as sp.
                                        If riga.file_XML <> pr.Object0 Then n5 += 1 : myfiles.Add(riga)
                                        bgw.ReportProgress(0, {"Căutare...", n1, n2, n3, n4, n5, n6})
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                For Each fi As proces.oFa In myfiles
                    Dim val() As String = pr.export_fa(fi, sy, "")
                    col = 1
                    For Each x As String In val : ws.Cells(row, col).Value = x : col = col + 1 : Next
                    row = row + 1
                    ' Index 8 is the ninth header, Rezultat.
                    If val(8) = "ok" Then n6 += 1
                    bgw.ReportProgress(0, {"Export...", n1, n2, n3, n4, n5, n6})
                    If bgw.CancellationPending = True Then Exit Sub
                Next
            End If
            Using rng As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim myTable As ExcelTable = ws.Tables.Add(rng, "tblfa")
                myTable.TableStyle = TableStyles.Light14
                myTable.ShowFilter = True
            End Using

            ws = package.Workbook.Worksheets.Add("tr")
            ws.Row(1).Height = 30
            col = 1 'header row
            For Each val As String In New String() {"Nume", "CIF", "Data", "Vehicul", "UIT", "file_XML", "file_ZIP", "file_PDF", "Rezultat"}
                ws.Cells(1, col).Value = val
                col = col + 1
            Next
            row = 2
            If sy.ie_tip = 0 Or sy.ie_tip = 4 Then
                Dim myfiles As New List(Of proces.oTr)
                Dim col1 As IMongoCollection(Of proces.oTr) = pr.db.GetCollection(Of proces.oTr)("tr")
                Dim mc As New List(Of FilterDefinition(Of proces.oTr))
                mc.Add(Builders(Of proces.oTr).Filter.Empty)
                If mySy.pasvcui Then
                    If pr.modpasiv > 0 Then mc.Add(Builders(Of proces.oTr).Filter.In(Of Long)("cui", pr.myFilterCui))
                End If
                Dim filter As FilterDefinition(Of proces.oTr) = Builders(Of proces.oTr).Filter.And(mc)
                Dim myrez = col1.Find(filter).ToList
                For Each riga In myrez
                    Dim s As String = riga.tr_data.toRomanianTime.ToString("yyyy.MM")
                    If s >= sy.ie_luna_start Or sy.ie_luna_start = "" Then
                        If s <= sy.ie_luna_stop Or sy.ie_luna_stop = "" Then
                            If sy.ie_cifs.Count = 0 OrElse sy.ie_cifs.Contains(riga.cui) Then
                                If sy.ie_data = Nothing OrElse riga.tr_data.toRomanianTime = sy.ie_data Then
                                    If riga.stare_tip = 20 Then
                                        ' Same XML rule as fa; n5 and n6 keep accumulating across
                                        ' the three sheets.
                                        If riga.file_XML <> pr.Object0 Then n5 += 1 : myfiles.Add(riga)
                                        bgw.ReportProgress(0, {"Căutare...", n1, n2, n3, n4, n5, n6})
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                For Each fi As proces.oTr In myfiles
                    Dim val() As String = pr.export_tr(fi, sy, "")
                    col = 1
                    For Each x As String In val : ws.Cells(row, col).Value = x : col = col + 1 : Next
                    row = row + 1
                    If val(8) = "ok" Then n6 += 1
                    bgw.ReportProgress(0, {"Export...", n1, n2, n3, n4, n5, n6})
                    If bgw.CancellationPending = True Then Exit Sub
                Next
            End If
            Using rng As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                Dim myTable As ExcelTable = ws.Tables.Add(rng, "tbltr")
                myTable.TableStyle = TableStyles.Light14
                myTable.ShowFilter = True
            End Using


            ' Runs after all four tables exist and before the package is saved.
            pr.xlsxfit(package, "Raport export")

            ' The path is built by plain concatenation, with no separator added between
            ' pr.outfolder(False) and the file name.
            fout = pr.outfolder(False) & "raport_export_" & pr.timest(Date.Now) & ".xlsx"
            package.SaveAs(New FileInfo(fout))
            ' Passes the saved file's path to Process.Start once the report is written.
            System.Diagnostics.Process.Start(fout)
        End Using

        ' Reached only when no cancellation cut the export short.
        bgw.ReportProgress(0, {"Gata", n1, n2, n3, n4, n5, n6})
    End Sub

    Private Sub btnimportPDF_Click(sender As System.Object, e As System.EventArgs) Handles btnimportPDF.Click
        ' The form is accepted only when fld_TextChanged on vcifs returns True and either the stop
        ' month is blank or the start month does not exceed it, compared as text. Otherwise the
        ' problem is reported through Form1.pr.probleme and nothing starts.
        If Not (fld_TextChanged(vcifs, EventArgs.Empty) AndAlso (vstart.Text <= vstop.Text Or vstop.Text = "")) Then Form1.pr.probleme("Completați corect și complet formularul!") : Exit Sub

        Dim fbd As New BetterFolderBrowser
        With fbd
            .Title = "Alege folderul de unde se face import fișiere"
            ' The last import folder is the browser's starting point.
            .RootFolder = mySy.ie_folder
        End With
        If fbd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Controls are locked and the indicator shown only after a folder is confirmed;
            ' closing the browser any other way leaves the form unchanged.
            GroupManualEx.Enabled = False
            loading.Visible = True
            load_ie()
            ' Assigned after load_ie and before RunWorkerAsync, so the mySy passed to the worker
            ' carries the chosen folder.
            mySy.ie_folder = fbd.SelectedFolder

            'procesarea
            bgw = New BackgroundWorker
            ' A new BackgroundWorker is created on every import, so these handlers attach to a
            ' fresh instance rather than stacking on an earlier one.
            AddHandler bgw.ProgressChanged, AddressOf importPDF_ProgressChanged
            AddHandler bgw.DoWork, AddressOf importPDF_bw
            AddHandler bgw.RunWorkerCompleted, AddressOf importPDF_ready
            bgw.WorkerReportsProgress = True
            bgw.WorkerSupportsCancellation = True

            ' The array arrives as e.Argument in DoWork: element 0 is the shared proces, element 1
            ' the settings.
            bgw.RunWorkerAsync({Form1.pr, mySy})

        End If
    End Sub

    Public Sub importPDF_ProgressChanged(ByVal sender As System.Object, ByVal e As ProgressChangedEventArgs)
        ' UserState must be an array of at least ten items: a status line, then nine counts. Each
        ' count goes through Integer.Parse and is right-aligned to six characters, e.g. 42 becomes
        ' four spaces then 42. Longer numbers are not cut; they only break the alignment.
        firez.Text = e.UserState(0) &
                    Environment.NewLine & Integer.Parse(e.UserState(1)).ToString.PadLeft(6) & " fișiere PDF găsite" &
                    Environment.NewLine & Integer.Parse(e.UserState(2)).ToString.PadLeft(6) & " declarații găsite" &
                    Environment.NewLine & Integer.Parse(e.UserState(3)).ToString.PadLeft(6) & " recipise găsite" &
                    Environment.NewLine & Integer.Parse(e.UserState(4)).ToString.PadLeft(6) & " perechi găsite" &
                    Environment.NewLine & Integer.Parse(e.UserState(5)).ToString.PadLeft(6) & " perechi distincte" &
                    Environment.NewLine & Integer.Parse(e.UserState(6)).ToString.PadLeft(6) & " perechi importate" &
                    Environment.NewLine & Integer.Parse(e.UserState(7)).ToString.PadLeft(6) & " fișiere SPV găsite" &
                    Environment.NewLine & Integer.Parse(e.UserState(8)).ToString.PadLeft(6) & " fișiere SPV distincte" &
                    Environment.NewLine & Integer.Parse(e.UserState(9)).ToString.PadLeft(6) & " fișiere SPV importate" &
                    Environment.NewLine
    End Sub
End Class
