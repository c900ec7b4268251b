' Lets the user pick stored documents and groups them into email jobs by recipient. On load the
' form reads the company of the starting document and lists that company's documents with a PDF as
' checkable grid rows; without a company record it takes every listed document with a PDF and
' starts grouping at once. recalcul turns the checked rows into sels, and the grouping job reads
' sels and sps on a BackgroundWorker. It builds Dialog22.oDr items in drs, which the completion
' handler passes to Dialog22 before the form closes.
Imports System.ComponentModel
Imports MongoDB.Bson
Imports MongoDB.Driver
Public Class Dialog12
    ''' <summary>
    ''' mySp is the starting document; myCf is looked up from it during Load, and whether it is
    ''' found selects the single-company or all-documents mode.
    ''' </summary>
    Public mySp As proces.oSp = Nothing, myCf As proces.oCf = Nothing
    Public sps As New Dictionary(Of String, proces.oSp)
    Public sels As New List(Of String)
    ''' <summary>
    ''' Holds the last (row, column) pair seen by CellMouseMove; (-1, -1) ensures the first move
    ''' over any cell counts as a change.
    ''' </summary>
    Dim lastcell As Object = New Point(-1, -1)
    ''' <summary>
    ''' ets groups documents by recipient key while the worker runs; drs receives only the groups
    ''' that end up with attachments.
    ''' </summary>
    Dim drs As New List(Of Dialog22.oDr), ets As New Dictionary(Of String, Dialog22.oDr)
    Private bgw As BackgroundWorker

    Private Sub Dialog12_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        sps.Clear()
        If Not IsNothing(mySp) Then
            ' The company collection's _id holds the cui, so the document's cui finds its company.
            Dim ftcfs = Builders(Of proces.oCf).Filter.Eq(Of Int64)("_id", mySp.cui)
            myCf = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(ftcfs).FirstOrDefault
        End If

        ' Uses the main form's current filter, sort and limit, so only documents visible in its
        ' list are offered.
        Dim l = Form1.pr.db.GetCollection(Of proces.oSp)("sp").Find(Form1.myFiltersSp).Sort(Form1.mySortSp).Limit(Form1.pr.myLimit).ToList
        If Not IsNothing(myCf) Then
            fnume.Text = myCf.firma
            Dim i As Integer = 0
            For Each ob In l
                ' Rows are inserted at index i, which rises with each match, so grid order follows
                ' the query's sort.
                If ob.cui = mySp.cui AndAlso ob.file_PDF <> Form1.pr.Object0 Then
                    sps.Add(ob._id.ToString, ob)
                    DataGridView1.Rows.Insert(i)
                    DataGridView1.Rows(i).Cells("id").Value = ob._id.ToString
                    ' Only the starting document is pre-checked; recalcul then sets sels and the
                    ' header box to match.
                    DataGridView1.Rows(i).Cells("sel").Value = (Not IsNothing(mySp) AndAlso mySp._id = ob._id)
                    DataGridView1.Rows(i).Cells("det").Value = ob.detalii
                    DataGridView1.Rows(i).Cells("data").Value = ob.data.ToString("yyyy-MM-dd")
                    i += 1
                End If
            Next
            recalcul()
        Else
            For Each ob In l
                If ob.file_PDF <> Form1.pr.Object0 Then
                    sps.Add(ob._id.ToString, ob)
                    sels.Add(ob._id.ToString)
                End If
            Next
            ' With no company record there is nothing to choose: the grid is hidden, every
            ' document counts as selected, and grouping starts right away.
            DataGridView1.Visible = False
            headcb.Visible = False
            fnume.Text = "Toate documentele vizibile în listă"
            Me.Width = 192
            btnemail_Click(btnemail, EventArgs.Empty)
        End If
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        DataGridView1.Width = Me.Width - 204
        DataGridView1.Height = Me.Height - 90
    End Sub

    ''' <summary>
    ''' Rebuilds sels from the grid each time, so it always matches the checked rows. Panel2 is
    ''' enabled only with at least one checked row.
    ''' </summary>
    Private Sub recalcul()
        If Not IsNothing(myCf) Then
            Dim i As Integer = 0
            sels.Clear()
            For j = 0 To DataGridView1.Rows.Count - 1
                If CBool(DataGridView1.Rows(j).Cells("sel").Value) Then
                    sels.Add(DataGridView1.Rows(j).Cells(0).Value)
                    i += 1
                    Dim ob As proces.oSp = sps.Item(DataGridView1.Rows(j).Cells(0).Value)
                End If
            Next
            fsum.Text = i & " fișiere"
            Panel2.Enabled = i > 0
            If DataGridView1.Rows.Count > 0 Then
                ' Header box states: all rows checked gives Checked, none gives Unchecked, any mix
                ' gives Indeterminate; e.g. 2 of 5 checked gives Indeterminate.
                If i = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
                If i = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
                If i > 0 AndAlso i < DataGridView1.Rows.Count Then
                    headcb.CheckState = CheckState.Indeterminate
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Only left clicks on column 1 toggle a row, and not while a grouping job is running, so
        ' sels cannot change under the worker.
        If e.Button = MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell AndAlso hti.ColumnIndex = 1 AndAlso (IsNothing(bgw) OrElse Not bgw.IsBusy) Then
            DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(hti.RowIndex).Cells("sel").Value
            recalcul()
        End If
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Clearing every selection keeps rows from being highlighted; checking is done only
        ' through the sel cell.
        DataGridView1.ClearSelection()
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If Not IsNothing(bgw) AndAlso bgw.IsBusy Then Exit Sub
        ' Indeterminate becomes Checked, so a mixed grid is first fully checked, then fully
        ' unchecked on the next click.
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

    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim txt As String = ""
        Dim pt As New Point(e.RowIndex, e.ColumnIndex)
        ' The tooltip is reset only when the pointer enters a new cell, not on each move inside
        ' one.
        If pt <> lastcell Then
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                Dim val As String = Convert.ToString(DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                ' Form1.dgvtext decides the tooltip text; an empty result removes tooltips.
                txt = Form1.dgvtext(val)
            End If
            If txt = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, txt)
            End If
            lastcell = pt
        End If
    End Sub

    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click
        btnemail.Enabled = False
        pgr.Visible = True
        bgw = New BackgroundWorker
        AddHandler bgw.DoWork, New DoWorkEventHandler(AddressOf emails_bw)
        AddHandler bgw.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf emails_ready)
        AddHandler bgw.ProgressChanged, New ProgressChangedEventHandler(AddressOf emails_ProgressChanged)
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        ' Form1.pr is passed as the worker argument, and emails_bw reads the database through it.
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    Public Sub emails_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    Private Sub emails_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        pgr.Style = ProgressBarStyle.Marquee
        ' An exception thrown inside emails_bw arrives here in e.Error and is reported through
        ' probleme; the form closes in every case.
        If e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
        ElseIf Not e.Cancelled Then
            Dim ft As New Dialog22
            ft.cat = "Email spv"
            ft.drs = drs
            ft.ShowDialog()
        End If
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True
        pgr.Visible = False
        Me.Close()
    End Sub
    Private Sub emails_bw(sender As Object, e As DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        Dim i As Integer = 0
        drs.Clear()
        ets.Clear()
        Dim typs As New Dictionary(Of String, List(Of String)) 'tipuri 
        Dim detss As New Dictionary(Of String, String) 'detalii
        Dim cf As IMongoCollection(Of proces.oCf) = pr.db.GetCollection(Of proces.oCf)("cf")
        Dim sp As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        Dim dcf As New Dictionary(Of Int64, proces.oCf)
        ' Documents are looked up here by cui, and all companies are loaded, active or not.
        For Each pcf In cf.Find(Builders(Of proces.oCf).Filter.Empty).ToList
            dcf.Add(pcf._id, pcf)
        Next
        For Each d In sps
            If sels.Contains(d.Key) Then
                Dim ob = d.Value
                Dim tip As String = ob.tip
                ' A company address set for this document type takes precedence over the company's
                ' general email.
                Dim email As String = If(dcf(ob.cui).emailfi.ContainsKey(tip), dcf(ob.cui).emailfi(tip), dcf(ob.cui).email)
                ' In single-company mode a document is kept even when no address is found; in the
                ' all-documents mode documents without an address are dropped.
                If email <> "" Or Not IsNothing(myCf) Then
                    ' Documents with the same cui and address share one key and so one message;
                    ' with etcumul = 1 the document id is appended, making one message per
                    ' document.
                    Dim ky As String = ob.cui & ":" & email
                    If pr.mySet.etcumul = 1 Then ky &= ":" & ob._id.ToString
                    If Not ets.ContainsKey(ky) Then ets.Add(ky, New Dialog22.oDr With {.cf = dcf(ob.cui), .dest = email})
                    If ob.file_PDF <> pr.Object0 Then ets(ky).ats.Add(New proces.oAtt() With {._id = ob.file_PDF, .file = pr.filepath_sp(ob, pr.mySet, "-") & ".pdf"})
                    If Not typs.ContainsKey(ky) Then typs.Add(ky, New List(Of String))
                    If Not detss.ContainsKey(ky) Then detss.Add(ky, "")
                    If Not typs(ky).Contains(ob.tip) Then typs(ky).Add(ob.tip)
                    ' Each document adds one list item; the items are wrapped in a ul element once
                    ' grouping ends.
                    detss(ky) &= "<li>" & ob.detalii & "</li>"
                    ets(ky).ids.Add(ob._id)
                End If
            End If
            i += 1
            ' Progress is a percentage of all sps entries, selected or not; e.g. 3 of 8 gives
            ' 37.5, which becomes 38 when passed as an Integer.
            bgw.ReportProgress(i / sps.Count * 100)
        Next
        For Each x In ets
            ' Groups without attachments are not passed on; the others get TIP (the distinct
            ' types, comma-separated) and DESCRIERE as template values.
            If x.Value.ats.Count > 0 Then
                x.Value.vars.Add("TIP", String.Join(", ", typs(x.Key)))
                x.Value.vars.Add("DESCRIERE", "<ul>" & detss(x.Key) & "</ul>")
                drs.Add(x.Value)
            End If
        Next
    End Sub

End Class
