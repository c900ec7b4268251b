' Handles the events of a dialog where a grid lists entities keyed by a numeric id in column 0,
' with a check box in column 1, and the user picks rows, a period and an output format for a
' report built on the background worker bgw. Every change to the check boxes goes through
' recalcul, which rebuilds the shared sels list, syncs the header check box and turns the export
' buttons on or off, while tip decides which period captions, tooltip details and worker arguments
' apply. btnfok_Click starts bgw after setting the shared format field. vector_ProgressChanged and
' vector_ready show worker progress and results, re-enable the exports and enable Panel2 after a
' clean run. btnemail_Click uploads the produced files to GridFS on a second worker, bgwe, and
' hands them to Dialog22.
Imports IO = System.IO
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' CancelAsync only raises the worker's cancellation flag, so the form still closes without
    ''' waiting for the running job to stop.
    ''' </summary>
    Private Sub Dialog13_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not IsNothing(bgw) Then
            If bgw.IsBusy Then
                bgw.CancelAsync()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps a fixed 306 px margin on the right and 90 px at the bottom for the other controls, so
    ''' a 1000 px wide form gives a 694 px wide grid.
    ''' </summary>
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridView1.Width = Width - 306
        DataGridView1.Height = Height - 90
    End Sub
    ''' <summary>
    ''' Builds a type-to-search buffer from consecutive key presses, and Backspace removes its last
    ''' character.
    ''' </summary>
    Private Sub Dialog_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Back Then
            If searchs.Length > 0 Then
                searchs = searchs.Substring(0, searchs.Length - 1)
            End If
        Else
            ' The key name is lowercased and "numpad" is stripped, so NumPad5 adds "5", the same
            ' text a typed digit would match.
            searchs += New KeysConverter().ConvertToString(e.KeyCode).ToLower.Replace("numpad", "")
            For index = 0 To DataGridView1.Rows.Count - 1
                ' Searches from column 2, skipping the id column and the check box. A match is a
                ' prefix of any visible text.
                For col = 2 To DataGridView1.ColumnCount - 1
                    If DataGridView1.Rows(index).Cells(col).Value.ToString.ToLower.StartsWith(searchs) Then
                        DataGridView1.FirstDisplayedScrollingRowIndex = index
                        ' Pushing both loop variables past their ends makes the next Next
                        ' statements leave both loops, so only the first matching row is scrolled
                        ' into view.
                        col = DataGridView1.ColumnCount
                        index = DataGridView1.Rows.Count
                    End If
                Next
            Next
        End If
        ' Turning the timer off and on restarts its interval, so the countdown toward clearing the
        ' buffer begins again after every key.
        stim.Enabled = False
        stim.Enabled = True
        sskey.Visible = True
    End Sub
    ''' <summary>
    ''' Empties the search buffer, stops the timer and hides the sskey indicator.
    ''' </summary>
    Sub stick()
        searchs = ""
        stim.Enabled = False
        sskey.Visible = False
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        ' Ignored while a report is running, so the selection the worker uses cannot change under
        ' it.
        If bgw.IsBusy Then Exit Sub
        ' Unchecked and Indeterminate both go to Checked, so the first click from a partial
        ' selection selects all rows.
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If
        For index = 0 To DataGridView1.Rows.Count - 1
            ' sender is headcb, so each row takes the header state just set above.
            DataGridView1.Rows(index).Cells("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Only a left click on the check box column toggles the row. Clicks on other columns do
        ' nothing, and so does any click while bgw is busy.
        If e.Button = MouseButtons.Left AndAlso
            hti.Type = DataGridViewHitTestType.Cell AndAlso hti.ColumnIndex = 1 AndAlso Not bgw.IsBusy Then
            DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(hti.RowIndex).Cells("sel").Value
            ' A manual change no longer matches the saved filter, so the filter box is cleared.
            fltcf.Checked = False
            recalcul()
        End If
    End Sub
    ''' <summary>
    ''' Builds a tooltip for the hovered cell from its text plus details looked up by the row id.
    ''' </summary>
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim v As String = ""
        ' The (row, column) pair acts as a cell key, so the tooltip is rebuilt only when the
        ' pointer enters a different cell. Header cells have index -1, leave v empty and remove
        ' the tooltip.
        Dim hti As Point = New Point(e.RowIndex, e.ColumnIndex)
        If hti <> lastcell Then
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                v = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                If tip <> "COM" Then
                    ' Column 0 holds the id. Only rows with a positive id get the extra lines, and
                    ' column 2 also shows the id.
                    Dim cf As Long = Long.Parse(DataGridView1.Rows(e.RowIndex).Cells(0).Value)
                    If cf > 0 Then
                        If e.ColumnIndex = 2 Then
                            v += Environment.NewLine & "CUI " & cf
                        End If
                        ' A non-empty obs note is shown in place of the F4109 list of unused
                        ' items.
                        If cfs(cf).obs <> "" Then
                            v += Environment.NewLine + cfs(cf).obs
                        Else
                            If tip = "F4109" Then
                                ' fluna holds a year.month text. Appending ".01" parses it as the
                                ' first day of that month, and under "termen în" the reference
                                ' moves one month back, so a March choice queries February.
                                Dim lun As Date = Date.ParseExact(fluna.Text + ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
                                If fper.Text = "termen în" Then
                                    lun = lun.AddMonths(-1)
                                End If
                                Dim cui As New proces.amefsUsed(Form1.pr.db, cfs(cf), lun)
                                Dim aun = cui.getAmefsUnused
                                Dim aunr = cui.getAmefsDeclaredUnused
                                v += Environment.NewLine & aun.Count & " NUI-uri identificate ca fiind neutilizate:"
                                For Each nu In aun
                                    ' Each unused item is marked "deja declarat" when it is also
                                    ' in the declared list, otherwise "nedeclarat".
                                    v += Environment.NewLine & nu & " - " & If(aunr.Contains(nu), "deja declarat", "nedeclarat")
                                Next
                            End If
                        End If
                    End If
                End If
                v = Form1.dgvtext(v)
            End If
            If v = "" Then
                ToolTip1.RemoveAll()
            Else
                ' Keeps the long multi-line tip on screen for 15 seconds.
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, v)
            End If
            lastcell = hti
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Clearing every selection keeps rows from being highlighted, so the check boxes are the
        ' only visible choice.
        sender.ClearSelection()
    End Sub
    Private Sub fluna_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fluna.SelectedIndexChanged, fper.SelectedIndexChanged
        ' The alist flag gates chsels. A change of fper also reaches fper_SelectedIndexChanged
        ' through its own handler.
        If alist Then chsels()
    End Sub
    ''' <summary>
    ''' Only ticking the box acts. It checks exactly the rows whose id is among the documents of the
    ''' "cf" collection that match Form1.myFiltersCf, and unticking leaves the check boxes as they
    ''' are.
    ''' </summary>
    Private Sub fltcf_CheckedChanged(sender As Object, e As EventArgs) Handles fltcf.CheckedChanged
        If fltcf.Checked Then
            Dim ls As New List(Of Long)
            Dim cxc = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Form1.myFiltersCf).ToList
            For Each doc In cxc
                ls.Add(doc._id)
            Next
            For index = 0 To DataGridView1.Rows.Count - 1
                DataGridView1.Rows(index).Cells("sel").Value = ls.Contains(DataGridView1.Rows(index).Cells(0).Value)
            Next
            recalcul()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds sels from the checked rows and syncs the header box: all checked gives Checked,
    ''' none gives Unchecked, some gives Indeterminate. With no rows the header is left as it was.
    ''' </summary>
    Private Sub recalcul()
        sels.Clear()
        Dim tot As Integer = 0
        For index = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(index).Cells("sel").Value Then
                tot += 1
                sels.Add(DataGridView1.Rows(index).Cells(0).Value)
            End If
        Next
        If DataGridView1.Rows.Count > 0 Then
            If tot = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                headcb.CheckState = CheckState.Checked
            End If
            If tot = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                headcb.CheckState = CheckState.Unchecked
            End If
            If tot > 0 AndAlso tot < DataGridView1.Rows.Count Then
                headcb.CheckState = CheckState.Indeterminate
            End If
        End If
        btnPDF.Enabled = tot > 0
        btnXLSX.Enabled = tot > 0
        ' Any change in the selection disables Panel2 until vector_ready enables it again after a
        ' clean run.
        Panel2.Enabled = False
    End Sub
    Private Sub resp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles resp.SelectedIndexChanged
        For index = 0 To DataGridView1.Rows.Count - 1
            ' Comparisons bind tighter than Or, so a row is checked when its res cell equals the
            ' chosen text. An empty choice checks every row.
            DataGridView1.Rows(index).Cells("sel").Value = DataGridView1.Rows(index).Cells("res").Value = resp.Text Or resp.Text = ""
        Next
        fltcf.Checked = False
        recalcul()
    End Sub
    ''' <summary>
    ''' Collects header, name and width of the visible columns of a source grid, skipping column 0,
    ''' as the layout handed to the worker.
    ''' </summary>
    Private Function getdgvcols(ByVal dgv As DataGridView) As List(Of oCol)
        Dim ls As New List(Of oCol)
        For index = 1 To dgv.ColumnCount - 1
            If dgv.Columns(index).Visible Then
                ls.Add(New oCol With {.head = dgv.Columns(index).HeaderText, .name = dgv.Columns(index).Name, .width = dgv.Columns(index).Width})
                If dgv.Columns(index).Name = "fafact_sum" Then
                    ' A narrow "Mon" column is inserted right after "fafact_sum" in the layout.
                    ls.Add(New oCol With {.head = "Mon", .name = "fafact_mon", .width = 28})
                End If
            End If
        Next
        Return ls
    End Function
    Private Sub btnfok_Click(sender As Object, e As EventArgs) Handles btnPDF.Click, btnXLSX.Click, btnXML.Click
        ' Runs first so fdata's visibility and the sta caption match the current period before
        ' they are read below.
        fper_SelectedIndexChanged(fper, EventArgs.Empty)
        btnPDF.Enabled = False
        btnXLSX.Enabled = False
        btnXML.Enabled = False
        pgr.Visible = True
        ' The button's name picks the shared format value. Any button other than PDF or XLSX gives
        ' "xml".
        If sender.Name = "btnPDF" Then
            format = "pdf"
        Else
            If sender.Name = "btnXLSX" Then
                format = "xlsx"
            Else
                format = "xml"
            End If
        End If
        Dim luna As String = fluna.Text
        If fdata.Visible Then
            luna = fdata.Value.ToString("dd.MM.yyy")
        End If
        ' The argument array depends on tip. VSPV sends the checked cldf items, the grid exports
        ' send the column layout of their source grid, "S" sends the sta caption, and all others
        ' send the period and finex.
        Select Case tip
            Case "VSPV"
                Dim ctrs As New List(Of String)
                For index = 0 To cldf.CheckedItems.Count - 1
                    ctrs.Add(cldf.CheckedItems(index).ToString)
                Next
                cldf.Visible = False
                bgw.RunWorkerAsync(New Object() {Form1.pr, luna, fper.Text, ctrs})
            Case "DEC"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Form1.DataGridView1)})
            Case "SPV"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Form1.DataGridView2)})
            Case "ACS"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Form1.DataGridView6)})
            Case "EFA"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Form1.DataGridView4)})
            Case "ETR"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Form1.DataGridView5)})
            Case "ETS"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Dialog17.DataGridView1)})
            Case "EMS"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Dialog15.DataGridView1)})
            Case "LGS"
                bgw.RunWorkerAsync(New Object() {Form1.pr, getdgvcols(Dialog29.DataGridView1)})
            Case "S"
                bgw.RunWorkerAsync(New Object() {Form1.pr, luna, fper.Text, sta.Text})
            Case Else
                bgw.RunWorkerAsync(New Object() {Form1.pr, luna, fper.Text, finex.Checked})
        End Select
    End Sub
    ''' <summary>
    ''' A double click checks every item, or unchecks them all if all were already checked.
    ''' </summary>
    Private Sub cldf_dc(sender As Object, e As EventArgs) Handles cldf.DoubleClick
        Dim ck As Boolean = cldf.CheckedItems.Count = cldf.Items.Count
        For index = 0 To cldf.Items.Count - 1
            cldf.SetItemChecked(index, Not ck)
        Next
    End Sub
    ''' <summary>
    ''' Only tip "D" with "raportare la" swaps the month list for the date picker, and fluna is
    ''' shown only when it has items.
    ''' </summary>
    Private Sub fper_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fper.SelectedIndexChanged
        If tip = "D" AndAlso fper.Text = "raportare la" Then
            fdata.Visible = True
            fluna.Visible = False
        Else
            fdata.Visible = False
            If fluna.Items.Count > 0 Then
                fluna.Visible = True
            End If
        End If
        Select Case tip
            Case "V", "D100", "D112", "F4109"
                Select Case fper.Text
                    Case "raportare la"
                        sta.Text = "Luna de referință este cea înscrisă în declarații"
                    Case "termen în"
                        sta.Text = "Luna de referință este cea cu termenul limită"
                    Case Else
                End Select
            Case "D"
                Select Case fper.Text
                    Case "raportare la"
                        sta.Text = "Ziua de refeință până la care se cumulează sumele"
                    Case "termen în"
                        sta.Text = "Luna de referință este cea cu termenul limită"
                    Case Else
                End Select
            Case "S"
                Select Case fper.Text
                    Case "AMEF"
                        sta.Text = "Sume din A4200"
                    Case "≠AMEF"
                        sta.Text = "Toate sumele, mai puțin cele din A4200"
                    Case "CA/AIC"
                        sta.Text = "Cifra de afaceri și suma achiziții intracomunitare"
                    Case "Sponsor"
                        sta.Text = "Sponsorizări și burse acordate"
                    Case "Salariați"
                        sta.Text = "Numărul salariaților conform ultimei D112"
                    Case "Avantaje"
                        sta.Text = "Avantaje impozabile și neimpozabile salariați D112"
                    Case "CM"
                        sta.Text = "Numărul de concedii medicale D112"
                    Case "Val.Facturi"
                        sta.Text = "Suma tuturor documentelor din RO e-Factura"
                    Case "Nr.Facturi"
                        sta.Text = "Numărul tuturor documentelor din RO e-Factura"
                    Case ""
                        sta.Text = "Toate sumele declarate"
                    ' Other period texts take their caption from trez_obl. An unknown key leaves
                    ' sta unchanged, as the empty Case Else branches above do.
                    Case Else
                        If Form1.pr.trez_obl.ContainsKey(fper.Text) Then
                            sta.Text = Form1.pr.trez_obl.Item(fper.Text).des
                        End If
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Each click makes a new worker with its own handlers and passes it Form1.pr.
    ''' </summary>
    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click
        btnemail.Enabled = False
        pgr.Visible = True
        bgwe = New System.ComponentModel.BackgroundWorker
        AddHandler bgwe.DoWork, AddressOf emails_bw
        AddHandler bgwe.RunWorkerCompleted, AddressOf emails_ready
        AddHandler bgwe.ProgressChanged, AddressOf emails_ProgressChanged
        bgwe.WorkerReportsProgress = True
        bgwe.WorkerSupportsCancellation = True
        bgwe.RunWorkerAsync(Form1.pr)
    End Sub
    Sub emails_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    ''' <summary>
    ''' The bar runs in marquee mode while Dialog22 is open. Cancelling the dialog deletes the
    ''' uploaded files listed in dls.
    ''' </summary>
    Private Sub emails_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        pgr.Style = ProgressBarStyle.Marquee
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            Dim d22 As New Dialog22
            d22.cat = "Email rapoarte"
            d22.drs = drs
            If d22.ShowDialog = DialogResult.Cancel Then
                Dim bucket = New GridFS.GridFSBucket(Form1.pr.db)
                For Each i In dls
                    bucket.DeleteAsync(i)
                Next
            End If
        ElseIf e.Error IsNot Nothing Then
            ' A failed upload removes the files it already stored, as a cancelled dialog does.
            Form1.pr.probleme(e.Error.Message)
            Dim bucket = New GridFS.GridFSBucket(Form1.pr.db)
            For Each i In dls
                bucket.DeleteAsync(i)
            Next
        End If
        ' dls is emptied after every outcome, so the next run tracks only its own uploads.
        dls.Clear()
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True
        pgr.Visible = False
    End Sub
    ''' <summary>
    ''' Uploads whichever of the PDF and XLSX outputs exist, at the path rf followed by the
    ''' extension, into GridFS and builds one Dialog22 entry with them as attachments.
    ''' </summary>
    Private Sub emails_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        bgwe.ReportProgress(0)
        Dim pr As proces = e.Argument
        drs.Clear()
        Dim dr As New Dialog22.oDr
        Dim bucket = New GridFS.GridFSBucket(pr.db)
        ' One generated id prefixes both stored file names, while the attachment shows "Raport_"
        ' plus today's date.
        Dim lid = ObjectId.GenerateNewId.ToString
        Dim nan As String = "Raport" + "_" + Date.Now.ToString("yyyy-MM-dd")
        For Each ext In {"pdf", "xlsx"}
            If IO.File.Exists(rf + ext) Then
                Using sourceStream As New IO.FileStream(rf + ext, IO.FileMode.Open, IO.FileAccess.Read)
                    Dim _id As ObjectId = bucket.UploadFromStream(lid + "_raport" + "." + ext, sourceStream)
                    sourceStream.Close()
                    dr.ats.Add(New proces.oAtt With {._id = _id, .file = nan + "." + ext})
                    ' Each stored id is kept in dls so emails_ready can delete it when the email
                    ' is abandoned.
                    dls.Add(_id)
                End Using
            End If
        Next
        If tip <> "COM" Then
            ' A single selected row sets the recipient entity, several leave it unset, and COM
            ' uses the entry under id 0.
            If sels.Count = 1 Then
                dr.cf = cfs(sels(0))
            End If
        Else
            dr.cf = cfs(0)
        End If
        drs.Add(dr)
        bgwe.ReportProgress(100)
    End Sub
    Sub vector_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
        ' UserState is an array holding the progress bar style first and the status text second.
        pgr.Style = e.UserState(0)
        sta.Text = e.UserState(1)
    End Sub
    Private Sub vector_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            ' A non-empty result string is reported as a problem. Only an empty one enables
            ' Panel2.
            If e.Result <> "" Then
                Form1.pr.probleme(e.Result)
            Else
                Panel2.Enabled = True
            End If
        ElseIf e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
        End If
        For index = 0 To DataGridView1.Rows.Count - 1
            Dim cf As Long = Long.Parse(DataGridView1.Rows(index).Cells(0).Value)
            If cf > 0 Then
                ' Not, =, Or precedence makes this Tomato only for a checked row whose obs note is
                ' non-empty; other rows turn WhiteSmoke, and rows with id 0 or less keep their
                ' color.
                DataGridView1.Rows(index).DefaultCellStyle.BackColor = If(Not DataGridView1.Rows(index).Cells(1).Value Or cfs(cf).obs = "",
                        Color.WhiteSmoke, Color.Tomato)
            End If
        Next
        btnPDF.Enabled = True
        btnXLSX.Enabled = True
        btnXML.Enabled = True
        pgr.Visible = False
    End Sub
End Class
