' Lets the user pick client companies with payment obligations and send them payment documents by
' email or SMS. On load, and whenever a filter control changes, recalcul_de reads the main form's
' current declaration, SPV and company lists and hands them to a BackgroundWorker. That worker
' groups payable items into one opfvls per company in pls; recalcul_ready then mirrors pls into
' the grid, and recalcul colours the rows and collects the sendable, ticked ids in sels. Sending
' runs emails_bw on a new worker, which generates and uploads files for each id in sels and builds
' the drs list that Dialog22 shows. recalcul_de and btnemail_Click start work only when bgw is not
' busy.
Imports IO = System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.ComponentModel
Imports System.Globalization

Public Class Dialog8
    ''' <summary>
    ''' Source mode: "D" declarations, "S" SPV documents, "V" the monthly obligation vector. Load
    ''' builds the title and month list from it, so it must be set before the form loads.
    ''' </summary>
    Public tip As String = "D"
    ''' <summary>
    ''' Output format chosen at send time: "-" keeps each company's preferred document, "SMS" when
    ''' SMS is selected, otherwise the key picked in ftip.
    ''' </summary>
    Private tipdoc As String = "PDF"
    ''' <summary>
    ''' Every company record except _id -1, keyed by id, filled once on Load. The worker and
    ''' recalcul_ready look companies up here by CUI.
    ''' </summary>
    Private cfs As New Dictionary(Of String, proces.oCf)
    ''' <summary>
    ''' One payment-document builder per company CUI, rebuilt by recalcul_bw and read by
    ''' recalcul_ready and emails_bw.
    ''' </summary>
    Private pls As New Dictionary(Of Long, opfvls)
    ''' <summary>
    ''' Ids of rows that are both green and ticked, rebuilt by recalcul; it is the send list and the
    ''' target of the reset buttons.
    ''' </summary>
    Private sels As New List(Of Long)
    ''' <summary>
    ''' Replaced by a new worker for each recalculation or send, so handlers never accumulate on one
    ''' instance.
    ''' </summary>
    Private bgw As New BackgroundWorker

    Private Sub Dialog8_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        DataGridView1.Rows.Clear()
        cfs.Clear()
        For Each oCf In Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Ne(Of Long)("_id", -1)).ToList
            cfs.Add(oCf._id, oCf)
        Next
        selluna.Visible = False
        fdata.Value = Today
        Dim fd As Date = DateTime.Now
        ' After 16:00 the default moves to the next day, and a Saturday or Sunday moves on to
        ' Monday; e.g. Friday 17:00 becomes Saturday, then +2 gives Monday.
        If fd.Hour > 16 Then fd = fd.AddDays(1)
        If fd.DayOfWeek = DayOfWeek.Saturday Then fd = fd.AddDays(2)
        If fd.DayOfWeek = DayOfWeek.Sunday Then fd = fd.AddDays(1)
        ' The picker is only moved forward, never back.
        If fdata.Value < fd Then fdata.Value = fd

        Text = "IxveBex - Transmite documente de plată "
        fnume.Text = "Toate documentele vizibile în listă"
        attdecl.Text = "Atașează "
        Select Case tip
            Case "D" : Text &= "din declarații" : attdecl.Text &= "declarații+recipise"
            Case "S" : Text &= "din decizii, obligați, somații" : attdecl.Text &= "documente SPV"
            Case "V" : Text &= "conform vector" : attdecl.Text &= "declarații+recipise" : fnume.Text = "Termen în"
                selluna.Items.Clear()
                ' Offers months from January of next year back to the loop's fixed start month,
                ' newest first, as "yyyy.MM". recalcul_de parses the chosen text with ".01"
                ' appended, so this format must stay unchanged.
                Dim ld As Date = New Date(Date.Today.Year + 1, 1, 1)
                While ld >= #1/1/2018#
                    selluna.Items.Add(ld.ToString("yyyy.MM"))
                    ld = ld.AddMonths(-1)
                End While
                selluna.Visible = True : selluna.Text = Date.Today.ToString("yyyy.MM")
        End Select

        ' Keys are the format codes that become tipdoc on send; values are the labels shown. "-"
        ' is added first so SelectedIndex 0 picks the preferred document.
        Dim frms As New Dictionary(Of String, String)
        frms.Add("-", "Doc. de plată preferat")
        frms.Add("FV", "Foaie de vărsământ")
        frms.Add("OP", "Ordin de plată")
        frms.Add("OPME", "Ordin de plată multiplu electronic")
        frms.Add("PDF", "Listă PDF")
        frms.Add("XLSX", "Listă XLSX")
        frms.Add("CSV", "Listă CSV")
        frms.Add("TEXT", "Text")
        With Me.ftip : .DataSource = New BindingSource(frms, Nothing) : .DisplayMember = "Value" : .ValueMember = "Key" : .SelectedIndex = 0 : End With
        ' Earlier runs triggered by setting fdata stop at the ftip.Items.Count check in
        ' recalcul_de, so this is the first load that goes through.
        recalcul_de()

        ' The timer clears the type-ahead text 3 seconds after the last key.
        AddHandler stim.Tick, AddressOf stick : stim.Enabled = True : stim.Interval = 3000
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridView1.Width = Me.Width - 206 : DataGridView1.Height = Me.Height - 90
    End Sub

    Private searchs As String = ""
    ''' <summary>
    ''' Type-ahead search: each key extends searchs (Backspace shortens it), then the grid scrolls
    ''' to the first row where a visible column from index 2 on starts with it, ignoring case.
    ''' Numpad keys lose their "numpad" prefix, so NumPad5 matches "5".
    ''' </summary>
    Private Sub Dialog_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Back Then
            If searchs.Length > 0 Then searchs = searchs.Substring(0, searchs.Length - 1)
        Else : searchs &= New KeysConverter().ConvertToString(e.KeyCode).ToLower.Replace("numpad", "")
            For row = 0 To DataGridView1.Rows.Count - 1
                For col = 2 To DataGridView1.ColumnCount - 1
                    If DataGridView1.Columns(col).Visible AndAlso DataGridView1.Rows(row).Cells(col).Value.ToString.ToLower.StartsWith(searchs) Then
                        ' Pushing both loop counters past their limits ends both loops after the
                        ' first match.
                        DataGridView1.FirstDisplayedScrollingRowIndex = row : col = DataGridView1.ColumnCount : row = DataGridView1.Rows.Count
                    End If
                Next
            Next
        End If
        ' Toggling Enabled restarts the 3-second countdown, so the search text survives while the
        ' user keeps typing.
        stim.Enabled = False : stim.Enabled = True : sskey.Visible = True
    End Sub

    Private stim As New Timer
    Sub stick()
        searchs = "" : stim.Enabled = False : sskey.Visible = False
    End Sub

    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If bgw.IsBusy Then Exit Sub
        ' Flips the header box itself, and an indeterminate state becomes unchecked-to-checked.
        ' Every row copies the new state, then recalcul unticks rows that cannot be sent.
        If headcb.CheckState = CheckState.Checked Then headcb.CheckState = CheckState.Unchecked Else headcb.CheckState = CheckState.Checked
        For i = 0 To DataGridView1.Rows.Count - 1 : DataGridView1.Rows(i).Cells("sel").Value = sender.Checked : Next
        recalcul()
    End Sub

    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Column 1 is the tick column. Clicks are ignored while a worker runs, so sels does not
        ' change during a send.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell AndAlso hti.ColumnIndex = 1 AndAlso Not bgw.IsBusy Then
            DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(hti.RowIndex).Cells("sel").Value
            recalcul()
        End If
    End Sub

    Private lastcell As New Point(-1, -1)
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim ttip As String = ""
        Dim onow As New Point(e.RowIndex, e.ColumnIndex)
        ' The tooltip is rebuilt only when the pointer enters a different cell, not on every mouse
        ' move.
        If onow <> Me.lastcell Then
            If e.RowIndex >= 0 Then
                Dim txt As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                ' The company column's tooltip also shows the CUI and whether email and phone are
                ' usable, read from the email and tel cells that recalcul_ready fills.
                If e.ColumnIndex = 2 Then txt &= Environment.NewLine & "CUI: " & vbTab & DataGridView1.Rows(e.RowIndex).Cells(0).Value.ToString &
                        Environment.NewLine & "Email: " & vbTab & If(CBool(DataGridView1.Rows(e.RowIndex).Cells("email").Value), "Da", "Nu") &
                        Environment.NewLine & "Tel: " & vbTab & If(CBool(DataGridView1.Rows(e.RowIndex).Cells("tel").Value), "Da", "Nu")
                ttip = Form1.dgvtext(txt)
            End If
            If ttip = "" Then ToolTip1.RemoveAll() Else ToolTip1.AutoPopDelay = 15000 : ToolTip1.SetToolTip(sender, ttip)
            Me.lastcell = onow
        End If
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Row selection is suppressed; row state is shown only by the colours set in recalcul.
        sender.ClearSelection()
    End Sub

    Private Sub fsu_Click(sender As Object, e As EventArgs) Handles fsu.Click
        ' Cycles Unchecked → Checked → Indeterminate → Unchecked. recalcul_bw forces opfvls.fsu
        ' off or on for the first two states and leaves the builder's own value for Indeterminate.
        Dim cs = sender.CheckState + 1 : If cs = 3 Then cs = 0
        sender.CheckState = cs
        recalcul_de()
    End Sub

    Private Sub includetr_CheckedChanged(sender As Object, e As EventArgs) Handles includetr.CheckedChanged, fdata.ValueChanged, selluna.SelectedIndexChanged
        recalcul_de()
    End Sub

    Private Sub cudata_CheckedChanged(sender As Object, e As EventArgs) Handles cudata.CheckedChanged
        fdata.Visible = cudata.Checked
    End Sub

    ''' <summary>
    ''' Changing the channel only re-evaluates eligibility in recalcul. The date picker applies to
    ''' email only, and the attachment option is hidden for SMS.
    ''' </summary>
    Private Sub femail_CheckedChanged(sender As Object, e As EventArgs) Handles tip_Email.CheckedChanged, tip_SMS.CheckedChanged
        cudata.Visible = tip_Email.Checked
        fdata.Visible = cudata.Checked And tip_Email.Checked
        attdecl.Visible = Not tip_SMS.Checked
        recalcul()
    End Sub

    Private Sub recalcul_de()
        If Not bgw.IsBusy AndAlso ftip.Items.Count > 0 Then
            pgr.Visible = True : pgr.Style = ProgressBarStyle.Marquee
            Dim cde = Form1.pr.db.GetCollection(Of proces.oDe)("de")
            Dim csp = Form1.pr.db.GetCollection(Of proces.oSp)("sp")
            Dim ccf = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
            ' These queries run on the UI thread with the main form's current filters, sort and
            ' limit, so the dialog works on the records the main form lists. The company query has
            ' no limit.
            Dim lsde As List(Of proces.oDe) = cde.Find(Form1.myFiltersDe).Sort(Form1.mySortDe).Limit(Form1.pr.myLimit).ToList
            Dim lssp As List(Of proces.oSp) = csp.Find(Form1.myFiltersSp).Sort(Form1.mySortSp).Limit(Form1.pr.myLimit).ToList
            Dim lscf As List(Of proces.oCf) = ccf.Find(Form1.myFiltersCf).Sort(Form1.mySortCf).ToList
            bgw = New BackgroundWorker
            AddHandler bgw.DoWork, AddressOf recalcul_bw
            AddHandler bgw.RunWorkerCompleted, AddressOf recalcul_ready
            ' Argument order must match the indexes read in recalcul_bw. The date is Date.MinValue
            ' unless a dated email is requested. The month is Date.MinValue outside "V"; otherwise
            ' it is the first day of the chosen month.
            bgw.RunWorkerAsync(New Object() {Form1.pr, lsde, lssp, lscf, If(cudata.Checked And tip_Email.Checked, fdata.Value, Date.MinValue), If(Me.tip = "V", Date.ParseExact(selluna.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture), Date.MinValue)})
        End If
    End Sub

    Private Sub recalcul_bw(ByVal sender As System.Object, ByVal e As DoWorkEventArgs)
        Dim myProces As proces = e.Argument(0)
        Dim lsde As List(Of proces.oDe) = e.Argument(1)
        Dim lssp As List(Of proces.oSp) = e.Argument(2)
        Dim lscf As List(Of proces.oCf) = e.Argument(3)
        Dim da As Date = e.Argument(4)
        Dim ld As Date = e.Argument(5)
        ' pls is rebuilt from scratch, and the UI reads it only in recalcul_ready.
        Me.pls.Clear()
        Select Case Me.tip
            Case "D"
                For Each oDe In lsde
                    ' A declaration qualifies only with stare_tip 20 or 21, at least one payment
                    ' and a known company. The company entry is created before the sent-state test
                    ' below, so the company gets a row even if none of its declarations is added.
                    If (oDe.stare_tip = 20 Or oDe.stare_tip = 21) AndAlso oDe.plati.Count > 0 AndAlso Me.cfs.ContainsKey(oDe.cui) Then
                        If Not Me.pls.ContainsKey(oDe.cui) Then Me.pls.Add(oDe.cui, New opfvls(myProces, Me.cfs(oDe.cui)) With {.dataazi = da}) : If fsu.CheckState < 2 Then Me.pls(oDe.cui).fsu = fsu.CheckState = 1
                        ' An item is added only when both its email and SMS payment ids equal
                        ' myProces.Object0. Ticking includetr drops that condition.
                        If (oDe.email_pl_id = myProces.Object0 AndAlso oDe.sms_pl_id = myProces.Object0) Or includetr.Checked Then Me.pls(oDe.cui).add(oDe)
                    End If
                Next
            Case "S"
                For Each oSp In lssp
                    ' An SPV document needs stare_tip 20 and one of the four detail texts, matched
                    ' as a case-sensitive substring.
                    If oSp.stare_tip = 20 AndAlso (oSp.detalii.Contains("Obligatii de plata") Or oSp.detalii.Contains("Decizii de calcul accesorii") Or oSp.detalii.Contains("Somatii si Titluri executorii") Or oSp.detalii.Contains("Decizie de impunere anuala")) AndAlso Me.cfs.ContainsKey(oSp.cui) Then
                        If Not Me.pls.ContainsKey(oSp.cui) Then Me.pls.Add(oSp.cui, New opfvls(myProces, Me.cfs(oSp.cui)) With {.dataazi = da}) : If fsu.CheckState < 2 Then Me.pls(oSp.cui).fsu = fsu.CheckState = 1
                        If (oSp.email_pl_id = myProces.Object0 AndAlso oSp.sms_pl_id = myProces.Object0) Or includetr.Checked Then Me.pls(oSp.cui).addsp(oSp)
                    End If
                Next
            Case "V"
                For Each ccf In lscf
                    ' In vector mode every active company gets a row, whether or not it has
                    ' anything to pay.
                    If ccf.activa Then
                        If Not Me.pls.ContainsKey(ccf._id) Then Me.pls.Add(ccf._id, New opfvls(myProces, ccf) With {.dataazi = da}) : If fsu.CheckState < 2 Then Me.pls(ccf._id).fsu = fsu.CheckState = 1
                        Dim myv As New proces.obligsVector(myProces.db, ccf, ld)
                        ' For a complete vector, all its declarations are added once at least one
                        ' passes the sent-state test; e.g. three declarations with one unsent adds
                        ' all three. An incomplete vector sets tipdoc "X", shown as "incomplet" in
                        ' a red row.
                        If myv.vectorcomplet() Then
                            Dim dssp As Integer = 0 : For Each de In myv.des
                                If (de.email_pl_id = myProces.Object0 AndAlso de.sms_pl_id = myProces.Object0) Or includetr.Checked Then dssp += 1
                            Next
                            If dssp > 0 Then
                                For Each de In myv.des : Me.pls(de.cui).add(de) : Next
                            End If
                        Else : Me.pls(ccf._id).tipdoc = "X" ' incomplete
                        End If
                    End If
                Next
        End Select
    End Sub

    Private Sub recalcul_ready(ByVal sender As System.Object, ByVal e As RunWorkerCompletedEventArgs)
        ' On a worker error pls is emptied, so the grid ends up empty.
        If e.Error IsNot Nothing Then Me.pls.Clear() : Form1.pr.probleme(e.Error.Message)
        Dim i As Integer = 0
        ' Existing rows are reused in order, missing rows are added and leftovers are removed
        ' below. Every row starts ticked, and recalcul then unticks the ineligible ones.
        For Each kvp In Me.pls
            If i >= DataGridView1.Rows.Count Then DataGridView1.Rows.Add()
            DataGridView1.Rows(i).Cells(0).Value = kvp.Key.ToString
            DataGridView1.Rows(i).Cells("sel").Value = True
            DataGridView1.Rows(i).Cells("firma").Value = Me.cfs(kvp.Key).firma
            Dim lsuma As Long = 0
            ' suma is the plain sum of the payments' val, shown with group separators. It is
            ' stored as text, and recalcul compares it with "0".
            For Each pl In kvp.Value.plati : lsuma += pl.Value.val : Next

            DataGridView1.Rows(i).Cells("suma").Value = If(kvp.Value.tipdoc = "X", "incomplet", lsuma.ToString("N0"))

            ' Email counts as usable with a general address or a "PLATA" entry in emailfi, and
            ' only when trez is filled too.
            DataGridView1.Rows(i).Cells("email").Value = ((Me.cfs(kvp.Key).email <> "" Or Me.cfs(kvp.Key).emailfi.ContainsKey("PLATA")) AndAlso Me.cfs(kvp.Key).trez <> "")
            DataGridView1.Rows(i).Cells("tel").Value = (Me.cfs(kvp.Key).tel <> "")
            DataGridView1.Rows(i).Cells("vec").Value = (kvp.Value.tipdoc <> "X")
            i += 1
        Next
        While DataGridView1.Rows.Count > i : DataGridView1.Rows.Remove(DataGridView1.Rows(i)) : End While
        recalcul()
    End Sub

    Private Sub recalcul()
        Me.sels.Clear()
        Dim qte As Integer = 0
        For i = 0 To DataGridView1.Rows.Count - 1 : Dim cr As Color = Color.LightGray
            ' Red means an incomplete vector. Green means the chosen channel is available and,
            ' when plnozero is set, the sum is neither "0" nor "incomplet". Anything else is grey.
            ' Only green rows stay ticked, and only ticked green rows enter sels.
            If CBool(DataGridView1.Rows(i).Cells("vec").Value) Then
                If CBool((tip_SMS.Checked AndAlso DataGridView1.Rows(i).Cells("tel").Value) Or (tip_Email.Checked AndAlso DataGridView1.Rows(i).Cells("email").Value)) AndAlso (Not Form1.pr.mySet.plnozero Or (DataGridView1.Rows(i).Cells("suma").Value <> "0" And DataGridView1.Rows(i).Cells("suma").Value <> "incomplet")) Then
                    cr = Color.PaleGreen
                    If CBool(DataGridView1.Rows(i).Cells("sel").Value) Then Me.sels.Add(DataGridView1.Rows(i).Cells(0).Value)
                Else : DataGridView1.Rows(i).Cells("sel").Value = False
                End If
            Else : cr = Color.Tomato : DataGridView1.Rows(i).Cells("sel").Value = False
            End If
            DataGridView1.Rows(i).DefaultCellStyle.BackColor = cr
            If CBool(DataGridView1.Rows(i).Cells("sel").Value) Then qte += 1
        Next
        ' The header box follows the rows: all ticked gives Checked, none gives Unchecked,
        ' otherwise Indeterminate; e.g. 2 of 3 ticked gives Indeterminate. An empty grid leaves it
        ' as it is.
        If DataGridView1.Rows.Count > 0 Then
            If qte = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then headcb.CheckState = CheckState.Checked
            If qte = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then headcb.CheckState = CheckState.Unchecked
            If qte > 0 AndAlso qte < DataGridView1.Rows.Count Then headcb.CheckState = CheckState.Indeterminate
        End If
        ' Hiding pgr also ends the marquee started by recalcul_de.
        btnemail.Enabled = qte > 0 : pgr.Visible = False
    End Sub

    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click
        If bgw.IsBusy Then Return
        pgr.Visible = True : tipdoc = "-"
        ' SelectedItem is the bound KeyValuePair, so .Key is the format code.
        If tip_SMS.Checked Then tipdoc = "SMS" Else If ftip.SelectedItem.Key <> "-" Then tipdoc = ftip.SelectedItem.Key
        btnemail.Enabled = False : pgr.Visible = True

        bgw = New BackgroundWorker
        AddHandler bgw.DoWork, AddressOf emails_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf emails_ready
        AddHandler bgw.ProgressChanged, AddressOf emails_ProgressChanged
        bgw.WorkerReportsProgress = True : bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub

    Public Sub emails_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    Private Sub emails_ready(ByVal sender As System.Object, ByVal e As RunWorkerCompletedEventArgs)
        pgr.Style = ProgressBarStyle.Marquee
        ' On error, the files uploaded to GridFS in this run are deleted; the DeleteAsync calls
        ' are not awaited.
        If e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
            Dim bucket As New GridFSBucket(Form1.pr.db)
            For Each fid As MongoDB.Bson.ObjectId In Me.dls
                bucket.DeleteAsync(fid)
            Next
        ElseIf Not e.Cancelled Then
            ' Dialog22 receives drs. If the user cancels it, the uploads are deleted as well.
            Dim dialog22 As New Dialog22 With {.cat = "Email plăți", .drs = Me.drs}
            If tipdoc = "SMS" Then dialog22.cat = "SMS plăți"
            If dialog22.ShowDialog = DialogResult.Cancel Then
                Dim bucket As New GridFSBucket(Form1.pr.db)
                For Each fid As MongoDB.Bson.ObjectId In Me.dls
                    bucket.DeleteAsync(fid)
                Next
            End If
        End If
        ' dls is cleared and the form closes in every outcome.
        Me.dls.Clear() : pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True : pgr.Visible = False : Me.Close()
    End Sub
    Private drs As New List(Of Dialog22.oDr)
    Private dls As New List(Of ObjectId)
    Private Sub emails_bw(ByVal sender As System.Object, ByVal e As DoWorkEventArgs)
        bgw.ReportProgress(0) : Dim myProces As proces = e.Argument : Dim pos As Integer = 0

        drs.Clear()
        Dim cde = myProces.db.GetCollection(Of proces.oDe)("de")
        Dim csp = myProces.db.GetCollection(Of proces.oSp)("sp")
        Dim ccf = myProces.db.GetCollection(Of proces.oCf)("cf")
        Dim bucket As New GridFSBucket(myProces.db)

        For Each kvp In Me.pls
            If Me.sels.Contains(kvp.Key) Then
                Dim opv As opfvls = kvp.Value
                ' The email destination prefers the "PLATA" entry in emailfi over the general
                ' email, and SMS uses the phone number. Companies with no destination produce no
                ' oDr.
                Dim emf As String = "PLATA" : Dim dest As String = If(opv.myCf.emailfi.ContainsKey(emf), opv.myCf.emailfi(emf), opv.myCf.email)
                If tipdoc = "SMS" Then dest = opv.myCf.tel
                If dest <> "" Then
                    ' A specific format overrides the builder's own tipdoc, while "-" keeps it.
                    If tipdoc = "SMS" Or tipdoc <> "-" Then opv.tipdoc = tipdoc
                    opv.genereaza() : Dim odr As New Dialog22.oDr With {.cf = opv.myCf, .dest = dest}
                    If opv.tipdoc <> "SMS" Then
                        ' For document output, the in-memory nropfv value is written to the
                        ' company's cf record after genereaza has run.
                        ccf.UpdateOne(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", opv.myCf._id), Builders(Of proces.oCf).Update.Set(Of Integer)("nropfv", opv.myCf.nropfv))
                        For Each fn In opv.fls
                            Using strm As New IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)
                                ' Each generated file is stored in GridFS under a new id plus
                                ' "_plati" and its extension, while the attachment keeps the local
                                ' file name. The id goes into dls for deletion on error or cancel.
                                Dim id As ObjectId = bucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_plati" & IO.Path.GetExtension(fn), strm)
                                strm.Close() : odr.ats.Add(New proces.oAtt With {._id = id, .file = IO.Path.GetFileName(fn)}) : dls.Add(id)
                            End Using
                        Next
                        If attdecl.Checked Then
                            For Each myDe In opv.decl
                                ' Declaration, receipt and SPV PDFs are attached by their stored
                                ' ids, skipping ids equal to Object0. Their names come from the
                                ' filepath_ helpers with ".pdf" added.
                                If myDe.file_PDF <> myProces.Object0 Then odr.ats.Add(New proces.oAtt With {._id = myDe.file_PDF, .file = myProces.filepath_de(myDe, myProces.mySet, "-") & ".pdf"})
                                If myDe.file_recip <> myProces.Object0 Then odr.ats.Add(New proces.oAtt With {._id = myDe.file_recip, .file = myProces.filepath_rc(myDe, myProces.mySet, "-") & ".pdf"})
                            Next
                            For Each mySp In opv.spvl
                                If mySp.file_PDF <> myProces.Object0 Then odr.ats.Add(New proces.oAtt With {._id = mySp.file_PDF, .file = myProces.filepath_sp(mySp, myProces.mySet, "-") & ".pdf"})
                            Next
                        End If
                    End If
                    odr.vars = opv.vars
                    ' ids lists every declaration and SPV document behind this message.
                    For Each myDe In opv.decl : odr.ids.Add(myDe._id) : Next
                    For Each mySp In opv.spvl : odr.ids.Add(mySp._id) : Next
                    drs.Add(odr)
                End If
            End If
            ' Progress counts every company in pls, ticked or not; e.g. with 4 entries the bar
            ' moves through 25, 50, 75 and 100. "/" yields a Double that becomes an Integer when
            ' passed.
            pos += 1 : bgw.ReportProgress(pos / Me.pls.Count * 100)
        Next
    End Sub

    Private Sub btnresetEPL_Click(sender As Object, e As EventArgs) Handles btnresetEPL.Click, btnresetSTP.Click
        If MessageBox.Show(sender.Text & " pentru firmele selectate?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The field prefix is characters 9 to 11 of the button name: btnresetEPL gives "epl"
            ' and btnresetSTP gives "stp", which selects epl_luna or stp_luna. Renaming a button
            ' changes the field it clears.
            Dim tse As String = sender.Name.ToString.ToLower.Substring(8, 3)
            Dim ccf = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
            ' Applies only to the ids in sels, that is, ticked green rows.
            ccf.UpdateMany(Builders(Of proces.oCf).Filter.In(Of Long)("_id", Me.sels), Builders(Of proces.oCf).Update.Set(Of String)(tse & "_luna", ""))
        End If
    End Sub
End Class
