' Builds and handles the context menus of the transport grid DataGridView5. A left click on a cell
' loads the matching "tr" document from MongoDB into myClickTr and sets each menu item's
' visibility, enabled state and text from that document's fields before MenuTran is shown. The
' item handlers then act on myClickTr, so they depend on that click having run first. Bulk actions
' rerun the grid's own filter, sort and limit (myFiltersTr, mySortTr, pr.myLimit) and call
' showtabel(False) afterwards. Several handlers write the whole in-memory document back with
' ReplaceOne, which overwrites any changes stored in the database since the click.
Imports itx = iTextSharp.text
Imports itxp = iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.Core.Events
Imports SharpCompress
Imports System.ComponentModel
Imports System.IO.Compression

Partial Public Class Form1
   Inherits Form

   ''' <summary>
   ''' A left click on a cell opens the row menu. A left click on a programmatically sorted header
   ''' clears that column's sort, but only if the pointer is within 2 pixels of mspt.
   ''' </summary>
   Private Sub DataGridView5_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView5.MouseClick
      Dim hti As DataGridView.HitTestInfo = DataGridView5.HitTest(e.X, e.Y)
      If e.Button = MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell Then
         ' Row index goes into X and column index into Y, the reverse of Point's usual meaning.
         mycell = New Point(hti.RowIndex, hti.ColumnIndex)
         Dim coll As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
         ' Cell 0 holds the document id as text. If no document matches, FirstOrDefault yields
         ' Nothing, and the handler returns without showing the menu.
         myClickTr = coll.Find(Builders(Of oTr).Filter.Eq("_id", New ObjectId(DataGridView5.Rows(hti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
         If IsNothing(myClickTr) Then Return
         TrCopiazaUit.Visible = myClickTr.recip_uit <> ""
         TrActiuni.Visible = myClickTr.stare_tip = 20
         ' Reduces tr_data, converted through toRomanianTime, to local midnight so the checks
         ' below compare whole days. For a transport on the 10th, confirm and modify stay enabled
         ' while today is the 24th or earlier. Delete and correction stay enabled only while today
         ' is the 10th or earlier.
         Dim trdata As Date = New Date(myClickTr.tr_data.toRomanianTime.Year, myClickTr.tr_data.toRomanianTime.Month, myClickTr.tr_data.toRomanianTime.Day, 0, 0, 0, DateTimeKind.Local)
         TrConfirmare1.Enabled = trdata.AddDays(15) > Date.Today
         TrModificare1.Enabled = trdata.AddDays(15) > Date.Today
         TrStergere1.Enabled = trdata >= Date.Today
         TrCorectie.Enabled = trdata >= Date.Today
         ' Items that need the stored XML are enabled only when file_XML differs from pr.Object0;
         ' the PDF item also excludes states 0 and 10.
         TrDeschidePDF.Enabled = myClickTr.file_XML <> pr.Object0 AndAlso (myClickTr.stare_tip <> 0 AndAlso (myClickTr.stare_tip <> 10))
         TrDeschideXML.Enabled = myClickTr.file_XML <> pr.Object0
         TrTipareste.Enabled = myClickTr.file_XML <> pr.Object0
         TrMarcheazaCaNou.Visible = myClickTr.stare_tip = 20
         TrMarcheazaCaNou.Text = "Marchează ca " & If(myClickTr.nou, "văzut", "nou")
         TrModifica.Visible = myClickTr.ver = 2 AndAlso (myClickTr.stare_tip = 1 Or myClickTr.stare_tip = 12 Or myClickTr.stare_tip = 13)
         TrCopiazaDatele.Enabled = myClickTr.ver = 2 AndAlso myClickTr.file_XML <> pr.Object0
         TrExport.Enabled = myClickTr.file_XML <> pr.Object0
         ' Retry is hidden for states 20, 22 and 1.
         TrIncearcaDinNou.Visible = myClickTr.stare_tip <> 20 AndAlso myClickTr.stare_tip <> 22 AndAlso myClickTr.stare_tip <> 1
         TrPreia.Visible = myClickTr.stare_tip = 10 AndAlso myClickTr.usn <> pr.myUsername
         TrTransmiteEmail.Enabled = myClickTr.file_XML <> pr.Object0
         ' The menu object is reused between clicks, so this item is hidden first. Only states 12
         ' and 1 give it a label and show it again.
         TrIgnoraVerificarea.Visible = False
         If myClickTr.stare_tip = 12 Then
            TrIgnoraVerificarea.Text = "Continuă transmiterea"
            TrIgnoraVerificarea.Visible = True
         End If
         If myClickTr.stare_tip = 1 Then
            TrIgnoraVerificarea.Text = "Aprobă transmiterea"
            TrIgnoraVerificarea.Visible = True
         End If
         If myClickTr.hide Then
            TrVizibilitate.Image = My.Resources.eye
            TrVizibilitate.Text = "Arată în listă"
         Else
            TrVizibilitate.Image = My.Resources.eyebar
            TrVizibilitate.Text = "Ascunde din listă"
         End If
         ' Delete is blocked for states 20 and 14. For state 22 it is allowed only once recip_data
         ' is more than 61 days before the current UTC time.
         TrSterge.Enabled = myClickTr.stare_tip <> 20 AndAlso myClickTr.stare_tip <> 14 AndAlso (myClickTr.stare_tip <> 22 Or myClickTr.recip_data.AddDays(61) < Date.UtcNow)
         ' Resets the search items so a previous cell's text or colour does not carry over.
         TrCauta.Visible = False : TrCautaLu.Visible = False : TrCauta.ForeColor = DefaultForeColor
         Dim cv As String = DataGridView5.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value.ToString
         ' Search is offered only for single-line cell values under 80 characters.
         If cv.Length < 80 AndAlso cv.IndexOf(Environment.NewLine) = -1 Then
            Select Case DataGridView5.Columns(hti.ColumnIndex).Name
               Case "trfirma", "trcif", "trfirma_p", "trfirma_t", "trtr_tipop", "trvehicul", "trtr_ref", "trrecip_id", "trstare_text", "trusn"
                  ' Long values are shortened for the label, e.g. "ABCDEFGHIJKL" becomes
                  ' "ABCDEFGHIJ…".
                  If cv.Length > 10 Then cv = cv.Substring(0, 10) & "…"
                  TrCauta.Text = "Caută " & cv : TrCauta.Visible = True
               Case "trrecip_uit"
                  TrCauta.Text = "Caută " & cv : TrCauta.Visible = True
               Case "trtr_data", "trrecip_data"
                  TrCauta.Text = "Caută " & cv : TrCauta.Visible = True
                  ' Date cells are read as year-first text: characters 0–3 give the year and 5–6
                  ' the month. For example, a value shaped yyyy-MM-dd yields "Caută " &
                  ' numeluni("MM") & " yyyy".
                  If cv.Length > 0 Then TrCautaLu.Text = "Caută " & numeluni(cv.Substring(5, 2)) & " " & cv.Substring(0, 4) : TrCautaLu.Visible = True
               Case "tremail_tr_stare"
                  TrCauta.ForeColor = Color.Magenta
                  TrCauta.Text = "Caută" : TrCauta.Visible = True
                  ' The label depends on whether the cell shows "●"; email_tr_stare values 1 and 2
                  ' add a further qualifier.
                  If cv.Contains("●") Then
                     TrCauta.Text &= " trimis email"
                  Else
                     TrCauta.Text &= " fără email"
                  End If
                  If myClickTr.email_tr_stare = 1 Then TrCauta.Text &= " eroare"
                  If myClickTr.email_tr_stare = 2 Then TrCauta.Text &= " fără eroare"
            End Select
         End If
         MenuTran.Show(DataGridView5, New Point(e.X, e.Y))
      End If

      If e.Button = MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.ColumnHeader AndAlso DataGridView5.Columns(hti.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
         ' Uses the straight-line distance between mspt and the click point. Because mspt is a
         ' Point, comparing it with Nothing tests against (0,0), so an mspt at exactly the origin
         ' counts as unset.
         If mspt <> Nothing AndAlso Math.Sqrt((Math.Abs(mspt.X - e.X) ^ 2) + (Math.Abs(mspt.Y - e.Y) ^ 2)) < 2 Then
            With DataGridView5.Columns(hti.ColumnIndex)
               ' SortOrder.None clears the sort on this column, and showtabel(False) then reloads
               ' the grid.
               tbsort_Change(.Name, SortOrder.None)
               showtabel(False)
            End With
         End If
      End If
   End Sub

   ''' <summary>
   ''' Copies the grid's current column visibility into the check marks before the menu opens. This
   ''' matters because TrVisibleColumns_Click writes every check mark back. trfirma and trstare_text
   ''' have no check item, so this menu cannot hide them.
   ''' </summary>
   Private Sub TrAfisareColoane_Click(sender As Object, e As EventArgs) Handles TrAfisareColoane.Click
      v_trcif.Checked = DataGridView5.Columns("trcif").Visible
      v_trfirma_p.Checked = DataGridView5.Columns("trfirma_p").Visible
      v_trfirma_t.Checked = DataGridView5.Columns("trfirma_t").Visible
      v_trtr_tipop.Checked = DataGridView5.Columns("trtr_tipop").Visible
      v_trvehicul.Checked = DataGridView5.Columns("trvehicul").Visible
      v_trtr_data.Checked = DataGridView5.Columns("trtr_data").Visible
      v_trtr_ref.Checked = DataGridView5.Columns("trtr_ref").Visible
      v_trrecip_uit.Checked = DataGridView5.Columns("trrecip_uit").Visible
      v_trrecip_id.Checked = DataGridView5.Columns("trrecip_id").Visible
      v_trrecip_data.Checked = DataGridView5.Columns("trrecip_data").Visible
      v_tremail_tr_stare.Checked = DataGridView5.Columns("tremail_tr_stare").Visible
      v_trusn.Checked = DataGridView5.Columns("trusn").Visible
      ' Default ordering shows as checked only when the stored "tr" sort is tr_id descending.
      TrOrdonareImplicita.Checked = myfsort.ContainsKey("tr") AndAlso myfsort("tr").col = "tr_id" AndAlso myfsort("tr").ord = SortOrder.Descending
      TrMenuTbl.Show(trbtninstrumente, New Point(0, 22), ToolStripDropDownDirection.BelowRight)
   End Sub

   ''' <summary>
   ''' A single handler serves all twelve check items. It rewrites every column's visibility from
   ''' the check marks, not just the clicked one, which relies on the sync done in
   ''' TrAfisareColoane_Click.
   ''' </summary>
   Private Sub TrVisibleColumns_Click(sender As Object, e As EventArgs) Handles v_trcif.Click, v_trfirma_p.Click, v_trfirma_t.Click, v_trvehicul.Click, v_trtr_data.Click, v_trrecip_uit.Click, v_trrecip_id.Click, v_trrecip_data.Click, v_tremail_tr_stare.Click, v_trusn.Click, v_trtr_ref.Click, v_trtr_tipop.Click
      DataGridView5.Columns("trcif").Visible = v_trcif.Checked
      DataGridView5.Columns("trfirma_p").Visible = v_trfirma_p.Checked
      DataGridView5.Columns("trfirma_t").Visible = v_trfirma_t.Checked
      DataGridView5.Columns("trtr_tipop").Visible = v_trtr_tipop.Checked
      DataGridView5.Columns("trvehicul").Visible = v_trvehicul.Checked
      DataGridView5.Columns("trtr_data").Visible = v_trtr_data.Checked
      DataGridView5.Columns("trtr_ref").Visible = v_trtr_ref.Checked
      DataGridView5.Columns("trrecip_uit").Visible = v_trrecip_uit.Checked
      DataGridView5.Columns("trrecip_id").Visible = v_trrecip_id.Checked
      DataGridView5.Columns("trrecip_data").Visible = v_trrecip_data.Checked
      DataGridView5.Columns("tremail_tr_stare").Visible = v_tremail_tr_stare.Checked
      DataGridView5.Columns("trusn").Visible = v_trusn.Checked
   End Sub

   ''' <summary>
   ''' Restores each column through pr.tbl_col with a fixed width and flag; the flag is True only
   ''' for trfirma, trfirma_p, trstare_text and trrecip_uit.
   ''' </summary>
   Private Sub TrReseteazaColoane_Click(sender As Object, e As EventArgs) Handles TrReseteazaColoane.Click
      pr.tbl_col("trfirma", 120, True)
      pr.tbl_col("trcif", 56, False)
      pr.tbl_col("trfirma_p", 120, True)
      pr.tbl_col("trfirma_t", 120, False)
      pr.tbl_col("trtr_tipop", 40, False)
      pr.tbl_col("trvehicul", 60, False)
      pr.tbl_col("trtr_data", 63, False)
      pr.tbl_col("trtr_ref", 60, False)
      pr.tbl_col("trstare_text", 135, True)
      pr.tbl_col("trrecip_uit", 120, True)
      pr.tbl_col("trrecip_id", 68, False)
      pr.tbl_col("trrecip_data", 63, False)
      pr.tbl_col("tremail_tr_stare", 50, False)
      pr.tbl_col("trusn", 100, False)
      TrMenuTbl.Close()
   End Sub

   ''' <summary>
   ''' Sets tr_id descending, clears the search box, then calls fsearch_LostFocus directly so the
   ''' emptied search is processed as if focus had left the box.
   ''' </summary>
   Private Sub TrOrdonareImplicita_Click(sender As Object, e As EventArgs) Handles TrOrdonareImplicita.Click
      tbsort_Change("tr_id", SortOrder.Descending)
      TrMenuTbl.Close()
      trfsearch.Text = ""
      fsearch_LostFocus(trfsearch, EventArgs.Empty)
   End Sub

   ''' <summary>
   ''' The hint message appears every time, before the file dialog opens.
   ''' </summary>
   Private Sub TrAdaugaFisiere_Click(sender As Object, e As EventArgs) Handles TrAdaugaFisiere.Click
      MessageBox.Show("Puteți adăuga fișiere mai simplu, prin drag & drop peste fereastra BelriLix", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Dim od As New OpenFileDialog With {.CheckFileExists = True, .CheckPathExists = True, .Multiselect = True, .Filter = "Fișiere XML|*.xml", .Title = "Adaugă fișiere transporturi"}
      If od.ShowDialog = DialogResult.OK Then
         Dim bglist As New List(Of String)
         bglist.AddRange(od.FileNames)
         Dim bg As New BackgroundWorker
         ' The chosen paths go to pr.bg_drag on a worker thread with the arguments {list, False,
         ' "tr"}; bg_drag_ready runs when the worker finishes.
         AddHandler bg.DoWork, AddressOf pr.bg_drag
         AddHandler bg.RunWorkerCompleted, AddressOf bg_drag_ready
         bg.RunWorkerAsync(New Object() {bglist, False, "tr"})
      End If
   End Sub

   ''' <summary>
   ''' Serves both menu items and branches on the sender's name using late binding.
   ''' </summary>
   Private Sub TrDeschidePDF_Click(sender As Object, e As EventArgs) Handles TrDeschidePDF.Click, TrDeschideXML.Click
      Dim coll As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
      Select Case sender.Name
         Case "TrDeschidePDF"
            Dim ex As New exml(myClickTr.file_XML, pr.db)
            ex.myTr = myClickTr
            Dim dest As Object = pr.outfolder(False) & tr_filename() & "_transport.pdf"
            ex.buildTransportPDF(dest)
            ' The PDF is opened only if buildTransportPDF actually created the file.
            If System.IO.File.Exists(dest) Then Process.Start(dest)
         Case "TrDeschideXML"
            pr.openfileObjectId(myClickTr.file_XML, tr_filename() & ".xml")
      End Select
      ' Clears the nou flag for either item, even when no PDF was produced.
      coll.UpdateOne(Builders(Of oTr).Filter.Eq("_id", myClickTr._id), Builders(Of oTr).Update.Set("nou", False))
   End Sub

   ''' <summary>
   ''' This item is shown only for states 12 and 1. State 12 moves to 3, and any other state moves
   ''' to 2 with time_stop set one day ahead in local time.
   ''' </summary>
   Private Sub TrIgnoraVerificarea_Click(sender As Object, e As EventArgs) Handles TrIgnoraVerificarea.Click
      With myClickTr
         If .stare_tip = 12 Then
            .stare_tip = 3
            .stare_text = "Așteaptă transmiterea"
            pr.db.GetCollection(Of oTr)("tr").ReplaceOne(Builders(Of oTr).Filter.Eq("_id", .[_id]), myClickTr)
         Else
            .stare_tip = 2
            .stare_text = "Așteaptă verificarea"
            .time_stop = Date.Now.AddDays(1)
            pr.db.GetCollection(Of oTr)("tr").ReplaceOne(Builders(Of oTr).Filter.Eq("_id", .[_id]), myClickTr)
         End If
      End With
   End Sub

   Private Sub TrMarcheazaCaNou_Click(sender As Object, e As EventArgs) Handles TrMarcheazaCaNou.Click
      ' Toggles nou from the value loaded at click time, not the value currently in the database.
      pr.db.GetCollection(Of oTr)("tr").UpdateOne(Builders(Of oTr).Filter.Eq("_id", myClickTr._id), Builders(Of oTr).Update.Set("nou", Not myClickTr.nou))
      showtabel(False)
   End Sub

   Private Sub TrCorectie_Click(sender As Object, e As EventArgs) Handles TrCorectie.Click
      ' Correction mode opens Dialog27 as a copy with iscorectie set; the next handlers open it
      ' for editing, as a plain copy, and empty for a new transport.
      Dim f As New Dialog27 With {.myTr = myClickTr, .iscopy = True, .iscorectie = True}
      f.ShowDialog()
   End Sub

   Private Sub TrModifica_Click(sender As Object, e As EventArgs) Handles TrModifica.Click
      Dim f As New Dialog27 With {.myTr = myClickTr}
      f.ShowDialog()
   End Sub

   Private Sub TrCopiazaDatele_Click(sender As Object, e As EventArgs) Handles TrCopiazaDatele.Click
      Dim f As New Dialog27 With {.myTr = myClickTr, .iscopy = True}
      f.ShowDialog()
   End Sub

   Private Sub TrCompuneTransport_Click(sender As Object, e As EventArgs) Handles TrCompuneTransport.Click
      Dim f As New Dialog27
      f.ShowDialog()
   End Sub

   ''' <summary>
   ''' Has no As clause, so it returns Object. It joins the company text, cui, recip_uit and id,
   ''' then strips "?" so the result can serve as a file name.
   ''' </summary>
   Private Function tr_filename()
      Return (pr.str_firma(myClickTr.firma) & " " & myClickTr.cui & " " & myClickTr.recip_uit & " " & myClickTr._id.ToString()).Replace("?", "")
   End Function

   Private Sub trbtninstrumente_Click(sender As Object, e As EventArgs) Handles trbtninstrumente.Click
      ' Drops the menu directly under the button.
      trMenuInstrumente.Show(trbtninstrumente, New Point(0, trbtninstrumente.Height))
   End Sub

   Private Sub TrSterge_Click(sender As Object, e As EventArgs) Handles TrSterge.Click
      Dim coll As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
      If MessageBox.Show("Șterge definitiv fișierul Transport?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
         ' pr.tr_sterge removes the transport only after the user confirms.
         pr.tr_sterge(myClickTr)
         showtabel(False)
      End If
   End Sub

   ''' <summary>
   ''' Takes over the transport: state 0 with the current user as usn. The menu shows this item only
   ''' for state 10 owned by another user.
   ''' </summary>
   Private Sub TrPreia_Click(sender As Object, e As EventArgs) Handles TrPreia.Click
      With myClickTr
         .stare_tip = 0
         .stare_text = "Preluată"
         .usn = pr.myUsername
         pr.db.GetCollection(Of oTr)("tr").ReplaceOne(Builders(Of oTr).Filter.Eq("_id", myClickTr._id), myClickTr)
      End With
   End Sub

   Private Sub TrReanalizeaza_Click(sender As Object, e As EventArgs) Handles TrReanalizeaza.Click
      Dim coll As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
      ' analyse_tr changes myClickTr in memory, so the ReplaceOne after it is what persists the
      ' result.
      pr.analyse_tr(myClickTr)
      coll.ReplaceOne(Builders(Of oTr).Filter.Eq("_id", myClickTr._id), myClickTr)
   End Sub

   Private Sub TrIncearcaDinNou_Click(sender As Object, e As EventArgs) Handles TrIncearcaDinNou.Click
      tr_retry(myClickTr)
   End Sub

   Private Sub TrIncearcaDinNouToate_Click(sender As Object, e As EventArgs) Handles TrIncearcaDinNouToate.Click
      If MessageBox.Show("Încearcă din nou efectuarea procedurilor întrerupte pentru fișierele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
         ' Reruns the grid's query so it acts on the listed documents, then retries only those in
         ' states 10, 12, 13, 31 or 32.
         Dim trlist As List(Of oTr) = pr.db.GetCollection(Of oTr)("tr").Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
         For Each tr In trlist
            If Array.IndexOf({10, 12, 13, 31, 32}, tr.stare_tip) >= 0 Then tr_retry(tr)
         Next
         showtabel(False)
      End If
   End Sub

   Private Sub TrContinuaTransmitereaToate_Click(sender As Object, e As EventArgs) Handles TrContinuaTransmitereaToate.Click
      If MessageBox.Show("Ignoră verificarea și continuă transmiterea pentru fișierele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
         Dim coll As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
         ' Only state 12 documents move to 3 here; unlike the single-item handler, state 1 is left
         ' untouched.
         Dim trlist As List(Of oTr) = coll.Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
         For Each tr In trlist
            If tr.stare_tip = 12 Then
               tr.stare_tip = 3 : tr.stare_text = "Așteaptă transmiterea"
               coll.ReplaceOne(Builders(Of oTr).Filter.Eq("_id", tr._id), tr)
            End If
         Next
         showtabel(False)
      End If
   End Sub

   Private Sub TrStergeCuErori_Click(sender As Object, e As EventArgs) Handles TrStergeToateCuErori.Click
      If MessageBox.Show("Șterge definitiv toate transporturile cu erori și care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
         Dim trlist As List(Of oTr) = pr.db.GetCollection(Of oTr)("tr").Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
         For Each tr In trlist
            ' Applies the same 61-day rule for state 22 that enables the single delete item,
            ' together with states 10, 12 and 13.
            If tr.stare_tip = 10 Or tr.stare_tip = 12 Or tr.stare_tip = 13 Or (tr.stare_tip = 22 AndAlso tr.recip_data.AddDays(61) < Date.UtcNow) Then pr.tr_sterge(tr)
         Next
         showtabel(False)
      End If
   End Sub

   Private Sub TrTransmiteEmail_Click(sender As Object, e As EventArgs) Handles TrTransmiteEmail.Click
      ' Passes the clicked transport to Dialog21.
      Dim f As New Dialog21 With {.myTr = myClickTr}
      f.ShowDialog()
   End Sub

   Private Sub TrTransmiteEmailToate_Click(sender As Object, e As EventArgs) Handles TrTransmiteEmailToate.Click
      ' Uses the VB default form instance of Dialog21 without setting myTr.
      Dialog21.ShowDialog()
   End Sub

End Class
