' Lets the user choose declaration records that carry files and groups them into email drafts, one
' per company and address. On load, it runs the main form's current "de" query (same filter, sort
' and limit). If a company is resolved, only that company's records that have a file are listed,
' in a checkbox grid. Otherwise every listed record with a file is preselected and the grid is
' hidden. recalcul keeps sels, the file count and the header checkbox matched to the grid and the
' three file-type boxes. The email button runs emails_bw on a BackgroundWorker to fill drs, and
' emails_ready passes drs to Dialog22 and closes the form.
Imports MongoDB.Bson
Imports MongoDB.Driver
Public Class Dialog10
    Public myDe As proces.oDe = Nothing
    Public myCf As proces.oCf = Nothing
    ''' <summary>
    ''' des maps each loaded record's id string to the record and is what emails_bw walks; sels
    ''' holds the chosen id strings, filled by Load in list-wide mode and rebuilt by recalcul in
    ''' company mode.
    ''' </summary>
    Public des As New Dictionary(Of String, proces.oDe)
    Public sels As New List(Of String)
    ''' <summary>
    ''' drs receives the finished drafts for Dialog22; ets groups drafts by destination key while
    ''' emails_bw runs, and both are cleared at its start.
    ''' </summary>
    Dim drs As New List(Of Dialog22.oDr)
    Dim ets As New Dictionary(Of String, Dialog22.oDr)
    Dim bgw As System.ComponentModel.BackgroundWorker
    Private Sub Dialog10_Load(sender As Object, e As EventArgs) Handles Me.Load
        des.Clear()
        If Not IsNothing(myDe) Then
            Dim collCf = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
            ' If no company matches the cui, myCf stays Nothing and the list-wide branch below
            ' runs even though a record was given; a myCf set by the caller with no myDe still
            ' selects company mode.
            myCf = collCf.Find(Builders(Of proces.oCf).Filter.Eq("_id", myDe.cui)).FirstOrDefault()
        End If
        Dim allDes = Form1.pr.db.GetCollection(Of proces.oDe)("de").Find(Form1.myFiltersDe).Sort(Form1.mySortDe).Limit(Form1.pr.myLimit).ToList
        If Not IsNothing(myCf) Then
            fnume.Text = myCf.firma
            DataGridView1.Rows.Clear()
            Dim crt As Integer = 0
            For Each de As proces.oDe In allDes
                ' A record qualifies only if it belongs to the company and at least one of its
                ' three file fields differs from pr.Object0.
                If de.cui = myCf._id AndAlso (de.file_PDF <> Form1.pr.Object0 Or de.file_recip <> Form1.pr.Object0 Or de.file_vtva <> Form1.pr.Object0) Then
                    des.Add(de._id.ToString, de)
                    ' Rows are inserted at crt in increasing order, so the grid keeps the query's
                    ' sort; recalcul reads the id back through Cells(0) and the click handler
                    ' toggles column index 1, so the column order matters.
                    DataGridView1.Rows.Insert(crt)
                    DataGridView1.Rows(crt).Cells("id").Value = de._id.ToString
                    ' Only the record the dialog was opened for starts ticked.
                    DataGridView1.Rows(crt).Cells("sel").Value = (Not IsNothing(myDe)) AndAlso (myDe._id = de._id)
                    DataGridView1.Rows(crt).Cells("luna").Value = de.luna
                    Dim stip As String = de.tip
                    ' A rectified record shows its type with "R" appended, so type "X" displays as
                    ' "XR".
                    If de.rect Then stip &= "R"
                    DataGridView1.Rows(crt).Cells("tip").Value = stip
                    Dim sdata As String = ""
                    ' recip_data equal to Nothing, the default of its type, leaves the date cell
                    ' empty instead of formatting a default date.
                    If de.recip_data <> Nothing Then
                        sdata = de.recip_data.toRomanianTime.ToString("yyyy-MM-dd")
                    End If
                    DataGridView1.Rows(crt).Cells("data").Value = sdata
                    DataGridView1.Rows(crt).DefaultCellStyle.BackColor = Form1.tabelrowcolor(de.stare_tip, de.hide, False)
                    DataGridView1.Rows(crt).DefaultCellStyle.ForeColor = Form1.tabelrowfore(de.hide)
                    crt += 1
                End If
            Next
            recalcul()
        Else
            ' Without a company, nothing can be unticked, so every qualifying record goes straight
            ' into sels and the grid and header box are hidden.
            For Each de As proces.oDe In allDes
                If de.file_PDF <> Form1.pr.Object0 Or de.file_recip <> Form1.pr.Object0 Or de.file_vtva <> Form1.pr.Object0 Then
                    des.Add(de._id.ToString, de)
                    sels.Add(de._id.ToString)
                End If
            Next
            DataGridView1.Visible = False
            headcb.Visible = False
            fnume.Text = "Toate vizibile în listă"
            Me.Width = 192
        End If

    End Sub
    ''' <summary>
    ''' Counts the files that would be attached: for each ticked row, one per checked file type that
    ''' the record actually has. With two ticked rows, both with a declaration PDF and one with a
    ''' receipt, and fdecla and frecip checked, the sum is 3. It does nothing when no company is
    ''' set.
    ''' </summary>
    Private Sub recalcul()
        If Not IsNothing(myCf) Then
            Dim sum As Integer = 0
            Dim nrsel As Integer = 0
            ' sels is rebuilt from scratch on every call so it always mirrors the ticked cells.
            sels.Clear()
            For i = 0 To DataGridView1.Rows.Count - 1
                If DataGridView1.Rows(i).Cells("sel").Value Then
                    sels.Add(DataGridView1.Rows(i).Cells(0).Value)
                    nrsel += 1
                    Dim de As proces.oDe = des(DataGridView1.Rows(i).Cells(0).Value)
                    If fdecla.Checked AndAlso de.file_PDF <> Form1.pr.Object0 Then sum += 1
                    If frecip.Checked AndAlso de.file_recip <> Form1.pr.Object0 Then sum += 1
                    If fvtva.Checked AndAlso de.file_vtva <> Form1.pr.Object0 Then sum += 1
                End If
            Next
            fsum.Text = sum & " fișiere"
            btnemail.Enabled = (sum > 0)
            If DataGridView1.Rows.Count > 0 Then
                ' The header mirrors the rows: all ticked gives Checked, none gives Unchecked, and
                ' a mix gives Indeterminate, e.g. 2 of 5 ticked.
                If nrsel = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
                If nrsel = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
                If nrsel > 0 AndAlso nrsel < DataGridView1.Rows.Count Then
                    headcb.CheckState = CheckState.Indeterminate
                End If
            End If
        End If
    End Sub
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Clicks toggle only on a left click over a cell in column 1, and never while the worker
        ' runs, because emails_bw reads sels during that time.
        If e.Button = MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell AndAlso hti.ColumnIndex = 1 AndAlso (IsNothing(bgw) OrElse Not bgw.IsBusy) Then
            DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(hti.RowIndex).Cells("sel").Value
            recalcul()
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Clearing every selection keeps the row colours set in Load from being covered by the
        ' selection highlight.
        DataGridView1.ClearSelection()
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If Not IsNothing(bgw) AndAlso bgw.IsBusy Then Exit Sub
        ' The header state is flipped by hand, so an Indeterminate header becomes Checked and
        ' ticks every row.
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If
        For i = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(i).Cells("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub
    Private Sub fdecla_CheckedChanged(sender As Object, e As EventArgs) Handles fdecla.CheckedChanged, frecip.CheckedChanged, fvtva.CheckedChanged
        recalcul()
    End Sub
    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click
        ' The button stays disabled until emails_ready so a second worker cannot start over shared
        ' drs and ets.
        btnemail.Enabled = False
        pgr.Visible = True
        bgw = New System.ComponentModel.BackgroundWorker
        AddHandler bgw.DoWork, AddressOf emails_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf emails_ready
        AddHandler bgw.ProgressChanged, AddressOf emails_ProgressChanged
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    Sub emails_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    Private Sub emails_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The bar shows a marquee while Dialog22 is open modally, then returns to continuous
        ' before hiding.
        pgr.Style = ProgressBarStyle.Marquee
        ' Success shows the drafts, an error is reported through probleme, and a cancelled run
        ' shows nothing; the form closes in every case.
        If Not e.Cancelled AndAlso IsNothing(e.Error) Then
            Dim myd As New Dialog22
            myd.cat = "Email declarații"
            myd.drs = drs
            myd.ShowDialog()
        ElseIf Not IsNothing(e.Error) Then
            Form1.pr.probleme(e.Error.Message)
        End If
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True
        pgr.Visible = False
        Me.Close()
    End Sub
    Private Sub emails_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        Dim crt As Integer = 0
        drs.Clear()
        ets.Clear()
        Dim decstips As New Dictionary(Of String, List(Of String))
        Dim decluns As New Dictionary(Of String, List(Of String))
        Dim collCf = pr.db.GetCollection(Of proces.oCf)("cf")
        Dim collDe = pr.db.GetCollection(Of proces.oDe)("de")
        Dim vcfs As New Dictionary(Of Long, proces.oCf)
        ' Lookups below are indexed by cui, and all companies are loaded, active or not.
        Dim cfs = collCf.Find(Builders(Of proces.oCf).Filter.Empty).ToList
        ' Companies are indexed by _id so each record's cui can be resolved without further
        ' queries.
        For Each cfu As proces.oCf In cfs
            vcfs.Add(cfu._id, cfu)
        Next
        For Each de As KeyValuePair(Of String, proces.oDe) In des
            If sels.Contains(de.Key) Then
                Dim myde As proces.oDe = de.Value
                Dim myot As String = "DECLARATIE"
                ' The declaration address is the company's emailfi entry for "DECLARATIE" when
                ' present, else its general email; a cui with no loaded company makes the lookup
                ' throw, ending the run with e.Error set.
                Dim destin As String = If(vcfs(myde.cui).emailfi.ContainsKey(myot), vcfs(myde.cui).emailfi(myot), vcfs(myde.cui).email)
                ' In list-wide mode an empty or Nothing address skips the record; with a company
                ' set, a draft is built even with no address.
                If destin <> "" Or Not IsNothing(myCf) Then
                    ' Cui 123 with address "a@b" gives key "123:a@b", so one company's records to
                    ' one address share a draft; with etcumul = 1 the record id is appended,
                    ' giving each record its own draft.
                    Dim destinO As String = myde.cui & ":" & destin
                    If pr.mySet.etcumul = 1 Then destinO &= ":" & myde._id.ToString
                    ' A draft is created once per key, and later records with the same key only
                    ' add attachments, ids, types and months to it.
                    If Not ets.ContainsKey(destinO) Then ets.Add(destinO, New Dialog22.oDr With {.cf = vcfs(myde.cui), .dest = destin})
                    If fdecla.Checked AndAlso myde.file_PDF <> pr.Object0 Then
                        ets(destinO).ats.Add(New proces.oAtt With {._id = myde.file_PDF, .file = pr.filepath_de(myde, pr.mySet, "-") & ".pdf"})
                    End If
                    If fvtva.Checked AndAlso myde.file_vtva <> pr.Object0 Then
                        ets(destinO).ats.Add(New proces.oAtt With {._id = myde.file_vtva, .file = pr.filepath_de(myde, pr.mySet, "-") & "_Verificare.pdf"})
                    End If
                    If Not decstips.ContainsKey(destinO) Then decstips.Add(destinO, New List(Of String))
                    If Not decluns.ContainsKey(destinO) Then decluns.Add(destinO, New List(Of String))
                    ' Types and months are kept unique per key in first-seen order, feeding the
                    ' TIP, LUNA and DESCRIERE values below.
                    If Not decstips(destinO).Contains(myde.tip) Then decstips(destinO).Add(myde.tip)
                    If Not decluns(destinO).Contains(myde.luna) Then decluns(destinO).Add(myde.luna)
                    ets(destinO).ids.Add(myde._id)
                End If
                ' Receipts resolve their address from the "RECIPISA" entry, so they join the
                ' declaration's draft when the address matches, or form a separate one.
                myot = "RECIPISA"
                destin = If(vcfs(myde.cui).emailfi.ContainsKey(myot), vcfs(myde.cui).emailfi(myot), vcfs(myde.cui).email)
                If destin <> "" Or Not IsNothing(myCf) Then
                    Dim destinO As String = myde.cui & ":" & destin
                    If pr.mySet.etcumul = 1 Then destinO &= ":" & myde._id.ToString
                    If Not ets.ContainsKey(destinO) Then ets.Add(destinO, New Dialog22.oDr With {.cf = vcfs(myde.cui), .dest = destin})
                    If frecip.Checked AndAlso myde.file_recip <> pr.Object0 Then
                        ets(destinO).ats.Add(New proces.oAtt With {._id = myde.file_recip, .file = pr.filepath_rc(myde, pr.mySet, "-") & ".pdf"})
                    End If
                    If Not decstips.ContainsKey(destinO) Then decstips.Add(destinO, New List(Of String))
                    If Not decluns.ContainsKey(destinO) Then decluns.Add(destinO, New List(Of String))
                    If Not decstips(destinO).Contains(myde.tip) Then decstips(destinO).Add(myde.tip)
                    If Not decluns(destinO).Contains(myde.luna) Then decluns(destinO).Add(myde.luna)
                    ets(destinO).ids.Add(myde._id)
                End If
            End If
            crt += 1
            ' Progress divides by all of des, not only selected records: 3 of 4 gives CInt(75.0) =
            ' 75.
            bgw.ReportProgress(CInt(crt / des.Count * 100))
        Next
        For Each et As KeyValuePair(Of String, Dialog22.oDr) In ets
            ' Drafts that ended with no attachment, such as a receipt-only record while frecip is
            ' unchecked, are dropped.
            If et.Value.ats.Count > 0 Then
                et.Value.vars.Add("TIP", String.Join(", ", decstips(et.Key)))
                et.Value.vars.Add("LUNA", String.Join(", ", decluns(et.Key)))
                Dim buc As String = ""
                For Each dec As String In decstips(et.Key)
                    ' Each type becomes one HTML list item with its description from pr.decl_cdb,
                    ' or an empty description when the type is not a key there.
                    buc &= "<li>" & dec & " - " & If(pr.decl_cdb.ContainsKey(dec), pr.decl_cdb(dec), "") & ";</li>" & Environment.NewLine

                Next
                et.Value.vars.Add("DESCRIERE", "<ul>" & Environment.NewLine & buc & "</ul>")
                drs.Add(et.Value)
            End If
        Next
    End Sub
End Class
