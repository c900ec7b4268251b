' Handles the context-menu actions of a transport grid and an SPV grid (DataGridView2) on this
' form, writing changes straight to the MongoDB collections "tr" and "sp". Most actions then
' redraw the grid through showtabel(False). Bulk actions re-run the query built from myFiltersTr,
' mySortTr and pr.myLimit to collect document ids, so they act on the documents that query returns
' at click time. Single-row transport actions use the record held in myClickTr. The SPV click
' handler loads myClickSp from the database and uses it to choose which menu items are shown
' before opening the menu. Printing runs on a BackgroundWorker, and a tools menu keeps grid column
' visibility and the default sort in step with its check marks.
Imports System.ComponentModel
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports proces

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps a record's stare_tip to a retry state and persists it; for example stare_tip 13 becomes
    ''' 3 with text "Așteaptă transmiterea", and 31 becomes 4. Codes 0, 2, 3, 4 and 5 are not reset
    ''' to a different code, and any code outside the listed cases leaves change False, so nothing
    ''' is written.
    ''' </summary>
    Public Sub tr_retry(myTr As oTr)
        Dim change As Boolean = True
        Select Case myTr.stare_tip
            Case 10
                myTr.stare_tip = 0
                myTr.stare_text = "Analiză fișier"
            Case 12
                myTr.stare_tip = 2
                myTr.stare_text = "Așteaptă verificarea"
            Case 3, 13, 14
                myTr.stare_tip = 3
                myTr.stare_text = "Așteaptă transmiterea"
            Case 4, 31
                myTr.stare_tip = 4
                myTr.stare_text = "Așteaptă starea"
            Case 5, 32
                myTr.stare_tip = 5
                myTr.stare_text = "Așteaptă răspuns"
            Case Else
                change = False
        End Select

        If change Then
            ' Only the id-matched document is updated: time_start is set to now, time_stop to one
            ' day later, and stare_tip and stare_text take the values already changed on myTr in
            ' memory, so the object and the document agree.
            pr.db.GetCollection(Of oTr)("tr").UpdateOne(Builders(Of oTr).Filter.Eq(Of ObjectId)("_id", myTr._id), Builders(Of oTr).Update.Set(Of Date)("time_start", Date.Now).Set("time_stop", Date.Now.AddDays(1)).Set("stare_tip", myTr.stare_tip).Set("stare_text", myTr.stare_text))
        End If
    End Sub
    ''' <summary>
    ''' Both menu items share this handler; sender is Object, so sender.Name is resolved late and
    ''' picks the branch.
    ''' </summary>
    Private Sub TrMarcheazaLista_Click(sender As Object, e As EventArgs) Handles TrMarcheazaNouLista.Click, TrMarcheazaVazutLista.Click
        Dim tblTr As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
        Select Case sender.Name
            Case Is = "TrMarcheazaNouLista"
                Dim id_list As New List(Of ObjectId)
                ' The ids come from the same filter, sort and limit query, so only the first
                ' pr.myLimit matching documents in that order are flagged. If the query returns
                ' nothing, the $in filter gets an empty list and matches no document.
                Dim rows = tblTr.Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
                For Each row In rows
                    id_list.Add(row._id)
                Next
                tblTr.UpdateMany(Builders(Of oTr).Filter.In(Of ObjectId)("_id", id_list), Builders(Of oTr).Update.Set(Of Boolean)("nou", True))
            Case Is = "TrMarcheazaVazutLista"
                Dim id_list As New List(Of ObjectId)
                Dim rows = tblTr.Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
                For Each row In rows
                    id_list.Add(row._id)
                Next
                tblTr.UpdateMany(Builders(Of oTr).Filter.In(Of ObjectId)("_id", id_list), Builders(Of oTr).Update.Set(Of Boolean)("nou", False))
        End Select
        ' The grid is reloaded so the changed nou flags show up.
        showtabel(False)
    End Sub

    ''' <summary>
    ''' Four menu items share this handler: the list variants touch only the ids the current query
    ''' returns, and the "Toate" variants touch the whole collection after a Yes/No confirmation.
    ''' </summary>
    Private Sub TrAscundeLista_Click(sender As Object, e As EventArgs) Handles TrAscundeLista.Click, TrAscundeToate.Click, TrArataLista.Click, TrArataToate.Click
        Dim tblTr As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
        Select Case sender.Name
            Case Is = "TrAscundeLista"
                Dim id_list As New List(Of ObjectId)
                Dim rows = tblTr.Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
                For Each row In rows
                    id_list.Add(row._id)
                Next
                tblTr.UpdateMany(Builders(Of oTr).Filter.In(Of ObjectId)("_id", id_list), Builders(Of oTr).Update.Set(Of Boolean)("hide", True))
            Case Is = "TrAscundeToate"
                If MessageBox.Show("Ascunde toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' Filter.Empty matches every document in "tr", ignoring myFiltersTr.
                    tblTr.UpdateMany(Builders(Of oTr).Filter.Empty, Builders(Of oTr).Update.Set(Of Boolean)("hide", True))
                End If
            Case Is = "TrArataLista"
                Dim id_list As New List(Of ObjectId)
                Dim rows = tblTr.Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
                For Each row In rows
                    id_list.Add(row._id)
                Next
                tblTr.UpdateMany(Builders(Of oTr).Filter.In(Of ObjectId)("_id", id_list), Builders(Of oTr).Update.Set(Of Boolean)("hide", False))
            Case Is = "TrArataToate"
                If MessageBox.Show("Arată toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    tblTr.UpdateMany(Builders(Of oTr).Filter.Empty, Builders(Of oTr).Update.Set(Of Boolean)("hide", False))
                End If
        End Select
        showtabel(False)
    End Sub
    ''' <summary>
    ''' The button stays disabled until TrTiparesteToate_ready runs, which keeps a second print run
    ''' from starting while one is in progress.
    ''' </summary>
    Private Sub TrTiparesteToate_Click(sender As Object, e As EventArgs) Handles TrTiparesteToate.Click
        If MessageBox.Show("Tipărește toate transporturile care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            TrTiparesteToate.Enabled = False
            Dim bw As New BackgroundWorker
            AddHandler bw.DoWork, AddressOf TrTiparesteToate_bw
            AddHandler bw.RunWorkerCompleted, AddressOf TrTiparesteToate_ready
            ' DoWork runs on a thread-pool thread. RunWorkerCompleted is raised back on the UI
            ' thread that started the worker, which is why the button is re-enabled only in the
            ' completion handler.
            bw.RunWorkerAsync()
        End If
    End Sub

    Private Sub TrTiparesteToate_bw(sender As Object, e As DoWorkEventArgs)
        Dim filter = myFiltersTr
        ' The rows are read fresh from the database with the filter, sort and limit in effect when
        ' the worker starts, and they are printed one by one in that order.
        Dim rows As List(Of oTr) = pr.db.GetCollection(Of oTr)("tr").Find(filter).Sort(mySortTr).Limit(pr.myLimit).ToList
        For Each row In rows
            pr.print_transport(row)
        Next
    End Sub

    Private Sub TrTiparesteToate_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        TrTiparesteToate.Enabled = True
        ' An exception thrown while printing stops the remaining rows and reaches this handler as
        ' e.Error; its message is passed to pr.probleme.
        If e.Error IsNot Nothing Then
            pr.probleme("Tipărirea transporturilor a fost întreruptă: " & e.Error.Message)
        End If
    End Sub

    Private Sub TrVizibilitate_Click(sender As Object, e As EventArgs) Handles TrVizibilitate.Click
        ' Flips hide on the in-memory record first, then writes that same value, so repeated
        ' clicks alternate between hidden and shown.
        myClickTr.hide = Not myClickTr.hide
        pr.db.GetCollection(Of oTr)("tr").UpdateOne(Builders(Of oTr).Filter.Eq(Of ObjectId)("_id", myClickTr._id), Builders(Of oTr).Update.Set(Of Boolean)("hide", myClickTr.hide))
        showtabel(False)
    End Sub

    Private Sub TrRaport_Click(sender As Object, e As EventArgs) Handles TrRaport.Click
        Dim frm As Dialog13 = New Dialog13 With {.tip = "ETR"}
        frm.ShowDialog()
    End Sub

    Private Sub TrCopiazaUit_Click(sender As Object, e As EventArgs) Handles TrCopiazaUit.Click
        Try
            ' Clipboard.SetText throws on an empty or null string, or when the clipboard is busy;
            ' those exceptions are caught and their message goes to pr.probleme.
            Clipboard.SetText(myClickTr.recip_uit)
        Catch ex As Exception
            pr.probleme(ex.Message)
        End Try
    End Sub

    Private Sub TrActiune_Click(sender As Object, e As EventArgs) Handles TrConfirmare.Click, TrModificare.Click, TrStergere.Click, TrConfirmare1.Click, TrModificare1.Click, TrStergere1.Click
        ' index picks the dialog tab: 0 for Confirmare, 1 for Modificare and 2 for Stergere. The
        ' plain items pass Nothing as myTr, while the items ending in "1" pass the clicked record.
        ' A name that matches no case keeps index 0 and myTr unset.
        Dim index As Integer = 0
        Dim frm As Dialog25 = New Dialog25
        Select Case sender.name
            Case Is = "TrConfirmare"
                frm.myTr = Nothing
            Case Is = "TrModificare"
                index = 1
                frm.myTr = Nothing
            Case Is = "TrStergere"
                index = 2
                frm.myTr = Nothing
            Case Is = "TrConfirmare1"
                frm.myTr = myClickTr
            Case Is = "TrModificare1"
                index = 1
                frm.myTr = myClickTr
            Case Is = "TrStergere1"
                index = 2
                frm.myTr = myClickTr
        End Select
        ' The tab is selected before ShowDialog, so the modal dialog opens on it.
        frm.DotNetBarTabcontrol1.SelectedIndex = index
        frm.ShowDialog()
    End Sub
    Private Sub DataGridView2_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView2.MouseClick
        Dim mousehit As DataGridView.HitTestInfo = DataGridView2.HitTest(e.X, e.Y)
        ' Only a left click on a data cell opens the SPV menu; a left click on a header is handled
        ' by the second block below.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso mousehit.Type = DataGridViewHitTestType.Cell Then
            mycell = New Point(mousehit.RowIndex, mousehit.ColumnIndex)
            Dim tblSp As IMongoCollection(Of oSp) = pr.db.GetCollection(Of oSp)("sp")
            ' Column 0 of the row holds the document's ObjectId as text. New ObjectId throws if
            ' that text is not a valid id, and FirstOrDefault returns Nothing when no document
            ' matches, which the next line handles by leaving without a menu.
            myClickSp = tblSp.Find(Builders(Of oSp).Filter.Eq(Of ObjectId)("_id", New ObjectId(DataGridView2.Rows(mousehit.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
            If IsNothing(myClickSp) Then Exit Sub
            ' Opening, printing, emailing, exporting and marking as new are enabled only for
            ' records whose stare_tip is 20. Retry is offered only when stare_tip is not 20, 21 or
            ' 22.
            DeschideDoc.Enabled = (myClickSp.stare_tip = 20)
            DeschideAtasament.Visible = (myClickSp.file_att <> pr.Object0)
            Select Case myClickSp.att_ext
                Case Is = "pdf"
                    DeschideAtasament.Image = My.Resources.pdf
                Case Is = "zip"
                    DeschideAtasament.Image = My.Resources.folder_pg
            End Select
            TiparesteSPV.Enabled = DeschideDoc.Enabled

            SpvMarcheazaCaNou.Visible = (myClickSp.stare_tip = 20 AndAlso myClickSp.nou = False)
            SpvMarcheazaCaNou.Text = "Marchează ca " & If(myClickSp.nou, "văzut", "nou")
            TransmiteEmailSPV.Enabled = (myClickSp.stare_tip = 20)
            SpExport.Enabled = (myClickSp.stare_tip = 20)

            ' Extra items appear only when stare_tip is 20 and the detalii text contains one of
            ' the listed phrases; the F4109 check is case-insensitive only for "notificare amef".
            spvOP_tsmenu.Visible = ((myClickSp.detalii.Contains("Obligatii de plata") Or myClickSp.detalii.Contains("Decizii de calcul accesorii") Or myClickSp.detalii.Contains("Somatii si Titluri executorii") Or myClickSp.detalii.Contains("Decizie de impunere anuala")) AndAlso myClickSp.stare_tip = 20)
            SpvCerereDeCompensare.Visible = (myClickSp.detalii.Contains("Document Fisa Rol") AndAlso myClickSp.stare_tip = 20)
            SpvGenereazaF4109.Visible = ((myClickSp.detalii.Contains("4109") Or myClickSp.detalii.ToLower.Contains("notificare amef")) AndAlso myClickSp.stare_tip = 20)
            IncearcaDinNouSPV.Visible = (myClickSp.stare_tip <> 20 AndAlso myClickSp.stare_tip <> 21 AndAlso myClickSp.stare_tip <> 22)

            If myClickSp.hide Then
                spvVizibilitate.Image = My.Resources.eye
                spvVizibilitate.Text = "Arată în listă"
            Else
                spvVizibilitate.Image = My.Resources.eyebar
                spvVizibilitate.Text = "Ascunde din listă"
            End If
            ' Deletion is allowed when pr.modpasiv is 0, or for any record whose stare_tip is not
            ' 20.
            StergeSPV.Enabled = (pr.modpasiv = 0 Or (myClickSp.stare_tip <> 20))
            ' Both search items are hidden and the colour reset first, so a column without a
            ' search case leaves them hidden.
            SpvCauta.Visible = False
            SpvCautaLu.Visible = False
            SpvCauta.ForeColor = DefaultForeColor
            Dim txt As String = DataGridView2.Rows(mousehit.RowIndex).Cells(mousehit.ColumnIndex).Value.ToString
            ' A search is offered only for single-line cell text under 80 characters. Text columns
            ' shorten the label: a 15-character value shows its first 10 characters followed by
            ' "…".
            If txt.Length < 80 AndAlso txt.IndexOf(Environment.NewLine) = -1 Then
                Select Case DataGridView2.Columns(mousehit.ColumnIndex).Name
                    Case Is = "spfirma", "spcui", "sptip", "spdetalii", "spstare_text", "spintrebare", "spanafId", "spsolicitare", "spusn"
                        If txt.Length > 10 Then txt = txt.Substring(0, 10) & "…"
                        SpvCauta.Text = "Caută " & txt
                        SpvCauta.Visible = True
                    Case "spdata", "spdescarcat", "spsolicitat"
                        SpvCauta.Text = "Caută " & txt
                        SpvCauta.Visible = True
                        If txt.Length > 0 Then
                            ' The date text is read by position: characters 1–4 are taken as the
                            ' year and characters 6–7 as a month number passed to numeluni. Text
                            ' with "03" in that position produces "Caută " followed by numeluni(3)
                            ' and the year. Empty text skips this step.
                            SpvCautaLu.Text = "Caută " & numeluni(CInt(txt.Substring(5, 2))) & " " & txt.Substring(0, 4)
                            SpvCautaLu.Visible = True
                        End If
                    Case "spemail_sp_stare"
                        SpvCauta.ForeColor = Color.Magenta
                        SpvCauta.Text = "Caută"
                        SpvCauta.Visible = True
                        ' A "●" in the cell text selects "trimis email"; otherwise the label says
                        ' "fără email". email_sp_stare 1 then appends " eroare", 2 appends " fără
                        ' eroare", and other values add nothing.
                        If txt.Contains("●") Then
                            SpvCauta.Text &= " trimis email"
                        Else
                            SpvCauta.Text &= " fără email"
                        End If
                        If myClickSp.email_sp_stare = 1 Then SpvCauta.Text &= " eroare"
                        If myClickSp.email_sp_stare = 2 Then SpvCauta.Text &= " fără eroare"
                    Case "spplati"
                        If txt.Length = 0 Then txt = "inexistente"
                        SpvCauta.ForeColor = Color.Magenta
                        SpvCauta.Text = "Caută plăți " & txt
                        SpvCauta.Visible = True
                        ' The email and SMS payment states each append their own suffix
                        ' independently, so both can add text to the same label.
                        If myClickSp.email_pl_stare = 1 Then SpvCauta.Text &= " eroare"
                        If myClickSp.email_pl_stare = 2 Then SpvCauta.Text &= " fără eroare"
                        If myClickSp.sms_pl_stare = 1 Then SpvCauta.Text &= " eroare"
                        If myClickSp.sms_pl_stare = 2 Then SpvCauta.Text &= " fără eroare"
                End Select
            End If
            MenuSpv.Show(DataGridView2, New Point(e.X, e.Y))
        End If
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso mousehit.Type = DataGridViewHitTestType.ColumnHeader AndAlso DataGridView2.Columns(mousehit.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
            ' The sort is cleared only when the header click lands within 2 pixels (Euclidean) of
            ' mspt. An offset of (1,1) gives about 1.41 and passes, while (2,0) gives exactly 2
            ' and does not. Because a Point compared with Nothing is Point.Empty, an mspt of (0,0)
            ' never passes.
            If mspt <> Nothing AndAlso Math.Sqrt(Math.Abs(mspt.X - e.X) ^ 2 + Math.Abs(mspt.Y - e.Y) ^ 2) < 2 Then
                tbsort_Change(DataGridView2.Columns(mousehit.ColumnIndex).Name, SortOrder.None)
                showtabel(False)
            End If
        End If
    End Sub

    Private Sub SpAfisareColoane_Click(sender As Object, e As EventArgs) Handles SpAfisareColoane.Click
        ' The check marks are copied from the grid's current column visibility before the menu
        ' opens, so the menu reflects the grid as it is.
        v_spcui.Checked = DataGridView2.Columns("spcui").Visible
        v_spdescarcat.Checked = DataGridView2.Columns("spdescarcat").Visible
        v_sptip.Checked = DataGridView2.Columns("sptip").Visible
        v_spanafId.Checked = DataGridView2.Columns("spanafId").Visible
        v_spsolicitare.Checked = DataGridView2.Columns("spsolicitare").Visible
        v_spsolicitat.Checked = DataGridView2.Columns("spsolicitat").Visible
        v_spintrebare.Checked = DataGridView2.Columns("spintrebare").Visible
        v_spemail_sp_stare.Checked = DataGridView2.Columns("spemail_sp_stare").Visible
        v_spusn.Checked = DataGridView2.Columns("spusn").Visible
        v_spplati.Checked = DataGridView2.Columns("spplati").Visible

        ' The default-sort item is checked only when myfsort has an "sp" entry sorting sp_id in
        ' descending order, the same setting that spvOrdonareImplicita_Click applies.
        SpOrdonareImplicita.Checked = (myfsort.ContainsKey("sp") AndAlso myfsort("sp").col = "sp_id" AndAlso myfsort("sp").ord = SortOrder.Descending)
        ' The menu opens 22 pixels below the top-left corner of spvbtninstrumente.
        spvMenuTbl.Show(spvbtninstrumente, New Point(0, 22), ToolStripDropDownDirection.BelowRight)
    End Sub

    ''' <summary>
    ''' One handler serves all ten items and reapplies every check state, so the grid matches the
    ''' menu whichever item was clicked.
    ''' </summary>
    Private Sub spvTblToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles v_spcui.Click, v_spanafId.Click, v_spemail_sp_stare.Click, v_spsolicitare.Click, v_sptip.Click, v_spplati.Click, v_spdescarcat.Click, v_spusn.Click, v_spintrebare.Click, v_spsolicitat.Click
        DataGridView2.Columns("spcui").Visible = v_spcui.Checked
        DataGridView2.Columns("spdescarcat").Visible = v_spdescarcat.Checked
        DataGridView2.Columns("sptip").Visible = v_sptip.Checked
        DataGridView2.Columns("spanafId").Visible = v_spanafId.Checked
        DataGridView2.Columns("spsolicitare").Visible = v_spsolicitare.Checked
        DataGridView2.Columns("spsolicitat").Visible = v_spsolicitat.Checked
        DataGridView2.Columns("spintrebare").Visible = v_spintrebare.Checked
        DataGridView2.Columns("spemail_sp_stare").Visible = v_spemail_sp_stare.Checked
        DataGridView2.Columns("spplati").Visible = v_spplati.Checked
        DataGridView2.Columns("spusn").Visible = v_spusn.Checked
    End Sub

    Private Sub spvReseteazaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpReseteazaColoane.Click
        ' The ten columns the menu toggles are passed False, and spfirma, spdata, spdetalii and
        ' spstare_text, which the menu does not list, are passed True, each with a number.
        pr.tbl_col("spfirma", 120, True)
        pr.tbl_col("spcui", 56, False)
        pr.tbl_col("spdata", 63, True)
        pr.tbl_col("spdescarcat", 93, False)
        pr.tbl_col("sptip", 70, False)
        pr.tbl_col("spdetalii", 200, True)
        pr.tbl_col("spstare_text", 175, True)
        pr.tbl_col("spanafId", 65, False)
        pr.tbl_col("spsolicitare", 75, False)
        pr.tbl_col("spsolicitat", 93, False)
        pr.tbl_col("spintrebare", 150, False)
        pr.tbl_col("spemail_sp_stare", 50, False)
        pr.tbl_col("spplati", 50, False)
        pr.tbl_col("spusn", 100, False)
        spvMenuTbl.Close()
    End Sub

    Private Sub spvOrdonareImplicita_Click(sender As Object, e As EventArgs) Handles SpOrdonareImplicita.Click
        ' Sets sp_id descending, clears the search text and calls fsearch_LostFocus directly, so
        ' the grid is refreshed with the empty search without waiting for a focus change.
        tbsort_Change("sp_id", SortOrder.Descending)
        spvMenuTbl.Close()
        spfsearch.Text = ""
        fsearch_LostFocus(spfsearch, EventArgs.Empty)
    End Sub

End Class
