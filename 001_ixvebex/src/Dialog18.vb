' Lets the user email invoices that have a stored XML or ZIP file, either checked one by one among
' a single client's invoices or all invoices in the main list at once. Load fills the fas
' dictionary and the sels id list. With a client, the grid and recalcul keep sels in step with the
' checkboxes; without one, every invoice is selected and sending starts at once. emails_bw runs on
' a BackgroundWorker and groups the selected invoices into messages by client and address,
' attaching the ZIP and a PDF built from the XML and uploaded to GridFS. emails_ready then passes
' the messages in drs to Dialog22, deletes the uploaded PDFs if that dialog is cancelled, and
' closes the form.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports proces
Public Class Dialog18
    Public myFa As oFa = Nothing ' daca se doreste trimiterea en masa toate facturile
    Public myCf As oCf = Nothing ' daca se doreste trimiterea en masa dirijata spre un client anume
    ''' <summary>
    ''' Invoices with a stored file, keyed by the invoice id as text; emails_bw reads this together
    ''' with sels.
    ''' </summary>
    Public fas As New Dictionary(Of String, oFa)
    ''' <summary>
    ''' Ids of the invoices to send: rebuilt by recalcul from the grid, or filled with every key of
    ''' fas when no client is set.
    ''' </summary>
    Public sels As New List(Of String)

    Private Sub Dialog18_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' formularul la prima deschidere
        fas.Clear()

        Dim lfa As List(Of oFa)
        ' A single invoice in myFa sets myCf to its client, so the grid opens for that client with
        ' that invoice pre-checked; if no client has that id, myCf becomes Nothing and the whole
        ' list is sent as below.
        If Not IsNothing(myFa) Then ' trimiterea pe email a tuturor facturilor dintr-o data ca filtru, NU trimiterea unei facturi anume
            Dim cocf = Form1.pr.db.GetCollection(Of oCf)("cf")
            myCf = cocf.Find(Builders(Of oCf).Filter.Eq("_id", myFa.cui)).FirstOrDefault
        End If
        ' Reuses the main form's current filter, sort and row limit, so only invoices visible in
        ' its list are candidates.
        lfa = Form1.pr.db.GetCollection(Of oFa)("fa").Find(Form1.myFiltersFa).Sort(Form1.mySortFa).Limit(Form1.pr.myLimit).ToList
        If Not IsNothing(myCf) Then
            fnume.Text = myCf.firma ' aici se pune indicatie despre client
            Dim i As Integer = 0
            For Each f As oFa In lfa
                If f.cui = myCf._id Then
                    ' Invoices with neither an XML nor a ZIP file are left out, since there would
                    ' be nothing to attach.
                    If f.file_XML <> Form1.pr.Object0 Or f.file_ZIP <> Form1.pr.Object0 Then
                        fas.Add(f._id.ToString, f)
                        ' i counts only added rows, so each insert lands at the end and the grid
                        ' keeps the sort order of lfa.
                        DataGridView1.Rows.Insert(i)
                        DataGridView1.Rows.Item(i).Cells("id").Value = f._id.ToString
                        DataGridView1.Rows.Item(i).Cells("sel").Value = Not IsNothing(myFa) AndAlso myFa._id = f._id
                        DataGridView1.Rows.Item(i).Cells("firma_f").Value = f.firma_f
                        DataGridView1.Rows.Item(i).Cells("firma_c").Value = f.firma_c
                        DataGridView1.Rows.Item(i).Cells("data").Value = f.fact_data.toRomanianTime.ToString("yyyy-MM-dd")
                        DataGridView1.Rows(i).DefaultCellStyle.BackColor = Form1.tabelrowcolor(f.stare_tip, f.hide, f.nou)
                        DataGridView1.Rows(i).DefaultCellStyle.ForeColor = Form1.tabelrowfore(f.hide)
                        i = i + 1
                    End If
                End If
            Next
            ' Sets the initial count, Panel2 state and header checkbox from the pre-checked rows.
            recalcul()
        Else ' nu exista client
            For Each f As oFa In lfa
                If f.file_XML <> Form1.pr.Object0 Or f.file_ZIP <> Form1.pr.Object0 Then
                    fas.Add(f._id.ToString, f)
                    sels.Add(f._id.ToString)
                End If
            Next
            ' Without a client there is no picking: the grid is hidden, the form shrinks, and
            ' sending starts inside Load, with emails_ready closing the form when done.
            DataGridView1.Visible = False
            headcb.Visible = False
            fnume.Text = "Toate documentele vizibile în listă"
            Me.Width = 192
            btnemail_Click(btnemail, System.EventArgs.Empty)
        End If
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Grid size tracks the form size minus fixed margins of 204 pixels wide and 90 high.
        DataGridView1.Width = Me.Width - 204
        DataGridView1.Height = Me.Height - 90
    End Sub

    ''' <summary>
    ''' Rebuilds sels from the checked rows and updates the file count, Panel2 and the tri-state
    ''' header; does nothing without a client, so the sels filled in Load is kept.
    ''' </summary>
    Private Sub recalcul()
        ' determina randurile selectate
        ' actualizeaza indicatorul de total
        If Not IsNothing(myCf) Then
            Dim num As Integer = 0
            sels.Clear()
            For i = 0 To DataGridView1.Rows.Count - 1
                If DataGridView1.Rows(i).Cells("sel").Value Then
                    ' Cell 0 is read as the invoice id, so the id column must stay first in the
                    ' grid.
                    sels.Add(DataGridView1.Rows(i).Cells.Item(0).Value)
                    num = num + 1
                    Dim f As oFa = fas.Item(DataGridView1.Rows(i).Cells.Item(0).Value)
                End If
            Next
            fsum.Text = num & " fișiere"
            Panel2.Enabled = num > 0
            ' actualizare checkbox antet tabel
            If DataGridView1.Rows.Count > 0 Then
                ' Example: with 3 rows, 1 checked gives Indeterminate, 3 give Checked and 0 give
                ' Unchecked; an empty grid leaves the header unchanged.
                If num = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
                If num = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
                If (num > 0 AndAlso num < DataGridView1.Rows.Count) Then
                    headcb.CheckState = CheckState.Indeterminate
                End If
            End If
            ' end actualizare checkbox antet tabel
        End If
    End Sub
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim ht As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Only a left click on column index 1, the sel column, toggles a row, and never while the
        ' worker runs, so sels cannot change under emails_bw.
        If e.Button = MouseButtons.Left AndAlso ht.Type = DataGridViewHitTestType.Cell AndAlso ht.ColumnIndex = 1 AndAlso (IsNothing(bgw) OrElse Not bgw.IsBusy) Then
            DataGridView1.Rows(ht.RowIndex).Cells.Item("sel").Value = Not DataGridView1.Rows(ht.RowIndex).Cells.Item("sel").Value
            recalcul()
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' deselectare fortata
        DataGridView1.ClearSelection()
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If Not IsNothing(bgw) AndAlso bgw.IsBusy Then Exit Sub
        ' From Unchecked or Indeterminate the header goes to Checked, and from Checked to
        ' Unchecked; every row then copies the header's new Checked value.
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If
        For i = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(i).Cells.Item("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub

    ''' <summary>
    ''' Last (row, column) under the mouse, so the tooltip is rebuilt only when the pointer enters
    ''' another cell.
    ''' </summary>
    Dim lastcell = New Point(-1, -1)
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim s As String = ""
        Dim cell As Point = New Point(e.RowIndex, e.ColumnIndex)
        If cell <> lastcell Then
            ' A negative row index is the header row, which leaves s empty and removes any
            ' tooltip.
            If e.RowIndex >= 0 Then
                Dim v As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                s = Form1.dgvtext(v)
            End If
            If s = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, s)
            End If
            lastcell = cell
        End If
    End Sub

    Private Sub btnemail_Click(sender As System.Object, e As System.EventArgs) Handles btnemail.Click
        btnemail.Enabled = False ' blocare buton
        pgr.Visible = True
        ' A new worker is made for every send and gets Form1.pr as its argument; it still reads
        ' fas, sels and myCf directly from this form.
        bgw = New System.ComponentModel.BackgroundWorker
        AddHandler bgw.DoWork, AddressOf emails_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf emails_ready
        AddHandler bgw.ProgressChanged, AddressOf emails_ProgressChanged
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    Public Sub emails_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    Dim drs As New List(Of Dialog22.oDr)
    Private Sub emails_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The bar stays in Marquee style while the result is handled and returns to Continuous
        ' before the form closes.
        pgr.Style = ProgressBarStyle.Marquee
        If Not IsNothing(e.Error) Then
            Form1.pr.probleme(e.Error.Message)
        ElseIf Not e.Cancelled Then
            ' emailuri au fost puse in coada
            Dim cap As New Dialog22 With {
                .cat = "Email facturi",
                .drs = drs _
              }
            Dim rc = cap.ShowDialog()
            ' Cancelling Dialog22 deletes every PDF that emails_bw uploaded, as listed in dls; the
            ' invoices' own ZIP files are not in dls and are untouched.
            If rc = Windows.Forms.DialogResult.Cancel Then
                ' anulare = stergere fisiere atasate
                Dim bucket = New GridFSBucket(Form1.pr.db)
                For Each i In dls
                    bucket.DeleteAsync(i)
                Next
            End If
        End If
        ' dls is cleared on every outcome, including an error, and the form closes whichever
        ' branch ran.
        dls.Clear()
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True ' deblocare buton
        pgr.Visible = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' One message per key; with mySet.etcumul = 1 the invoice id is appended, so each invoice gets
    ''' its own message instead of sharing one per client and address.
    ''' </summary>
    Dim ets As New Dictionary(Of String, Dialog22.oDr) ' chei="cui:email". incrementari
    Dim dls As New List(Of ObjectId) ' lista de fisiere atasate
    Private bgw As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Runs on the worker thread: for each selected invoice it picks an address, adds attachments
    ''' and accumulates names and totals per message key, then fills each message's vars and
    ''' collects the messages in drs.
    ''' </summary>
    Private Sub emails_bw(ByVal sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = DirectCast(e.Argument, proces)
        Dim nr As Integer = 0 ' progress
        drs.Clear()
        ets.Clear() ' dictionar emailuri
        Dim myFSB As New GridFSBucket(pr.db)
        Dim furnizor_s As New Dictionary(Of String, List(Of String)) ' lista furnizor pentru fiecare rand de email
        Dim cumparator_s As New Dictionary(Of String, List(Of String)) ' lista cumparator pentru fiecare rand de email
        Dim tip_s As New Dictionary(Of String, List(Of String)) ' lista CRC (rolurile clientului) pentru fiecare rand de email
        Dim sum_s As New Dictionary(Of String, Decimal) ' suma tuturor facturilor pentru cui:email

        Dim cocf = pr.db.GetCollection(Of oCf)("cf")
        Dim cofa = pr.db.GetCollection(Of oFa)("fa")
        Dim cfs As New Dictionary(Of Long, oCf)
        ' Only active clients are loaded, keyed by _id, so invoices of inactive clients are
        ' skipped below.
        Dim lcf As List(Of oCf) = cocf.Find(Builders(Of oCf).Filter.Eq("activa", True)).ToList
        For Each cf In lcf
            cfs.Add(cf._id, cf)
        Next

        For Each itm In fas
            If cfs.ContainsKey(itm.Value.cui) AndAlso sels.Contains(itm.Key) Then ' daca am verificat clientul si factura era bifata
                Dim fa As oFa = itm.Value
                ' Changes tip on the oFa object held in fas, so the long name is what tip_s
                ' collects and what the contact rules are compared against.
                Select Case fa.tip
                    Case "T" : fa.tip = "Trimise"
                    Case "P" : fa.tip = "Primite"
                End Select
                ' For example, tip "T" gives the title "FACTURI TRIMISE", which is also the key
                ' into emailfi.
                Dim tit = "FACTURI " & fa.tip.ToUpper
                Dim adr As String = ""
                If cfs(fa.cui).ctrs.Count > 0 Then ' exista clienti definiti pe roluri => exista cel putin unul definit
                    ' The first matching rule wins. A blank type, partner 0, blank contract or
                    ' blank order each match anything, so specific rules must come before general
                    ' ones; if none matches, adr stays empty.
                    For Each crc As oCtr In cfs(fa.cui).ctrs
                        ' aceasta sectiune alege adresa de email a mesajului
                        ' lista ctr trebuie parcursa in ordinea de mai jos
                        If (crc.tip = fa.tip Or crc.tip = "") AndAlso (crc.cui_p = fa.cui_c Or crc.cui_p = fa.cui_f Or crc.cui_p = 0) AndAlso (fa.fact_ctr = crc.ctr Or crc.ctr = "") AndAlso (fa.fact_ord = crc.ord Or crc.ord = "") Then
                            adr = crc.email
                            Exit For
                        End If
                    Next
                Else
                    ' Without rules, a per-title address from emailfi takes precedence over the
                    ' client's general email.
                    adr = If(
                        cfs(fa.cui).emailfi.ContainsKey(tit),
                        cfs(fa.cui).emailfi.Item(tit),
                        cfs(fa.cui).email
                        )
                End If
                ' An empty address is dropped when sending the whole list but kept when sending
                ' for one client.
                If adr <> "" Or Not IsNothing(myCf) Then
                    Dim ky As String = fa.cui & ":" & adr
                    If pr.mySet.etcumul = 1 Then
                        ky = ky & ":" & fa._id.ToString
                    End If
                    If Not ets.ContainsKey(ky) Then ets.Add(ky, New Dialog22.oDr With {.cf = cfs(fa.cui), .dest = adr})
                    ' The attachment name comes from filepath_fa plus ".zip"; for the PDF the last
                    ' three characters are replaced, so "x.zip" becomes "x.pdf".
                    Dim att1 As String = pr.filepath_fa(fa, pr.mySet, "-") & ".zip"
                    ' The ZIP is attached by its existing GridFS id, with no new upload.
                    If fa.file_ZIP <> pr.Object0 Then
                        ets(ky).ats.Add(New oAtt With {._id = fa.file_ZIP, .file = att1})
                    End If
                    If fa.file_XML <> pr.Object0 Then
                        att1 = att1.Substring(0, att1.Length - 3) & "pdf" ' numele fisierului atasat se modifica
                        ' The PDF is built in memory from the stored XML and uploaded to GridFS
                        ' under the message's id; its new id goes into dls so that a cancel can
                        ' delete it.
                        Dim myPDF As exml = New exml(fa.file_XML, pr.db)
                        myPDF.myFa = fa
                        myPDF.buildFacturaPDF("")
                        Dim ix = myFSB.UploadFromStream(ets(ky)._id.ToString & "_factura.pdf", myPDF.ms)
                        myPDF.ms.Close()
                        ets(ky).ats.Add(New oAtt With {._id = ix, .file = att1})
                        dls.Add(ix)
                    End If
                    ' Per key the code keeps distinct supplier names, buyer names and types, the
                    ' running sum of fact_sum and the invoice ids.
                    If Not furnizor_s.ContainsKey(ky) Then furnizor_s.Add(ky, New List(Of String))
                    If Not cumparator_s.ContainsKey(ky) Then cumparator_s.Add(ky, New List(Of String))
                    If Not tip_s.ContainsKey(ky) Then tip_s.Add(ky, New List(Of String))
                    If Not sum_s.ContainsKey(ky) Then sum_s.Add(ky, 0)
                    If Not furnizor_s(ky).Contains(fa.firma_f) Then furnizor_s(ky).Add(fa.firma_f)
                    If Not cumparator_s(ky).Contains(fa.firma_c) Then cumparator_s(ky).Add(fa.firma_c)
                    If Not tip_s(ky).Contains(fa.tip) Then tip_s(ky).Add(fa.tip)
                    sum_s(ky) = sum_s(ky) + fa.fact_sum
                    ets(ky).ids.Add(fa._id)
                End If
            End If
            ' nr counts every invoice in fas, selected or not, so the bar reaches 100 at the end;
            ' for example, 1 of 3 reports 33.
            nr = nr + 1
            bgw.ReportProgress(nr / fas.Count * 100)
        Next
        ' legare detalii text in fiecare etichetă
        For Each x In ets
            ' Only messages with at least one attachment reach drs; SUM uses two decimals with
            ' group separators from the current culture.
            If x.Value.ats.Count > 0 Then
                x.Value.vars.Add("FURNIZOR", String.Join(", ", furnizor_s(x.Key)))
                x.Value.vars.Add("CUMPARATOR", String.Join(", ", cumparator_s(x.Key)))
                x.Value.vars.Add("TIP", String.Join(", ", tip_s(x.Key)))
                x.Value.vars.Add("SUM", sum_s(x.Key).ToString("N2"))
                drs.Add(x.Value)
            End If
        Next
    End Sub

End Class
