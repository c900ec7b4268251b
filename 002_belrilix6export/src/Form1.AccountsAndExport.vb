' Round-trips company account settings between the MongoDB collection "fm" and an Excel workbook,
' and starts the export for the current company on a background worker. bsalvare_Click reads every
' CompanyProfile and writes two sheets: "amef", with one row per entry of each profile's amefs,
' and "gest", with one row per warehouse of each month. Their headers come from afis_cotas,
' afis_incas and afis_conts. bpreluare_Click reads those sheets back by header name, rebuilds the
' profiles and replaces the whole collection. bexport_Click picks a DoWork handler from
' _currentFirm.SoftwareName, and DbQuery with DbParams runs positional-parameter queries on OLE DB
' or ODBC connections.
Imports System.Data.Odbc
Imports System.ComponentModel
Imports MongoDB.Driver
Imports System.IO
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cells are written by position, so the header list and the values pushed into oir for each
    ''' row must stay in the same order. The header loop writes one pair per afis_incas entry, but
    ''' the data loop writes exactly nine pairs. The columns therefore only line up when afis_incas
    ''' holds nine entries.
    ''' </summary>
    Private Sub bsalvare_Click(sender As Object, e As EventArgs) Handles bsalvare.Click

        Dim fileDialog As FileDialog = New SaveFileDialog With {
            .CheckPathExists = True,
            .Filter = ("Fișier Excel|*.xlsx"),
            .Title = "Salvare conturi",
            .FileName = "conturi.xlsx",
            .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        }
        If fileDialog.ShowDialog() = DialogResult.OK Then

            Dim fi As FileInfo = New FileInfo(fileDialog.FileName)
            ' The package is built in memory and nothing reaches disk until SaveAs below.
            Using xls As ExcelPackage = New ExcelPackage()

                Dim wsa, wsg As ExcelWorksheet
                wsa = xls.Workbook.Worksheets.Add("amef")
                wsg = xls.Workbook.Worksheets.Add("gest")
                ' tmp holds the header names of one sheet at a time, and oir holds the values of
                ' one row. Both are cleared and reused.
                Dim tmp As List(Of String) = New List(Of String)

                Dim oir As List(Of Object) = New List(Of Object)
                ' r and rg count rows already written on "amef" and "gest". They start on the
                ' header row and are incremented before each write, so data begins on row 2.
                Dim r As Integer = 1
                Dim rg As Integer = 1
                Dim c As Integer = 1

                ' These names are the keys bpreluare_Click looks up in hdr. Renaming one here
                ' makes that column unreadable on import.
                tmp.AddRange(New String() {"CUI", "Soft", "Loc", "Iesiri", "ZcuNUI", "AMEF", "Selectat", "Gestiune", "Client", "Activitate", "CasaLei"})

                wsa.Row(1).Height = 30
                For Each cota In afis_cotas
                    tmp.Add(CStr("TVA_" & CStr(cota)))
                Next

                ' Each payment entry gets two adjacent columns, its own name and "Casa" plus the
                ' name. For example, an entry X yields headers X and CasaX.
                For Each incas In afis_incas
                    tmp.Add(incas)
                    tmp.Add(CStr("Casa" & incas))
                Next

                c = 1
                For Each Str As String In tmp
                    wsa.Cells(1, c).Value = Str
                    c = c + 1
                Next

                tmp.Clear()
                tmp.AddRange(New String() {"CUI", "Luna", "Gestiune"})
                wsg.Row(1).Height = 30

                ' The gest sheet has three fixed columns followed by one "CT" column per account
                ' in afis_conts.
                For Each cont In afis_conts
                    tmp.Add(CStr("CT" & cont))
                Next

                c = 1
                For Each Str As String In tmp
                    wsg.Cells(1, c).Value = Str
                    c = c + 1
                Next

                ' Filter.Empty loads every document of the collection into memory at once.
                Dim fms = Database.GetCollection(Of CompanyProfile)("fm").Find(Builders(Of CompanyProfile).Filter.Empty).ToList()

                For Each fm In fms

                    For Each amef In fm.amefs

                        Dim iesi As Integer = 0
                        Dim znui As Integer = 0
                        Dim sel As Integer = 0

                        ' Flags are written as 1 or 0. On import only the text "0" reads back as
                        ' False, so a blank cell becomes True.
                        If fm.IncludeOutgoing Then iesi = 1
                        If fm.ZWithNui Then znui = 1
                        If amef.Value.IsSelected Then sel = 1

                        oir.Clear()

                        oir.AddRange(New Object() {
                            fm.Id,
                            fm.SoftwareName,
                            fm.Location,
                            iesi,
                            znui,
                            amef.Key,
                            sel,
                            amef.Value.WarehouseCode,
                            amef.Value.client,
                            amef.Value.Activity,
                            amef.Value.casalei
                            })

                        ' A missing quota is written as an empty string so that later columns keep
                        ' their positions.
                        For Each cota In afis_cotas
                            Dim t As String = ""
                            If amef.Value.Quotas.ContainsKey(CStr(cota)) Then t = amef.Value.Quotas.Item(CStr(cota))
                            oir.Add(t)
                        Next

                        ' PaymentAccounts and CashLines are keyed by the strings "1" to "9". Each
                        ' index writes a payment cell then a cash cell, matching the header pair
                        ' order.
                        For i = 1 To 9
                            Dim t As String = ""
                            If amef.Value.PaymentAccounts.ContainsKey(CStr(i)) Then t = amef.Value.PaymentAccounts.Item(CStr(i))
                            oir.Add(t)
                            t = ""
                            If amef.Value.CashLines.ContainsKey(CStr(i)) Then t = amef.Value.CashLines.Item(CStr(i))
                            oir.Add(t)
                        Next

                        c = 1
                        r = r + 1
                        For Each cs In oir
                            wsa.Cells(r, c).Value = cs
                            c = c + 1
                        Next

                    Next

                    ' Rows are emitted per month, then per warehouse of that month, with the
                    ' warehouse key shown after the mapping below.
                    For Each luna In fm.lunas
                        For Each gest In luna.Value.gests

                            oir.Clear()

                            oir.AddRange(New Object() {
                                    fm.Id,
                                    luna.Key,
                                    CStr(gest.Key.Replace("·", "."))
                                })
                            For Each cont In afis_conts
                                ' A missing account stays an empty cell rather than 0. Import also
                                ' skips zero values, so both cases read back the same.
                                Dim v As Object = ""
                                If gest.Value.conts.ContainsKey(cont) Then v = gest.Value.conts.Item(cont)
                                oir.Add(v)
                            Next
                            c = 1
                            rg = rg + 1
                            For Each cs In oir
                                wsg.Cells(rg, c).Value = cs
                                c = c + 1
                            Next

                        Next
                    Next

                Next

                ' Math.Max(2, …) keeps the table range at least one data row deep even when only
                ' the header row was written.
                Using rng As ExcelRange = wsa.Cells(wsa.Dimension.Start.Row, wsa.Dimension.Start.Column, Math.Max(2, wsa.Dimension.End.Row), wsa.Dimension.End.Column)
                    rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim t = wsa.Tables.Add(rng, "tbla")
                    t.TableStyle = TableStyles.Light14
                    t.ShowFilter = True
                End Using

                ' From column 7 (Selectat) onward the amef cells get the text format.
                For c = 7 To wsa.Dimension.End.Column
                    wsa.Column(c).Style.Numberformat.Format = "@"
                Next

                Using rng As ExcelRange = wsg.Cells(wsg.Dimension.Start.Row, wsg.Dimension.Start.Column, Math.Max(2, wsg.Dimension.End.Row), wsg.Dimension.End.Column)
                    rng.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim t = wsg.Tables.Add(rng, "tblg")
                    t.TableStyle = TableStyles.Light14
                    t.ShowFilter = True
                End Using

                ' Columns from 4 onward are the CT account values, shown with two decimals.
                For c = 4 To wsg.Dimension.End.Column
                    wsg.Column(c).Style.Numberformat.Format = "#,##0.00"
                Next

                wsa.Cells.AutoFitColumns()
                wsg.Cells.AutoFitColumns()

                xls.Workbook.Properties.Title = "Conturi"
                xls.Workbook.Properties.Author = "IxveBex"

                ' A failure while saving or opening the file is reported through probleme instead
                ' of being thrown. Process.Start opens the saved file with its associated
                ' application.
                Try
                    xls.SaveAs(fi)
                    Process.Start(fi.FullName)
                Catch ex As Exception
                    probleme(ex.Message)
                End Try

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Columns are located by header text, so their order in the sheet does not matter. hdr maps
    ''' each known header to its column, with -1 meaning absent. Profiles are gathered in ld keyed
    ''' by CUI and are written to the database only after both sheets are parsed.
    ''' </summary>
    Private Sub bpreluare_Click(sender As Object, e As EventArgs) Handles bpreluare.Click

        Dim fd As FileDialog = New OpenFileDialog With {
            .CheckFileExists = True,
            .CheckPathExists = True,
            .Filter = ("Fișier Excel|*.xlsx"),
            .Title = "Preluare conturi",
            .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        }

        If fd.ShowDialog() = DialogResult.OK Then

            Dim lf As List(Of CompanyProfile) = New List(Of CompanyProfile)
            Dim ld As Dictionary(Of Int64, CompanyProfile)
            Dim hdr As Dictionary(Of String, Integer)
            Dim f As FileInfo

            Try

                ' Every header the export can write is seeded with -1. Sheet columns whose header
                ' is not a key here are ignored.
                ld = New Dictionary(Of Int64, CompanyProfile)
                hdr = New Dictionary(Of String, Integer)
                hdr.Add("CUI", -1)
                hdr.Add("Soft", -1)
                hdr.Add("Loc", -1)
                hdr.Add("Iesiri", -1)
                hdr.Add("ZcuNUI", -1)
                hdr.Add("AMEF", -1)
                hdr.Add("Selectat", -1)
                hdr.Add("Gestiune", -1)
                hdr.Add("Client", -1)
                hdr.Add("Activitate", -1)
                hdr.Add("CasaLei", -1)
                For Each cota In afis_cotas
                    hdr.Add(CStr("TVA_" & CStr(cota)), -1)
                Next
                For Each incas In afis_incas
                    hdr.Add(incas, -1)
                    hdr.Add(CStr("Casa" & incas), -1)
                Next

                f = New FileInfo(fd.FileName)
                Using xls As ExcelPackage = New ExcelPackage(f)

                    Dim ws As ExcelWorksheet = xls.Workbook.Worksheets.Item("amef")

                    If IsNothing(ws) Then
                        probleme("Registrul trebuie să conțină foaia ""amef""")
                        Return
                    End If

                    ' If a header name appears twice, the later column wins.
                    For c = 1 To ws.Dimension.End.Column
                        Dim col = CStr(ws.Cells(1, c).Value)
                        If Not col = "" AndAlso hdr.ContainsKey(col) Then hdr.Item(CStr(col)) = c
                    Next

                    ' Only CUI, Soft and AMEF are required, and the optional columns are skipped
                    ' wherever hdr holds -1. Returning here leaves the database untouched and also
                    ' skips load_start.
                    If hdr.Item("CUI") = -1 Or hdr.Item("Soft") = -1 Or hdr.Item("AMEF") = -1 Then
                        probleme("Foaia ""amef"" trebuie să conțină cel puțin coloanele CUI, Soft și AMEF")
                        Return
                    End If

                    ' A row is skipped when column 1 is empty, whatever column CUI is in. A
                    ' non-numeric CUI or AMEF makes Int64.Parse throw, which the outer Catch
                    ' reports. That aborts the whole import before the database is touched.
                    For r = 2 To ws.Dimension.End.Row
                        If Not IsNothing(ws.Cells(r, 1).Value) AndAlso Not CStr(ws.Cells(r, 1).Value.ToString()) = "" Then

                            Dim CUI As Int64 = Int64.Parse(CStr(ws.Cells(r, hdr.Item("CUI")).Value))
                            Dim amef As Int64 = Int64.Parse(CStr(ws.Cells(r, hdr.Item("AMEF")).Value))

                            ' SoftwareName comes from the first row seen for a CUI. Loc, Iesiri
                            ' and ZcuNUI are reassigned on every row, so the last row for that CUI
                            ' wins.
                            If Not ld.ContainsKey(CUI) Then
                                ld.Add(CUI, New CompanyProfile With {.Id = CUI, .SoftwareName = CStr(ws.Cells(r, hdr.Item("Soft")).Value)})
                            End If

                            If hdr.Item("Loc") > -1 Then ld.Item(CUI).Location = CStr(ws.Cells(r, hdr.Item("Loc")).Value)

                            ' The AMEF number becomes the string key of amefs, matching how the
                            ' export writes amef.Key.
                            If Not ld.Item(CUI).amefs.ContainsKey(CStr(amef)) Then
                                ld.Item(CUI).amefs.Add(CStr(amef), New oAmef)
                            End If

                            ' Only the exact text "0" gives False. Blank or any other value gives
                            ' True.
                            If hdr.Item("Iesiri") > -1 Then
                                Dim iesi = True
                                If CStr(ws.Cells(r, hdr.Item("Iesiri")).Value) = "0" Then iesi = False
                                ld.Item(CUI).IncludeOutgoing = iesi
                            End If

                            If hdr.Item("ZcuNUI") > -1 Then
                                Dim znui = True
                                If CStr(ws.Cells(r, hdr.Item("ZcuNUI")).Value) = "0" Then znui = False
                                ld.Item(CUI).ZWithNui = znui
                            End If

                            If hdr.Item("Selectat") > -1 Then
                                Dim sel As Boolean = True
                                If CStr(ws.Cells(r, hdr.Item("Selectat")).Value) = "0" Then sel = False
                                ld.Item(CUI).amefs.Item(CStr(amef)).IsSelected = sel
                            End If
                            If hdr.Item("Gestiune") > -1 Then ld.Item(CUI).amefs.Item(CStr(amef)).WarehouseCode = CStr(ws.Cells(r, hdr.Item("Gestiune")).Value)
                            If hdr.Item("Client") > -1 Then ld.Item(CUI).amefs.Item(CStr(amef)).client = CStr(ws.Cells(r, hdr.Item("Client")).Value)
                            If hdr.Item("Activitate") > -1 Then ld.Item(CUI).amefs.Item(CStr(amef)).Activity = CStr(ws.Cells(r, hdr.Item("Activitate")).Value)
                            If hdr.Item("CasaLei") > -1 Then ld.Item(CUI).amefs.Item(CStr(amef)).casalei = CStr(ws.Cells(r, hdr.Item("CasaLei")).Value)

                            ' Appending "" turns an empty cell (Nothing) into "". Only the first
                            ' non-empty value for a quota is kept if the same AMEF appears on
                            ' several rows.
                            For Each cota In afis_cotas
                                If hdr.Item(CStr("TVA_" & CStr(cota))) > -1 Then
                                    Dim val = ws.Cells(r, hdr.Item(CStr("TVA_" & CStr(cota)))).Value & ""
                                    If val <> "" AndAlso Not ld.Item(CUI).amefs.Item(CStr(amef)).Quotas.ContainsKey(CStr(cota)) Then
                                        ld.Item(CUI).amefs.Item(CStr(amef)).Quotas.Add(CStr(cota), CStr(val))
                                    End If
                                End If
                            Next

                            ' afis_incas(i - 1) maps to the key CStr(i), the same key the export
                            ' reads, so afis_incas needs at least nine entries. A shorter list
                            ' throws here and the outer Catch aborts the import.
                            For i = 1 To 9
                                If hdr.Item(afis_incas(i - 1)) > -1 Then
                                    Dim val = ws.Cells(r, hdr.Item(afis_incas(i - 1))).Value & ""
                                    If val <> "" AndAlso Not ld.Item(CUI).amefs.Item(CStr(amef)).PaymentAccounts.ContainsKey(CStr(i)) Then
                                        ld.Item(CUI).amefs.Item(CStr(amef)).PaymentAccounts.Add(CStr(i), CStr(val))
                                    End If
                                End If
                                If hdr.Item(CStr("Casa" & afis_incas(i - 1))) > -1 Then
                                    Dim val = ws.Cells(r, hdr.Item(CStr("Casa" & afis_incas(i - 1)))).Value & ""
                                    If val <> "" AndAlso Not ld.Item(CUI).amefs.Item(CStr(amef)).CashLines.ContainsKey(CStr(i)) Then
                                        ld.Item(CUI).amefs.Item(CStr(amef)).CashLines.Add(CStr(i), CStr(val))
                                    End If
                                End If
                            Next

                        End If
                    Next

                    ' hdr is reset with the headers of the gest sheet and found again by name, as
                    ' for the amef sheet.
                    hdr.Clear()

                    hdr.Add("CUI", -1)
                    hdr.Add("Luna", -1)
                    hdr.Add("Gestiune", -1)
                    For Each cont In afis_conts
                        hdr.Add(CStr("CT" & cont), -1)
                    Next
                    For Each incas In afis_incas
                        hdr.Add(incas, -1)
                    Next

                    ws = xls.Workbook.Worksheets.Item("gest")

                    If IsNothing(ws) Then
                        probleme("Registrul trebuie să conțină foaia ""gest""")
                        Return
                    End If

                    For c = 1 To ws.Dimension.End.Column
                        Dim col = CStr(ws.Cells(1, c).Value)
                        If Not col = "" AndAlso hdr.ContainsKey(col) Then hdr.Item(CStr(col)) = c
                    Next

                    ' Luna and Gestiune are required because together with CUI they locate the
                    ' target warehouse.
                    If hdr.Item("CUI") = -1 Or hdr.Item("Luna") = -1 Or hdr.Item("Gestiune") = -1 Then
                        probleme("Foaia ""gest"" trebuie să conțină cel puțin coloanele CUI, Luna și Gestiune")
                        Return
                    End If

                    For r = 2 To ws.Dimension.End.Row
                        If Not IsNothing(ws.Cells(r, 1).Value) AndAlso Not CStr(ws.Cells(r, 1).Value.ToString()) = "" Then

                            Dim CUI As Int64 = Int64.Parse(CStr(ws.Cells(r, hdr.Item("CUI")).Value))
                            ' Periods are turned back into the middle dot used in stored keys,
                            ' reversing the export.
                            Dim luna As String = (ws.Cells(r, hdr.Item("Luna")).Value & "").Replace(".", "·")
                            Dim gestiune As String = (ws.Cells(r, hdr.Item("Gestiune")).Value & "").Replace(".", "·")

                            ' Rows with an empty month or warehouse are dropped. Rows whose CUI
                            ' did not appear on the amef sheet are dropped too, since only
                            ' profiles created there are updated.
                            If Not luna = "" AndAlso Not gestiune = "" AndAlso ld.ContainsKey(CUI) Then

                                If Not ld.Item(CUI).lunas.ContainsKey(luna) Then
                                    ld.Item(CUI).lunas.Add(luna, New oLuna)
                                End If

                                If Not ld.Item(CUI).lunas.Item(luna).gests.ContainsKey(gestiune) Then
                                    ld.Item(CUI).lunas.Item(luna).gests.Add(gestiune, New oGest)
                                End If

                                For Each cont In afis_conts
                                    Dim vc = ws.Cells(r, hdr.Item(CStr("CT" & cont))).Value
                                    Dim val As Decimal = 0
                                    ' If parsing fails, val stays 0 and the value is dropped
                                    ' together with genuine zeros. For example, a cell holding
                                    ' text leaves no entry, and the account exports as an empty
                                    ' cell.
                                    Decimal.TryParse(CStr(vc), val)
                                    If Not val = 0 AndAlso Not ld.Item(CUI).lunas.Item(luna).gests.Item(gestiune).conts.ContainsKey(cont) Then
                                        ld.Item(CUI).lunas.Item(luna).gests.Item(gestiune).conts.Add(cont, val)
                                    End If
                                Next

                            End If

                        End If
                    Next

                    For Each o In ld
                        lf.Add(o.Value)
                    Next

                End Using

                ' The collection is emptied and refilled only after every row has been parsed
                ' without an exception.
                With Database.GetCollection(Of CompanyProfile)("fm")
                    .DeleteMany(Builders(Of CompanyProfile).Filter.Empty)
                    .InsertMany(lf)
                End With

            Catch ex As Exception
                probleme(ex.Message)
            End Try

            ' load_start runs after a successful import and after a caught error, but not after
            ' the early returns above.
            load_start()

        End If

    End Sub

    ''' <summary>
    ''' bexport_Click serves both buttons. The Delete button asks for confirmation and passes "DEL"
    ''' to the worker, while the Export button passes an empty string. sender.Name is resolved
    ''' late-bound.
    ''' </summary>
    Private Sub bexport_Click(sender As Object, e As EventArgs) Handles bexport.Click, bsterge.Click

        Dim cmd As String = ""
        If sender.Name = "bsterge" Then
            If MessageBox.Show("Șterge toate datele exportate pentru " & _currentFirm.firma & ", aferente lunii " & myLuna & " ?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Exit Sub
            Else
                cmd = "DEL"
            End If
        End If

        ' A new worker is created on every click, so handlers never pile up on a reused instance.
        _backgroundWorker = New BackgroundWorker

        ' The match is on the exact, case-sensitive name. "Winmentor" and "WME" share one handler,
        ' and an unknown name stops before the worker is started.
        Select Case _currentFirm.SoftwareName

            Case "Altele"
                AddHandler _backgroundWorker.DoWork, AddressOf export_altele_bw
            Case "Ciel"
                AddHandler _backgroundWorker.DoWork, AddressOf export_ciel_bw
            Case "Excel"
                AddHandler _backgroundWorker.DoWork, AddressOf export_excel_bw
            Case "Saga"
                AddHandler _backgroundWorker.DoWork, AddressOf export_saga_bw
            Case "Winmentor", "WME"
                AddHandler _backgroundWorker.DoWork, AddressOf export_winmentor_bw
            Case Else
                probleme("Program conta necunoscut: " & _currentFirm.SoftwareName)
                Exit Sub

        End Select

        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf export_ready
        AddHandler _backgroundWorker.ProgressChanged, AddressOf bw_ProgressChanged
        _backgroundWorker.WorkerReportsProgress = True
        ' cmd reaches the chosen DoWork handler as e.Argument.
        _backgroundWorker.RunWorkerAsync(cmd)

    End Sub

    ''' <summary>
    ''' UserState must be indexable. Element 0 is a ProgressBarStyle value and element 1 is the
    ''' status text. BackgroundWorker raises this event on the thread that started it, so the
    ''' controls can be set directly.
    ''' </summary>
    Public Sub bw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

        ProgressIndicator.Value = e.ProgressPercentage
        ProgressIndicator.Style = CType(e.UserState(0), ProgressBarStyle)
        StatusLabel2.Text = CStr(e.UserState(1))

    End Sub

    ''' <summary>
    ''' Anything other than an OleDbConnection is cast to OdbcConnection. With SequentialAccess the
    ''' caller must read columns in order, and the caller also closes the reader. The values in ps
    ''' go to the query's ? marks, in order.
    ''' </summary>
    Private Function DbQuery(q As String, c As Object, ParamArray ps() As Object) As Object

        ' The connection kind is tested by type name. For both kinds the reader comes from a
        ' command built by DbParams.
        If c.GetType().Name = "OleDbConnection" Then
            DbQuery = DbParams(New OleDb.OleDbCommand(q, CType(c, OleDb.OleDbConnection)), ps).ExecuteReader(CommandBehavior.SequentialAccess)
        Else
            'For Odbc replace "SELECT TOP" with "SELECT FIRST" in query
            q = q.Replace("SELECT TOP", "SELECT FIRST")
            DbQuery = DbParams(New OdbcCommand(q, CType(c, OdbcConnection)), ps).ExecuteReader(CommandBehavior.SequentialAccess)
        End If

    End Function

    ''' <summary>
    ''' Parameters are unnamed and added in the order given, which is how OLE DB and ODBC bind them
    ''' to successive ? markers. An empty ps adds none.
    ''' </summary>
    Private Function DbParams(cmd As Common.DbCommand, ps() As Object) As Common.DbCommand
        For Each p In ps
            Dim dp = cmd.CreateParameter()
            dp.Value = p
            cmd.Parameters.Add(dp)
        Next
        Return cmd
    End Function

End Class
