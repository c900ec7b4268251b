' A Windows Forms dialog that summarises, per company, the invoices in the "fa" collection that
' have stare_tip 20, for one chosen month, and emails each selected company its summary. Load
' fills cfs, the month list and the filters, then recalcul_de queries and groups the invoices into
' fas and fills the grid. recalcul turns the grid's check boxes into sels. The send button starts
' a BackgroundWorker that reads fas, sels, cfs, vstart, vstop and data to build HTML drafts in
' drs, uploading any generated PDFs to GridFS. emails_ready hands drs to Dialog22 for sending,
' deletes the uploaded PDFs (listed in dls) if that dialog is cancelled, and then closes the form.
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS
Imports System.IO
Imports System.ComponentModel

Public Class Dialog30
    ''' <summary>
    ''' Companies from the "cf" collection, keyed by _id; invoice cui values are looked up here, so
    ''' invoices of companies not loaded are dropped.
    ''' </summary>
    Dim cfs As New Dictionary(Of String, proces.oCf)
    ''' <summary>
    ''' cui values of the checked rows, rebuilt by recalcul; the worker emails only the groups
    ''' listed here.
    ''' </summary>
    Dim sels As New List(Of Int64)
    ''' <summary>
    ''' Invoices grouped by cui, each list kept in the query's sort order; groups appear in the
    ''' order their cui first appears in the results.
    ''' </summary>
    Dim fas As New Dictionary(Of Int64, List(Of proces.oFa))
    ''' <summary>
    ''' Starts at (-1,-1) so that the first mouse move always builds a tooltip.
    ''' </summary>
    Dim lastcell As New Point(-1, -1)
    Dim drs As New List(Of Dialog22.oDr)
    ''' <summary>
    ''' GridFS ids of PDFs uploaded while building drafts, kept so they can be deleted if the
    ''' preview is cancelled.
    ''' </summary>
    Dim dls As New List(Of ObjectId)
    Dim bgw As New BackgroundWorker
    ''' <summary>
    ''' Romanian number format, so 1234.5 shows as 1.234,50.
    ''' </summary>
    Dim cult = Globalization.CultureInfo.CreateSpecificCulture("ro-RO")
    ''' <summary>
    ''' Set by recalcul_de and read later by the worker for the totals caption; loaded keeps
    ''' recalcul_de idle until Load has set every filter.
    ''' </summary>
    Dim vstart As Date = Nothing, vstop As Date = Nothing, data As String = "", loaded = False
    ''' <summary>
    ''' Type-ahead buffer for the grid, cleared by stim after 3 seconds without keys.
    ''' </summary>
    Private searchs As String = ""
    Private stim As New Windows.Forms.Timer
    Private Sub Dialog30_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DataGridView1.Rows.Clear()
        cfs.Clear()
        ' Company list uses the main form's filter and sort, so the dialog shows the same
        ' companies.
        Dim mycfs = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Form1.myFiltersCf).Sort(Form1.mySortCf).ToList
        For Each mycf In mycfs
            cfs.Add(mycf._id, mycf)
        Next
        fluna.Items.Clear()
        ' Months run from January of next year back to January 2022, newest first; in 2025 this
        ' gives 2026.01 down to 2022.01, 49 entries.
        Dim i As Date = New Date(Date.Today.Year + 1, 1, 1)
        Dim istop As Date = New Date(2022, 1, 1)
        Do While i >= istop
            fluna.Items.Add(i.ToString("yyyy.MM"))
            i = i.AddMonths(-1)
        Loop
        fluna.Visible = True
        fluna.Text = Date.Today.ToString("yyyy.MM")
        ' Index 1 selects recip_data as the date field; change events fired here return early
        ' because loaded is still False.
        fdata.SelectedIndex = 1
        ' loaded must be set before this call, or recalcul_de would exit and the grid would stay
        ' empty.
        loaded = True
        recalcul_de()
        ' Each tick clears the type-ahead buffer; the timer is restarted on every key.
        AddHandler stim.Tick, AddressOf stick
        stim.Enabled = True
        stim.Interval = 3000
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridView1.Width = Me.Width - 206
        DataGridView1.Height = Me.Height - 90
    End Sub
    ''' <summary>
    ''' Type-ahead search: each key is added as its KeysConverter name, lower-cased with "numpad"
    ''' removed, so NumPad5 adds "5" and A adds "a".
    ''' </summary>
    Private Sub Dialog_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Back Then
            If searchs.Length > 0 Then
                searchs = searchs.Substring(0, searchs.Length - 1)
            End If
        Else
            searchs += New System.Windows.Forms.KeysConverter().ConvertToString(e.KeyCode).ToLower.Replace("numpad", "")
            For row = 0 To DataGridView1.Rows.Count - 1
                ' Scanning starts at column 2, so the cui and check-box columns are never matched.
                For col = 2 To DataGridView1.ColumnCount - 1
                    If DataGridView1.Columns(col).Visible AndAlso DataGridView1.Rows(row).Cells(col).Value.ToString.ToLower.StartsWith(searchs) = True Then
                        DataGridView1.FirstDisplayedScrollingRowIndex = row
                        ' Pushing both loop variables past their bounds ends both loops at the
                        ' first match.
                        col = DataGridView1.ColumnCount
                        row = DataGridView1.Rows.Count
                    End If
                Next
            Next
        End If
        ' Disabling and re-enabling restarts the 3-second countdown after each key.
        stim.Enabled = False
        stim.Enabled = True
        sskey.Visible = True
    End Sub
    Sub stick()
        searchs = ""
        stim.Enabled = False
        sskey.Visible = False
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        ' Ignored while a send is running so sels cannot change under the worker.
        If bgw.IsBusy Then Exit Sub
        ' An Indeterminate header goes to Checked; recalcul then unchecks rows without email, so
        ' the header may end Indeterminate again.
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
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso Not bgw.IsBusy Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                ' Only left clicks on the check-box column toggle a row; header clicks are not of
                ' type Cell and are skipped.
                If hti.ColumnIndex = 1 Then
                    DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not (DataGridView1.Rows(hti.RowIndex).Cells("sel").Value)
                    recalcul()
                End If
            End If
        End If
    End Sub
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim txt As String = ""
        Dim thisCell As New Point(e.RowIndex, e.ColumnIndex)
        ' The tooltip is rebuilt only when the pointer enters a different cell; header rows (index
        ' -1) give empty text and clear it.
        If thisCell <> lastcell Then
            If e.RowIndex >= 0 Then
                Dim basetext As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString()
                ' The company-name column also shows cui, whether an email exists, and the P and T
                ' counts.
                If e.ColumnIndex = 2 Then
                    basetext &= Environment.NewLine & "CUI: " & vbTab & DataGridView1.Rows(e.RowIndex).Cells(0).Value.ToString() & Environment.NewLine & "Email: " & vbTab & If(CBool(DataGridView1.Rows(e.RowIndex).Cells("email").Value), "Da", "Nu") & Environment.NewLine & "Primite: " & vbTab & DataGridView1.Rows(e.RowIndex).Cells("countP").Value & " facturi" & Environment.NewLine & "Trimise: " & vbTab & DataGridView1.Rows(e.RowIndex).Cells("countT").Value & " facturi"
                End If
                txt = Form1.dgvtext(basetext)
            End If
            If txt = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, txt)
            End If
            lastcell = thisCell
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Highlighting is cleared at once; rows are chosen only through the check-box column.
        sender.ClearSelection()
    End Sub
    Private Sub ftip_CheckedChanged(sender As Object, e As EventArgs) Handles ftipP.CheckedChanged, ftipT.CheckedChanged
        ' At least one type stays checked: unchecking the last one re-checks the other, and that
        ' change re-enters here and reloads.
        If ftipP.Checked = False And ftipT.Checked = False Then
            Select Case sender.Name
                Case "ftipP"
                    ftipT.Checked = True
                Case "ftipT"
                    ftipP.Checked = True
            End Select
        Else
            recalcul_de()
        End If
    End Sub
    Private Sub fluna_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fdata.SelectedIndexChanged, fluna.SelectedIndexChanged
        recalcul_de()
    End Sub
    Private Sub recalcul_de()
        If Not loaded Then Exit Sub
        Dim efa = Form1.pr.db.GetCollection(Of proces.oFa)("fa")
        ' The chosen month in local time: "2024.03" gives 2024-03-01 00:00:00 to 2024-03-31
        ' 23:59:59, both then converted from Form1.pr.ROtime to UTC.
        vstart = Date.ParseExact(fluna.Text & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
        vstop = vstart.AddMonths(1).AddSeconds(-1)
        vstart = TimeZoneInfo.ConvertTime(vstart, Form1.pr.ROtime, TimeZoneInfo.Utc)
        vstop = TimeZoneInfo.ConvertTime(vstop, Form1.pr.ROtime, TimeZoneInfo.Utc)
        ' fact_data filters by invoice date, recip_data by the date received; the worker reuses
        ' this name for its caption.
        data = "fact_data"
        If fdata.SelectedIndex = 1 Then
            data = "recip_data"
        End If
        Dim lty As New List(Of String)
        If ftipP.Checked Then
            lty.Add("P")
        End If
        If ftipT.Checked Then
            lty.Add("T")
        End If
        ' Bounds are inclusive on both ends; the type list always has at least one entry because
        ' of ftip_CheckedChanged.
        Dim fi = Builders(Of proces.oFa).Filter.And(Builders(Of proces.oFa).Filter.Gte(data, vstart), Builders(Of proces.oFa).Filter.Lte(data, vstop), Builders(Of proces.oFa).Filter.In("tip", lty), Builders(Of proces.oFa).Filter.Eq("stare_tip", 20))
        Dim fas0 = efa.Find(fi).Sort(Builders(Of proces.oFa).Sort.Ascending("firma").Ascending("tip").Ascending("fact_data").Ascending("firma_f").Ascending("fact_id")).ToList
        fas.Clear()
        For Each fact In fas0
            If cfs.ContainsKey(fact.cui) Then
                If Not fas.ContainsKey(fact.cui) Then
                    fas.Add(fact.cui, New List(Of proces.oFa))
                End If
                fas(fact.cui).Add(fact)
            End If
        Next
        ' Existing rows are overwritten in place, missing ones added, and the extra rows at the
        ' end removed below.
        Dim cnt As Integer = 0
        For Each fa In fas
            If cnt >= DataGridView1.Rows.Count Then
                DataGridView1.Rows.Add()
            End If
            DataGridView1.Rows(cnt).Cells(0).Value = fa.Key.ToString
            ' Every row starts checked; recalcul unchecks the rows without email.
            DataGridView1.Rows(cnt).Cells("sel").Value = True
            DataGridView1.Rows(cnt).Cells("firma").Value = cfs(fa.Key).firma
            Dim sum1 As Decimal = 0, sum2 As Decimal = 0
            Dim cnt1 As Integer = 0, cnt2 As Integer = 0
            ' Counts include every currency, but sums only add RON amounts.
            For Each f In fa.Value
                Select Case f.tip
                    Case "P"
                        cnt1 += 1
                        If f.fact_mon = "RON" Then
                            sum1 += f.fact_sum
                        End If
                    Case "T"
                        cnt2 += 1
                        If f.fact_mon = "RON" Then
                            sum2 += f.fact_sum
                        End If
                End Select
            Next
            DataGridView1.Rows(cnt).Cells("sumaP").Value = sum1.ToString("#,##0.00", cult)
            DataGridView1.Rows(cnt).Cells("sumaT").Value = sum2.ToString("#,##0.00", cult)
            DataGridView1.Rows(cnt).Cells("countP").Value = cnt1
            DataGridView1.Rows(cnt).Cells("countT").Value = cnt2
            ' A company can be emailed if it has a general address or an address under the
            ' "FACTURI SUMAR" key.
            DataGridView1.Rows(cnt).Cells("email").Value = (cfs(fa.Key).email <> "") Or cfs(fa.Key).emailfi.ContainsKey("FACTURI SUMAR")
            cnt += 1
        Next
        Do While DataGridView1.Rows.Count > cnt
            DataGridView1.Rows.Remove(DataGridView1.Rows(cnt))
        Loop
        recalcul()
    End Sub
    ''' <summary>
    ''' Rebuilds sels from the grid, colours rows and syncs the header check box and the send
    ''' button.
    ''' </summary>
    Private Sub recalcul()
        sels.Clear()
        Dim ss As Integer = 0
        For i = 0 To DataGridView1.Rows.Count - 1
            Dim color As Color = Color.LightGray
            ' Rows with no email are forced unchecked and gray, so they can never enter sels.
            If CBool(DataGridView1.Rows(i).Cells("email").Value) Then
                color = Color.PaleGreen
            Else
                DataGridView1.Rows(i).Cells("sel").Value = False
            End If
            If CBool(DataGridView1.Rows(i).Cells("sel").Value) Then
                sels.Add(DataGridView1.Rows(i).Cells(0).Value)
            End If
            DataGridView1.Rows(i).DefaultCellStyle.BackColor = color
            If CBool(DataGridView1.Rows(i).Cells("sel").Value) Then
                ss += 1
            End If
        Next
        ' All checked gives Checked, none gives Unchecked, otherwise Indeterminate; an empty grid
        ' leaves the header as it is.
        If DataGridView1.Rows.Count > 0 Then
            If ss = DataGridView1.Rows.Count Then
                If Not headcb.CheckState = CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
            End If
            If ss = 0 Then
                If Not headcb.CheckState = CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
            End If
            If ss > 0 Then
                If ss < DataGridView1.Rows.Count Then
                    headcb.CheckState = CheckState.Indeterminate
                End If
            End If
        End If
        btnemail.Enabled = (ss > 0)
        pgr.Visible = False
    End Sub
    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click
        pgr.Visible = True
        btnemail.Enabled = False
        pgr.Visible = True
        ' A new worker for each send, so handlers from an earlier send are never attached twice.
        bgw = New BackgroundWorker
        AddHandler bgw.DoWork, AddressOf emails_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf emails_ready
        AddHandler bgw.ProgressChanged, AddressOf emails_ProgressChanged
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    Sub emails_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    Private Sub emails_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        pgr.Style = ProgressBarStyle.Marquee
        If e.Error IsNot Nothing Then
            ' Errors are reported and the preview is skipped.
            Form1.pr.probleme(e.Error.Message)
        ElseIf e.Cancelled = False Then
            Dim fmdr As New Dialog22 With {.cat = "Email facturi sumar", .drs = drs}
            ' If the preview is cancelled, the PDFs uploaded for it are deleted; the deletes are
            ' started but not awaited.
            If fmdr.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Dim bucket As GridFSBucket = New GridFSBucket(Form1.pr.db)
                For Each objid In dls
                    bucket.DeleteAsync(objid)
                Next
            End If
        End If
        dls.Clear()
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True
        pgr.Visible = False
        ' The form closes after every send, whether it succeeded, failed or was cancelled.
        Me.Close()
    End Sub
    Private Sub emails_bw(sender As Object, e As DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        Dim cnt As Integer = 0
        Dim bucket As GridFSBucket = New GridFSBucket(pr.db)
        drs.Clear()
        For Each fa In fas
            If sels.Contains(fa.Key) Then
                Dim vkey As String = "FACTURI SUMAR"
                ' The "FACTURI SUMAR" address takes priority over the general one; a company with
                ' neither is skipped.
                Dim dest As String = If(cfs(fa.Key).emailfi.ContainsKey(vkey), cfs(fa.Key).emailfi(vkey), cfs(fa.Key).email)
                If dest <> "" Then
                    Dim dr As New Dialog22.oDr With {.cf = cfs(fa.Key), .dest = dest}
                    Dim gri As String = "", gro As String = ""
                    ' Row counters and sums are not reset when a message is split, so numbering
                    ' (P1, P2, T1...) and totals run across every message for the company.
                    Dim cnti As Integer = 0, cnto As Integer = 0
                    Dim suto As Double = 0, suti As Double = 0
                    For Each f In fa.Value
                        ' True for the company's last invoice, which closes the last message and
                        ' adds the totals.
                        Dim il As Boolean = fa.Value.IndexOf(f) = (fa.Value.Count - 1)
                        Dim nl As String = "<tr style=""border-bottom:1px solid lightgray;""><td>{ROW}</td><td>" & htm(f.firma_f) & "</td><td>" & htm(f.firma_c) & "</td><td>" & htm(f.fact_id) & "</td><td>" & f.fact_data.toRomanianTime.ToString("dd.MM.yyyy") & "</td><td>" & f.fact_sum.ToString("#,##0.00", cult) & " " & htm(f.fact_mon) & "</td><td>" & htm(f.recip_id) & "</td><td>" & f.recip_data.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & "</td></tr>"
                        Select Case f.tip
                            Case "T"
                                cnto += 1
                                gro &= nl.Replace("{ROW}", f.tip & cnto)
                                If f.fact_mon = "RON" Then
                                    suto += f.fact_sum
                                End If
                            Case "P"
                                cnti += 1
                                gri &= nl.Replace("{ROW}", f.tip & cnti)
                                If f.fact_mon = "RON" Then
                                    suti += f.fact_sum
                                End If
                        End Select
                        Dim fn = pr.filepath_fa(f, pr.mySet, "-")
                        ' ZIP and XML are attached only when their id differs from pr.Object0 and
                        ' the matching option is ticked.
                        If Not f.file_ZIP = pr.Object0 Then
                            If fattZIP.Checked Then
                                dr.ats.Add(New proces.oAtt With {._id = f.file_ZIP, .file = fn & ".zip"})
                            End If
                        End If
                        If Not f.file_XML = pr.Object0 Then
                            If fattXML.Checked Then
                                dr.ats.Add(New proces.oAtt With {._id = f.file_XML, .file = fn & ".xml"})
                            End If
                        End If
                        ' The PDF is built from the stored XML, uploaded to GridFS, and its id
                        ' kept in dls for cleanup.
                        If Not f.file_XML = pr.Object0 Then
                            If fattPDF.Checked Then
                                Dim fim As New exml(f.file_XML, pr.db)
                                fim.myFa = f
                                fim.buildFacturaPDF("")
                                Dim newid = bucket.UploadFromStream(f._id.ToString & "_factura.pdf", fim.ms)
                                fim.ms.Close()
                                dr.ats.Add(New proces.oAtt With {._id = newid, .file = fn & ".pdf"})
                                dls.Add(newid)
                            End If
                        End If
                        ' The check runs after each invoice, which can add up to three files, so a
                        ' message can exceed 100: 99 then 3 more gives 102.
                        If dr.ats.Count >= 100 Or il Then
                            ' Received (P) rows are always listed before sent (T) rows within each
                            ' message.
                            Dim grout As String = "<table style=""border-collapse:collapse;width:96%;font-size:1em;"" cellpadding=""5""><thead style=""text-align:left;background:#EEE;border-bottom:1px solid black;""><tr><th>#</th><th>Furnizor</th><th>Cumpărător</th><th>Nr.Fact</th><th>Data.Fact</th><th>Sumă</th><th>ID încărcare</th><th>Data ANAF</th></tr></thead><tbody>" & gri & gro
                            If il Then
                                Dim ftyp = "emise"
                                If data = "recip_data" Then
                                    ftyp = "încărcate"
                                End If
                                grout &= "<tr style=""border-bottom:1px solid lightgray;""><td><b>" & cnti & "</b></td><td colspan=4>Total facturi primite, " & ftyp & " în perioada " & vstart.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & " - " & vstop.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & "</td><td><b>" & suti.ToString("#,##0.00", cult) & " RON</b></td><td colspan=2>&nbsp;</td></tr>"           'RAPORT PRIMITE
                                grout &= "<tr style=""border-bottom:1px solid lightgray;""><td><b>" & cnto & "</b></td><td colspan=4>Total facturi trimise, " & ftyp & " în perioada " & vstart.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & " - " & vstop.toRomanianTime.ToString("dd.MM.yyyy HH:mm") & "</td><td><b>" & suto.ToString("#,##0.00", cult) & " RON</b></td><td colspan=2>&nbsp;</td></tr>"           'RAPORT TRIMISE
                            Else
                                grout &= "<tr style=""border-bottom:1px solid lightgray;""><td colspan=8 style=""text-align:center;"">Lista continuă în următorul mesaj.</td></tr>"           'RAPORT INTERMEDIAR
                            End If
                            grout &= "</tbody></table>"
                            Dim voo As New Dictionary(Of String, String)
                            voo.Add("DESCRIERE", grout)
                            dr.vars = voo
                            drs.Add(dr)
                            ' A new draft for the same company and address continues the list; the
                            ' row buffers start empty.
                            dr = New Dialog22.oDr With {.cf = cfs(fa.Key), .dest = dest}
                            gri = ""
                            gro = ""
                        End If
                    Next
                End If
            End If
            ' Unselected groups are counted too, so progress reaches 100; with 3 groups, 1/3 × 100
            ' gives 33.
            cnt += 1
            bgw.ReportProgress(cnt / (fas.Count) * 100)
        Next
    End Sub
    ''' <summary>
    ''' HTML-encodes any value; Nothing becomes an empty string.
    ''' </summary>
    Private Function htm(v As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(v))
    End Function
End Class
