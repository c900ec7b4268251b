' Lists recent transport records with stare_tip 20 from the "tr" collection in a tick-box grid,
' and sends a confirmation, vehicle change or deletion declaration for each ticked row. relist
' fills the grid and the trs dictionary together, and recalcul keeps the counter, the header box
' and the send controls in step with the "sel" cells. btntrimite_Click checks the fields on the
' chosen tab, then starts one of three worker routines on bgw. Each worker writes an XML document
' per ticked row, uploads it to GridFS and inserts a new "tr" record that points to it. When the
' worker finishes, the dialog closes.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports MongoDB.Driver

Public Class Dialog25
    ''' <summary>
    ''' Reference record. When it is set, filters compare against it and only its own row starts
    ''' ticked. When it is Nothing, relist takes the first stare_tip 20 record as reference and
    ''' ticks every row.
    ''' </summary>
    Public myTr As proces.oTr
    ''' <summary>
    ''' Keyed by the ObjectId string that is also written to each row's "id" cell. The workers
    ''' resolve ticked rows through it, so it is cleared and refilled together with the grid rows.
    ''' </summary>
    Private trs As New Dictionary(Of String, proces.oTr)
    ''' <summary>
    ''' Holds (row, column) of the cell last seen by CellMouseMove. Starting at (-1, -1) means the
    ''' first real cell always counts as new.
    ''' </summary>
    Private lastcell As New Point(-1, -1)
    ''' <summary>
    ''' Created anew on every send. The worker routines call ReportProgress through this field
    ''' rather than through their sender.
    ''' </summary>
    Private bgw As BackgroundWorker

    ''' <summary>
    ''' The change-date picker accepts only dates within 15 days either side of now.
    ''' </summary>
    Private Sub Dialog25_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ftipconfirmare.SelectedIndex = 0
        fdatamodificare.MinDate = Date.Now.AddDays(-15)
        fdatamodificare.MaxDate = Date.Now.AddDays(15)
        fdatamodificare.Value = Date.Today
        ftimpmodificare.Value = Date.Now
        ' relist fills the grid only while the form reports itself Visible.
        relist()
    End Sub

    ''' <summary>
    ''' Any filter box change rebuilds the list from the database, which resets all ticks to their
    ''' default.
    ''' </summary>
    Private Sub cval_CheckedChanged(sender As Object, e As EventArgs) Handles cfirma.CheckedChanged, cfirma_p.CheckedChanged, cfirma_t.CheckedChanged, cvehicul.CheckedChanged, ctr_data.CheckedChanged
        relist()
    End Sub

    Private Sub relist()
        If Me.Visible Then
            DataGridView1.Rows.Clear()
            trs.Clear()
            ' The limit applies to the query, and the stare_tip, duplicate, filter and date checks
            ' run afterwards. A limit of 100 can therefore yield far fewer rows.
            Dim myTrs As List(Of proces.oTr) = Form1.pr.db.GetCollection(Of proces.oTr)("tr").Find(Form1.myFiltersTr).Sort(Form1.mySortTr).Limit(Form1.pr.myLimit).ToList
            Dim r As Integer = 0
            ' The date window starts at midnight 14 days before today, so a record dated 15 days
            ' ago is left out.
            Dim ldate As Date = Date.Today
            Dim datelow As Date = ldate.AddDays(-14)
            Dim tr As proces.oTr = myTr
            Dim trr As New List(Of String)
            For Each t In myTrs
                ' trr holds only the recip_uit values of rows already shown. A later record with
                ' the same value is skipped, but one whose earlier twin failed the filters can
                ' still appear.
                If t.stare_tip = 20 AndAlso trr.Contains(t.recip_uit) = False Then
                    ' Without myTr, the first stare_tip 20 record in sort order becomes the
                    ' reference, even if that record then fails the date check.
                    If IsNothing(tr) Then tr = t
                    ' Each unticked box turns its comparison into True. With only cvehicul ticked,
                    ' for example, the shown rows are those with the reference's vehicul and a
                    ' recent tr_data.
                    If (t.firma = tr.firma Or cfirma.Checked = False) AndAlso
                    (t.firma_p = tr.firma_p Or cfirma_p.Checked = False) AndAlso
                    (t.firma_t = tr.firma_t Or cfirma_t.Checked = False) AndAlso
                    (t.vehicul = tr.vehicul Or cvehicul.Checked = False) AndAlso
                    (t.tr_data = tr.tr_data Or ctr_data.Checked = False) AndAlso
                    t.tr_data.toRomanianTime >= datelow Then
                        trs.Add(t._id.ToString, t)
                        trr.Add(t.recip_uit)
                        ' r counts up from 0, so each insert appends, and grid order follows the
                        ' query sort.
                        DataGridView1.Rows.Insert(r)
                        DataGridView1.Rows.Item(r).Cells("id").Value = t._id.ToString
                        ' All rows start ticked when there is no reference record; otherwise only
                        ' the row whose _id matches myTr starts ticked.
                        DataGridView1.Rows.Item(r).Cells("sel").Value = IsNothing(myTr) OrElse t._id = myTr._id
                        DataGridView1.Rows.Item(r).Cells("firma").Value = t.firma
                        DataGridView1.Rows.Item(r).Cells("firma_p").Value = t.firma_p
                        DataGridView1.Rows.Item(r).Cells("firma_t").Value = t.firma_t
                        DataGridView1.Rows.Item(r).Cells("trvehicul").Value = t.vehicul
                        DataGridView1.Rows.Item(r).Cells("tr_data").Value = t.tr_data.toRomanianTime.ToString("yyyy-MM-dd")
                        DataGridView1.Rows.Item(r).Cells("recip_uit").Value = t.recip_uit
                        DataGridView1.Rows.Item(r).DefaultCellStyle.BackColor = Form1.tabelrowcolor(t.stare_tip, t.hide, t.nou)
                        DataGridView1.Rows.Item(r).DefaultCellStyle.ForeColor = Form1.tabelrowfore(t.hide)
                        r += 1
                    End If
                End If
            Next

            recalcul()
        End If
    End Sub

    ''' <summary>
    ''' Counts the ticked rows and enables the tab control and the send button only when at least
    ''' one is ticked. It also sets the header box to three states: with 5 rows, 5 ticked gives
    ''' Checked, 0 gives Unchecked, and 3 gives Indeterminate. With no rows the header box is left
    ''' as it is.
    ''' </summary>
    Private Sub recalcul()
        Dim sel As Integer = 0
        For i = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("sel").Value Then sel += 1
        Next
        fsum.Text = sel & " declarații"
        DotNetBarTabcontrol1.Enabled = sel > 0
        btntrimite.Enabled = sel > 0
        If DataGridView1.Rows.Count > 0 Then
            If sel = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then headcb.CheckState = CheckState.Checked
            If sel = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then headcb.CheckState = CheckState.Unchecked
            If sel > 0 AndAlso sel < DataGridView1.Rows.Count Then headcb.CheckState = CheckState.Indeterminate
        End If
    End Sub

    ''' <summary>
    ''' Only a left click on a cell in column index 1 flips that row's "sel" value; clicks elsewhere
    ''' in the grid change nothing.
    ''' </summary>
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim ht = DataGridView1.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso
        ht.Type = DataGridViewHitTestType.Cell AndAlso
        ht.ColumnIndex = 1 Then
            DataGridView1.Rows(ht.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(ht.RowIndex).Cells("sel").Value
            recalcul()
        End If
    End Sub

    Private Sub DataGridView1_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim strTip As String = ""
        ' X carries the row and Y the column. The tooltip is recomputed only when the pointer
        ' moves into a different cell.
        Dim thiscell As New Point(e.RowIndex, e.ColumnIndex)
        If thiscell <> lastcell Then
            ' The header row has RowIndex -1, so it never gets a tip, and RemoveAll clears any tip
            ' still showing.
            If e.RowIndex >= 0 Then
                Dim strText As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                ' Form1.dgvtext decides the tip text. An empty result counts as no tip.
                strTip = Form1.dgvtext(strText)
            End If
            If strTip = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, strTip)
            End If
            lastcell = thiscell
        End If
    End Sub

    ''' <summary>
    ''' Clearing every selection keeps rows from showing highlighted, so the "sel" ticks are the
    ''' only visible choice.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        DataGridView1.ClearSelection()
    End Sub

    ''' <summary>
    ''' A click on Checked gives Unchecked, and a click on Unchecked or Indeterminate gives Checked.
    ''' The resulting Checked value of the sender is then copied into every row's "sel" cell.
    ''' </summary>
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If headcb.CheckState = CheckState.Checked Then headcb.CheckState = CheckState.Unchecked Else headcb.CheckState = CheckState.Checked
        For i = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(i).Cells("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub

    ''' <summary>
    ''' Serves as the TextChanged handler and as a validator called directly by btntrimite_Click.
    ''' Reference fields allow up to 50 characters and remarks up to 200. The vehicle number must be
    ''' 2 to 20 digits or capital letters, and trailers may also be empty: "B123ABC" passes, while
    ''' "b12" fails on lowercase.
    ''' </summary>
    Private Function fld_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles frefconfirmare.TextChanged, fobsconfirmare.TextChanged, fobsmodificare.TextChanged, fnrvehicul.TextChanged, fnrremorca1.TextChanged, fnrremorca2.TextChanged, frefmodificare.TextChanged, frefstergere.TextChanged
        Dim ok As Boolean = True
        Dim fmn As String = sender.Name
        Dim fmv As String = sender.Text
        Select Case fmn
            Case "frefconfirmare", "frefmodificare", "frefstergere"
                ok = fmv.Length <= 50
            Case "fobsconfirmare"
                ok = fmv.Length <= 200
                ' When a confirmation type other than the first is chosen, the remark must have at
                ' least 3 characters, so "ok" fails and "ok." passes.
                If ftipconfirmare.SelectedIndex > 0 Then ok = ok And fmv.Length > 2
            Case "fobsmodificare"
                ok = fmv.Length <= 200
            Case "fnrvehicul"
                ok = New Regex("^[0-9A-Z]{2,20}$").IsMatch(fmv)
            Case "fnrremorca1", "fnrremorca2"
                ok = New Regex("^[0-9A-Z]{2,20}$").IsMatch(fmv) Or fmv = ""
        End Select
        ' The warning icon is found by the name "v" plus the field name, searching nested
        ' controls. It is shown or hidden only when exactly one control matches.
        Dim pics() As Control = Controls.Find("v" & fmn, True)
        If pics.Length = 1 Then CType(pics(0), PictureBox).Visible = Not ok
        Return ok
    End Function

    ''' <summary>
    ''' The validators are joined with And, not AndAlso, so every field on the tab is checked and
    ''' every warning icon is updated in one pass. DoWork is attached only after validation passes,
    ''' so a failed check never starts the worker.
    ''' </summary>
    Private Sub btntrimite_Click(sender As Object, e As EventArgs) Handles btntrimite.Click
        Dim empty As EventArgs = EventArgs.Empty
        btntrimite.Enabled = False
        pgr.Visible = True
        bgw = New BackgroundWorker
        AddHandler bgw.RunWorkerCompleted, AddressOf trimite_ready
        AddHandler bgw.ProgressChanged, AddressOf trimite_ProgressChanged
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True

        Select Case DotNetBarTabcontrol1.SelectedIndex
            Case 0
                If fld_TextChanged(frefconfirmare, empty) And fld_TextChanged(fobsconfirmare, empty) Then
                    AddHandler bgw.DoWork, AddressOf confirmare_bw
                    ' This worker receives an array of the process object and the confirmation
                    ' type index, unlike the other two, which receive only the process object.
                    bgw.RunWorkerAsync({Form1.pr, ftipconfirmare.SelectedIndex})
                Else
                    Form1.pr.probleme("Completați corect și complet formularul!")
                End If
            Case 1
                If fld_TextChanged(frefmodificare, empty) And fld_TextChanged(fobsmodificare, empty) And fld_TextChanged(fnrvehicul, empty) And
                fld_TextChanged(fnrremorca1, empty) And fld_TextChanged(fnrremorca2, empty) Then
                    AddHandler bgw.DoWork, AddressOf modificare_bw
                    bgw.RunWorkerAsync(Form1.pr)
                Else
                    Form1.pr.probleme("Completați corect și complet formularul!")
                End If
            Case 2
                If fld_TextChanged(frefstergere, empty) Then
                    AddHandler bgw.DoWork, AddressOf stergere_bw
                    bgw.RunWorkerAsync(Form1.pr)
                Else
                    Form1.pr.probleme("Completați corect și complet formularul!")
                End If
        End Select
        ' IsBusy is False only when validation failed and RunWorkerAsync was never called. The
        ' button and progress bar are then restored at once.
        If Not bgw.IsBusy Then
            btntrimite.Enabled = True : pgr.Visible = False
        Else
            ' The worker reads the ticks and the fields, so they stay as sent until the dialog closes.
            DataGridView1.Enabled = False : headcb.Enabled = False : declPostAvarie.Enabled = False : DotNetBarTabcontrol1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and reads the grid ticks and form fields directly. For each ticked
    ''' row it builds one declaration in memory with codDeclarant from the record's cui and a
    ''' confirmare element carrying the record's recip_uit, then stores it in GridFS. Finally it
    ''' inserts a new "tr" record that points to that file.
    ''' </summary>
    Private Sub confirmare_bw(sender As Object, e As DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument(0)
        Dim tipc = e.Argument(1)
        For i = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("sel").Value Then
                Dim t As proces.oTr = trs(DataGridView1.Rows(i).Cells(0).Value)
                Dim ms As New System.IO.MemoryStream
                Dim xtw As New Xml.XmlTextWriter(ms, New System.Text.UTF8Encoding(False))
                xtw.Formatting = Xml.Formatting.Indented
                xtw.WriteStartDocument()
                xtw.WriteStartElement("eTransport", "")
                xtw.WriteAttributeString("xmlns", "mfp:anaf:dgti:eTransport:declaratie:v2")
                xtw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                xtw.WriteAttributeString("codDeclarant", t.cui)
                Dim strRef As String = frefconfirmare.Text
                ' A typed reference overrides the record's tr_ref. The attribute is omitted only
                ' when both are empty, and the same value is saved on the new record.
                If strRef = "" Then strRef = t.tr_ref
                If strRef <> "" Then xtw.WriteAttributeString("refDeclarant", strRef)
                If declPostAvarie.Checked Then xtw.WriteAttributeString("declPostAvarie", "D")
                xtw.WriteStartElement("confirmare", "")
                xtw.WriteAttributeString("uit", t.recip_uit)
                ' Maps the type list index to a code: index 0 gives 10, index 1 gives 20, and
                ' index 2 gives 30.
                xtw.WriteAttributeString("tipConfirmare", (tipc + 1) * 10)
                If fobsconfirmare.Text <> "" Then xtw.WriteAttributeString("observatii", fobsconfirmare.Text)

                xtw.WriteEndElement()
                xtw.WriteEndElement()
                xtw.WriteEndDocument()
                ' Flushing pushes the writer's buffered bytes into ms before the stream is rewound
                ' and read.
                xtw.Flush()

                Dim bucket As New MongoDB.Driver.GridFS.GridFSBucket(pr.db)
                Dim cltrs As MongoDB.Driver.IMongoCollection(Of proces.oTr) = pr.db.GetCollection(Of proces.oTr)("tr")
                ' The new record gets a fresh _id that also names the GridFS file. It copies the
                ' identifying fields from the source row, sets time_stop one hour from now and
                ' stamps the current user.
                Dim tr As New proces.oTr With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .cui = t.cui, .firma = t.firma,
                    .filename = "confirmare_" & t.recip_uit, .nou = False, .firma_p = t.firma_p, .firma_t = t.firma_t,
                    .tr_ref = strRef, .tr_tipop = t.tr_tipop, .vehicul = t.vehicul, .tr_data = t.tr_data.toRomanianTime, .stare_text = "Așteaptă analiza RASP",
                    .time_stop = Date.Now.AddHours(1), .usn = pr.myUsername}
                ' The writer leaves the stream at its end, so it is rewound before the upload
                ' reads it.
                ms.Position = 0
                tr.file_XML = bucket.UploadFromStream(tr._id.ToString & "_tran.xml", ms)
                ' The hash is taken from the same in-memory stream after the upload has read it.
                tr.file_hash = pr.gethash(ms)
                ms.Close()
                cltrs.InsertOne(tr)
            End If
            ' Progress advances for every grid row, ticked or not. With 4 rows the reports are 25,
            ' 50, 75 and 100.
            bgw.ReportProgress(CInt(((i + 1) / DataGridView1.Rows.Count) * 100))
        Next
    End Sub

    ''' <summary>
    ''' Same flow as confirmare_bw, with a modifVehicul element that carries the change moment, the
    ''' vehicle number and the optional trailers and remarks.
    ''' </summary>
    Private Sub modificare_bw(sender As Object, e As DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        For i = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("sel").Value Then
                Dim t As proces.oTr = trs(DataGridView1.Rows(i).Cells(0).Value)
                Dim ms As New System.IO.MemoryStream
                Dim xtw As New Xml.XmlTextWriter(ms, New System.Text.UTF8Encoding(False))
                xtw.Formatting = Xml.Formatting.Indented
                xtw.WriteStartDocument()
                xtw.WriteStartElement("eTransport", "")
                xtw.WriteAttributeString("xmlns", "mfp:anaf:dgti:eTransport:declaratie:v2")
                xtw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                xtw.WriteAttributeString("codDeclarant", t.cui)
                Dim strRef As String = frefmodificare.Text
                If strRef = "" Then strRef = t.tr_ref
                If strRef <> "" Then xtw.WriteAttributeString("refDeclarant", strRef)
                If declPostAvarie.Checked Then xtw.WriteAttributeString("declPostAvarie", "D")
                xtw.WriteStartElement("modifVehicul", "")
                xtw.WriteAttributeString("uit", t.recip_uit)
                ' The date comes from one picker and the time of day from the other, written
                ' without a time zone. For example, a chosen day with 14:30 becomes that day
                ' followed by "T14:30:00".
                xtw.WriteAttributeString("dataModificare", (fdatamodificare.Value.Date + ftimpmodificare.Value.TimeOfDay).ToString("yyyy-MM-ddTHH:mm:ss"))
                xtw.WriteAttributeString("nrVehicul", fnrvehicul.Text)
                If fnrremorca1.Text <> "" Then xtw.WriteAttributeString("nrRemorca1", fnrremorca1.Text)
                If fnrremorca2.Text <> "" Then xtw.WriteAttributeString("nrRemorca2", fnrremorca2.Text)
                If fobsmodificare.Text <> "" Then xtw.WriteAttributeString("observatii", fobsmodificare.Text)
                xtw.WriteEndElement()
                xtw.WriteEndElement()
                xtw.WriteEndDocument()
                xtw.Flush()

                Dim bucket As New MongoDB.Driver.GridFS.GridFSBucket(pr.db)
                Dim cltrs As MongoDB.Driver.IMongoCollection(Of proces.oTr) = pr.db.GetCollection(Of proces.oTr)("tr")
                Dim tr As New proces.oTr With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .cui = t.cui, .firma = t.firma,
                    .filename = "modificare_" & t.recip_uit, .nou = False, .firma_p = t.firma_p, .firma_t = t.firma_t,
                    .tr_ref = strRef, .tr_tipop = t.tr_tipop, .tr_data = t.tr_data.toRomanianTime, .stare_text = "Așteaptă analiza RASP",
                    .time_stop = Date.Now.AddHours(1), .usn = pr.myUsername}
                ms.Position = 0
                tr.file_XML = bucket.UploadFromStream(tr._id.ToString & "_tran.xml", ms)
                tr.file_hash = pr.gethash(ms)
                ms.Close()
                cltrs.InsertOne(tr)
            End If
            bgw.ReportProgress(CInt(((i + 1) / DataGridView1.Rows.Count) * 100))
        Next
    End Sub

    ''' <summary>
    ''' Same flow as confirmare_bw. The stergere element carries only the record's recip_uit.
    ''' </summary>
    Private Sub stergere_bw(sender As Object, e As DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        For i = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("sel").Value Then
                Dim t As proces.oTr = trs(DataGridView1.Rows(i).Cells(0).Value)
                Dim ms As New System.IO.MemoryStream
                Dim xtw As New Xml.XmlTextWriter(ms, New System.Text.UTF8Encoding(False))
                xtw.Formatting = Xml.Formatting.Indented
                xtw.WriteStartDocument()
                xtw.WriteStartElement("eTransport", "")
                xtw.WriteAttributeString("xmlns", "mfp:anaf:dgti:eTransport:declaratie:v2")
                xtw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                xtw.WriteAttributeString("codDeclarant", t.cui)
                Dim strRef As String = frefstergere.Text
                If strRef = "" Then strRef = t.tr_ref
                If strRef <> "" Then xtw.WriteAttributeString("refDeclarant", strRef)
                If declPostAvarie.Checked Then xtw.WriteAttributeString("declPostAvarie", "D")
                xtw.WriteStartElement("stergere", "")
                xtw.WriteAttributeString("uit", t.recip_uit)
                xtw.WriteEndElement()
                xtw.WriteEndElement()
                xtw.WriteEndDocument()
                xtw.Flush()

                Dim bucket As New MongoDB.Driver.GridFS.GridFSBucket(pr.db)
                Dim cltrs As MongoDB.Driver.IMongoCollection(Of proces.oTr) = pr.db.GetCollection(Of proces.oTr)("tr")
                Dim tr As New proces.oTr With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .cui = t.cui, .firma = t.firma,
                    .filename = "stergere_" & t.recip_uit, .nou = False, .firma_p = t.firma_p, .firma_t = t.firma_t,
                    .tr_ref = strRef, .tr_tipop = t.tr_tipop, .vehicul = t.vehicul, .tr_data = t.tr_data.toRomanianTime, .stare_text = "Așteaptă analiza RASP",
                    .time_stop = Date.Now.AddHours(1), .usn = pr.myUsername}
                ms.Position = 0
                tr.file_XML = bucket.UploadFromStream(tr._id.ToString & "_tran.xml", ms)
                tr.file_hash = pr.gethash(ms)
                ms.Close()
                cltrs.InsertOne(tr)
            End If
            bgw.ReportProgress(CInt(((i + 1) / DataGridView1.Rows.Count) * 100))
        Next
    End Sub


    ''' <summary>
    ''' Raised on the UI thread, so the progress bar can be set directly.
    ''' </summary>
    Sub trimite_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Closes the dialog whether or not the worker failed. Rows processed before an error keep
    ''' their uploaded file and inserted record.
    ''' </summary>
    Private Sub trimite_ready(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        btntrimite.Enabled = True
        pgr.Visible = False
        If e.Error IsNot Nothing Then Form1.pr.probleme(e.Error.Message)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each warning icon shows its own Tag text as a tooltip, which explains the rule its field
    ''' broke.
    ''' </summary>
    Private Sub vf_MouseHover(sender As Object, e As EventArgs) Handles vfobsmodificare.MouseHover, vfnrvehicul.MouseHover, vfnrremorca1.MouseHover, vfnrremorca2.MouseHover, vfobsconfirmare.MouseHover, vfrefconfirmare.MouseHover, vfrefmodificare.MouseHover, vfrefstergere.MouseHover
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, sender.Tag)
    End Sub

End Class
