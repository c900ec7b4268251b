' Builds email drafts that carry transport documents. The load handler reads transports from the
' "tr" collection using the main form's filter, sort and limit. When a transport is given, its
' client record is loaded and that client's transports fill a checkbox grid, kept in step with the
' sels list by recalcul. Otherwise every listed transport that has an XML file is selected and
' drafting starts at once. A BackgroundWorker groups the selected transports into drafts, attaches
' the XML and a generated PDF stored in GridFS, then hands the drafts to Dialog22; if that dialog
' is cancelled the uploaded PDFs are deleted.
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson
Public Class Dialog21
    Public myTr As proces.oTr = Nothing
    Public myCf As proces.oCf = Nothing
    Public trs As New Dictionary(Of String, proces.oTr)
    Public sels As New List(Of String)
    ''' <summary>
    ''' Starts at (-1,-1) so the first mouse move always counts as a new cell; it holds (row,
    ''' column).
    ''' </summary>
    Private lastcell = New Point(-1, -1)
    ''' <summary>
    ''' Drafts that have at least one attachment, filled by the worker and passed to Dialog22.
    ''' </summary>
    Private drs As New List(Of Dialog22.oDr)
    ''' <summary>
    ''' Drafts under construction, keyed by client, destination and, optionally, transport id.
    ''' </summary>
    Private ets As New Dictionary(Of String, Dialog22.oDr)
    ''' <summary>
    ''' GridFS ids of the PDFs uploaded for this run, removed again if the email dialog is
    ''' cancelled.
    ''' </summary>
    Private dls As New List(Of ObjectId)
    Private bgw As System.ComponentModel.BackgroundWorker
    Private Sub Dialog21_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        trs.Clear()
        If Not IsNothing(myTr) Then
            Dim cfsc = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
            ' The client is looked up by the transport's cui; if none is found myCf stays Nothing
            ' and the dialog takes the all-documents path below.
            myCf = cfsc.Find(Builders(Of proces.oCf).Filter.Eq("_id", myTr.cui)).FirstOrDefault

        End If
        Dim r = Form1.pr.db.GetCollection(Of proces.oTr)("tr").Find(Form1.myFiltersTr).Sort(Form1.mySortTr).Limit(Form1.pr.myLimit).ToList
        If Not IsNothing(myCf) Then
            fnume.Text = myCf.firma
            Dim j As Integer = 0
            For Each it As proces.oTr In r
                If it.cui = myTr.cui And it.file_XML <> Form1.pr.Object0 Then
                    trs.Add(it._id.ToString, it)
                    ' Each row is inserted at index j, so rows keep the query's order.
                    DataGridView1.Rows.Insert(j)
                    DataGridView1.Rows(j).Cells("id").Value = it._id.ToString
                    ' Only the row of the opened transport starts checked.
                    DataGridView1.Rows(j).Cells("sel").Value = Not IsNothing(myTr) AndAlso myTr._id = it._id
                    DataGridView1.Rows(j).Cells("firma").Value = it.firma
                    DataGridView1.Rows(j).Cells("firma_p").Value = it.firma_p
                    DataGridView1.Rows(j).Cells("data").Value = it.recip_data.toRomanianTime.ToString("yyyy-MM-dd")
                    DataGridView1.Rows(j).DefaultCellStyle.BackColor = Form1.tabelrowcolor(it.stare_tip, it.hide, it.nou)
                    DataGridView1.Rows(j).DefaultCellStyle.ForeColor = Form1.tabelrowfore(it.hide)
                    j += 1
                End If

            Next
            ' Builds sels from the initial checks and sets the header checkbox and file count.
            recalcul()
        Else
            For Each it As proces.oTr In r
                If it.file_XML <> Form1.pr.Object0 Then
                    trs.Add(it._id.ToString, it)
                    sels.Add(it._id.ToString)
                End If
            Next
            DataGridView1.Visible = False
            headcb.Visible = False
            fnume.Text = "Toate documentele vizibile în listă"
            Me.Width = 192
            ' With no grid to choose from, drafting starts directly by calling the button handler.
            btnemail_Click(btnemail, EventArgs.Empty)

        End If
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridView1.Width = Me.Width - 204
        DataGridView1.Height = Me.Height - 90
    End Sub
    ''' <summary>
    ''' Rebuilds sels from the checked rows, then sets the header box: Checked when all rows are
    ''' checked, Unchecked when none are, Indeterminate otherwise (for example 2 of 3 rows checked).
    ''' </summary>
    Private Sub recalcul()
        If Not IsNothing(myCf) Then
            Dim tc As Integer = 0
            Dim ts As Integer = 0
            sels.Clear()
            For i As Integer = 0 To DataGridView1.Rows.Count - 1
                If DataGridView1.Rows(i).Cells("sel").Value Then
                    ' The first column is read as the id key into trs, so the id column has to
                    ' stay first.
                    sels.Add(DataGridView1.Rows(i).Cells(0).Value)
                    ts += 1
                    If trs.Item(DataGridView1.Rows(i).Cells(0).Value).file_XML <> Form1.pr.Object0 Then
                        tc += 1
                    End If
                End If
            Next
            fsum.Text = tc & " fișiere"
            ' The send panel is enabled only when at least one checked row has an XML file.
            Panel2.Enabled = tc > 0
            If DataGridView1.Rows.Count > 0 Then
                If ts = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
                If ts = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
                If ts > 0 AndAlso ts < DataGridView1.Rows.Count Then
                    headcb.CheckState = CheckState.Indeterminate
                End If
            End If
        End If
    End Sub
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim ht1 = DataGridView1.HitTest(e.X, e.Y)
        ' Only left clicks on column 1 toggle a row, and not while the worker runs, so sels cannot
        ' change during drafting.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso ht1.Type = DataGridViewHitTestType.Cell AndAlso ht1.ColumnIndex = 1 AndAlso (IsNothing(bgw) OrElse Not bgw.IsBusy) Then
            DataGridView1.Rows(ht1.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(ht1.RowIndex).Cells("sel").Value
            recalcul()
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Keeps the grid free of a selected-row highlight so only the row colours show.
        DataGridView1.ClearSelection()
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If Not IsNothing(bgw) AndAlso bgw.IsBusy Then Exit Sub
        ' An Indeterminate header becomes Checked; the new state is then copied to every row.
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(i).Cells("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim text As String = ""
        Dim ht As New Point(e.RowIndex, e.ColumnIndex)
        ' The tooltip is recomputed only when the pointer enters a different cell.
        If ht <> lastcell Then
            ' Header cells (row -1) leave the text empty, which removes the tooltips.
            If e.RowIndex >= 0 Then
                Dim [in] As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                text = Form1.dgvtext([in])
            End If
            If text = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, text)
            End If
            lastcell = ht
        End If
    End Sub
    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click
        btnemail.Enabled = False
        pgr.Visible = True


        ' A new worker is made on each click; the button stays disabled until emails_ready
        ' re-enables it.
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
    ''' <summary>
    ''' Runs on the UI thread after the worker ends; the form is closed whatever the outcome.
    ''' </summary>
    Private Sub emails_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        pgr.Style = ProgressBarStyle.Marquee
        If Not e.Cancelled AndAlso IsNothing(e.Error) Then
            Dim myE As New Dialog22
            myE.cat = "Email transporturi"
            myE.drs = drs
            ' Cancelling the email dialog deletes every PDF this run uploaded to GridFS.
            If myE.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Dim bucketC As New GridFSBucket(Form1.pr.db)
                For Each it As ObjectId In dls
                    bucketC.DeleteAsync(it)
                Next
            End If
        ElseIf Not IsNothing(e.Error) Then
            ' A worker exception, such as a cui missing from the client table, arrives here and is
            ' reported.
            Form1.pr.probleme(e.Error.Message)
        End If
        dls.Clear()
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True
        pgr.Visible = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs on the worker thread and reads trs and sels that the UI filled before it started.
    ''' </summary>
    Private Sub emails_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim myP As proces = e.Argument
        Dim j As Integer = 0
        drs.Clear()
        ets.Clear()

        Dim dctf As New Dictionary(Of String, List(Of String))
        Dim dctt As New Dictionary(Of String, List(Of String))

        Dim cfsc = myP.db.GetCollection(Of proces.oCf)("cf")
        Dim fasc = myP.db.GetCollection(Of proces.oFa)("fa")
        Dim bucketC As New GridFSBucket(myP.db)

        ' All client records are indexed by _id, so each transport's client is a dictionary
        ' lookup.
        Dim cfs As New Dictionary(Of Long, proces.oCf)
        Dim myQrs = cfsc.Find(Builders(Of proces.oCf).Filter.Empty).ToList
        For Each itm In myQrs
            cfs.Add(itm._id, itm)
        Next

        For Each it As KeyValuePair(Of String, proces.oTr) In trs
            If sels.Contains(it.Key) Then
                Dim itv = it.Value
                Dim cat As String = "TRANSPORTURI"
                ' All clients are loaded above, active or not. The per-category address under
                ' "TRANSPORTURI" wins over the client's general email.
                Dim dst As String = If(cfs(itv.cui).emailfi.ContainsKey(cat), cfs(itv.cui).emailfi(cat), cfs(itv.cui).email)
                ' An empty destination is still kept when the dialog was opened for one client.
                If dst <> "" Or Not IsNothing(myCf) Then
                    ' Transports sharing client and destination join one draft, for example key
                    ' "cui:dst"; with etcumul = 1 the id is appended so each transport gets its
                    ' own draft.
                    Dim key = itv.cui & ":" & dst
                    If myP.mySet.etcumul = 1 Then
                        key &= ":" & itv._id.ToString
                    End If
                    If Not ets.ContainsKey(key) Then
                        ets.Add(key, New Dialog22.oDr With {.cf = cfs(itv.cui), .dest = dst})
                    End If
                    ' The attachment name comes from filepath_tr with ".xml"; the PDF name
                    ' replaces the last three characters with "pdf".
                    Dim att = myP.filepath_tr(itv, myP.mySet, "-") & ".xml"
                    If itv.file_XML <> myP.Object0 Then
                        ets(key).ats.Add(New proces.oAtt With {._id = itv.file_XML, .file = att})
                        att = att.Substring(0, att.Length - 3) & "pdf"
                        Dim bPDF = New exml(itv.file_XML, myP.db)
                        bPDF.myTr = itv
                        bPDF.buildTransportPDF("")
                        ' The PDF is named after the draft's _id, and its id goes to dls so it can
                        ' be removed on cancel.
                        Dim objectIdC As ObjectId = bucketC.UploadFromStream(ets(key)._id.ToString & "_transport.pdf", bPDF.ms)
                        bPDF.ms.Close()
                        ets(key).ats.Add(New proces.oAtt With {._id = objectIdC, .file = att})
                        dls.Add(objectIdC)
                    End If

                    ' Distinct partner and carrier names are collected per draft for the PARTENER
                    ' and TRANSPORTATOR variables.
                    If Not dctf.ContainsKey(key) Then
                        dctf.Add(key, New List(Of String))
                    End If
                    If Not dctt.ContainsKey(key) Then
                        dctt.Add(key, New List(Of String))
                    End If
                    If Not dctf(key).Contains(itv.firma_p) Then
                        dctf(key).Add(itv.firma_p)
                    End If
                    If Not dctt(key).Contains(itv.firma_t) Then
                        dctt(key).Add(itv.firma_t)
                    End If


                    ets(key).ids.Add(itv._id)
                End If
            End If

            j += 1
            ' Progress counts every transport, selected or not: 3 of 4 gives 75.
            bgw.ReportProgress(j / trs.Count * 100)
        Next
        For Each it As KeyValuePair(Of String, Dialog22.oDr) In ets
            ' Drafts left without attachments are dropped.
            If it.Value.ats.Count > 0 Then
                it.Value.vars.Add("PARTENER", String.Join(", ", dctf(it.Key)))
                it.Value.vars.Add("TRANSPORTATOR", String.Join(", ", dctt(it.Key)))
                drs.Add(it.Value)
            End If
        Next

    End Sub


End Class
