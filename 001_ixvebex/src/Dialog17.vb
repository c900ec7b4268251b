' Lists the records of the MongoDB "et" collection in a grid, using the filter, sort and row limit
' that Form1 holds, and reloads it on load, every five seconds and after each action. A left click
' on a row loads that record into myClickEt and opens MenuEmail; the retry, delete, export and
' "Caută" handlers then act on that stored record. Pressing on a row and moving more than 10
' pixels exports the record to a temp folder and starts a file drag. The search box shows a
' "Caută..." placeholder, and searches are stored in the "tx" collection as a history menu. Hover
' colouring depends on lastcell, which rowleavecolor uses to undo the previous highlight.
Imports IO = System.IO
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS

Public Class Dialog17

    ''' <summary>
    ''' Record from the last cell click or drag, read again from the database at that moment; the
    ''' menu handlers and export_et use it without reloading it.
    ''' </summary>
    Private myClickEt As oEt = Nothing

    Private tmr As New Timer
    ''' <summary>
    ''' X holds the row index and Y the column index of the last click, which is the reverse of
    ''' screen axes; Cauta_Click reads the cell through it.
    ''' </summary>
    Private mycell As Point = New Point(-1, -1)
    ''' <summary>
    ''' Cell under the pointer at the previous move, or (-1,-1) when there is none; only its row (X)
    ''' is used to clear the highlight.
    ''' </summary>
    Private lastcell As Point = New Point(-1, -1)
    ''' <summary>
    ''' Position of the mouse press, used to tell a click from a drag: under 2 pixels on a header
    ''' sorts, over 10 pixels over a row drags. MouseUp resets it to Nothing, which for a Point is
    ''' (0,0).
    ''' </summary>
    Private mspt As Point = Nothing
    ''' <summary>
    ''' Declared without a type, so lastrow is an Object; it holds the row of the last cell click,
    ''' for MenuEmail_Closing.
    ''' </summary>
    Private lastrow = 0, closeMenuTbl As Boolean = False

    Private sort_column As DataGridViewColumn = Nothing
    Private sort_order As SortOrder = SortOrder.None
    ''' <summary>
    ''' Kept so that the previous history menu can be disposed when a new one is built or when the
    ''' form closes.
    ''' </summary>
    Private histMenu As ContextMenuStrip = Nothing

	Private Sub DataGridView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseClick
		Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
		mycell = New Point(hti.RowIndex, hti.ColumnIndex)

		If e.Button = Windows.Forms.MouseButtons.Left AndAlso
		   hti.Type = DataGridViewHitTestType.Cell Then
			' Column 0 holds the ObjectId as the hex string that showtabelemail writes, so the
			' click reads the record's current state rather than the grid text.
			myClickEt = Form1.pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", New ObjectId(DataGridView1.Rows(hti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
			If IsNothing(myClickEt) Then Exit Sub

			' Retry and delete are offered only for stare_tip 13, 11 or 3; Sterge follows the same
			' flag.
			IncearcaDinNou.Enabled = myClickEt.stare_tip = 13 Or myClickEt.stare_tip = 11 Or myClickEt.stare_tip = 3
			Sterge.Enabled = IncearcaDinNou.Enabled

			lastrow = hti.RowIndex
			Dim dgvtext As String = DataGridView1.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value.ToString
			' "Caută" appears only for the listed columns when the text has at least two
			' characters; longer text is cut for the label, e.g. "ABCDEFGHIJKL" shows as
			' "ABCDEFGHIJ…".
			If Array.IndexOf({"etdata", "etexpe", "etdest", "etfirma", "etcui", "ettip", "etstare", "etusn"}, DataGridView1.Columns(hti.ColumnIndex).Name) >= 0 AndAlso dgvtext.Length > 1 Then
				If dgvtext.Length > 10 Then dgvtext = dgvtext.Substring(0, 10) & "…"
				Cauta.Text = "Caută " & dgvtext
				Cauta.Visible = True
			Else
				Cauta.Visible = False
			End If

			MenuEmail.Show(DataGridView1, New Point(e.X, e.Y))

		End If

		' MouseClick fires before MouseUp, so mspt still holds the press point. A header click
		' counts only if the press and release are under 2 pixels apart, e.g. (100,5) to (101,6)
		' gives about 1.41, so a drag that ends on a header does not sort.
		If e.Button = Windows.Forms.MouseButtons.Left AndAlso
		   hti.Type = DataGridViewHitTestType.ColumnHeader AndAlso
		   DataGridView1.Columns(hti.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
			If mspt <> Nothing AndAlso
			   Math.Sqrt((Math.Abs(mspt.X - e.X) ^ 2 + (Math.Abs(mspt.Y - e.Y) ^ 2))) < 2 Then
				If Not IsNothing(sort_column) AndAlso sort_column IsNot DataGridView1.Columns(hti.ColumnIndex) Then sort_column.HeaderCell.SortGlyphDirection = SortOrder.None
				' The column name goes to Form1.tbsort_Change, and showtabelemail then queries
				' with Form1.mySortEt.
				Form1.tbsort_Change(DataGridView1.Columns(hti.ColumnIndex).Name, SortOrder.None)
				showtabelemail()
			End If
		End If
	End Sub
	''' <summary>
	''' Work is done only when the pointer enters a different cell, which keeps the database lookup
	''' for the "etata" column to one call per cell entered.
	''' </summary>
	Private Sub DataGridView1_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
		Dim ttip As String = "", newcell As New Point(e.RowIndex, e.ColumnIndex)

		If newcell <> lastcell Then
			rowleavecolor(sender)
			If e.RowIndex >= 0 Then
				Dim rc = sender.Rows(newcell.X).DefaultCellStyle.BackColor
				' Rec. 709 luminance of the row colour chooses the highlight: white (255) gives
				' 255, which is not below 200, so Magenta; grey (100,100,100) gives 100, so
				' LightYellow.
				If newcell.X >= 0 Then rc = If(rc.R * 0.2126 + rc.G * 0.7152 + rc.B * 0.0722 < 200, Color.LightYellow, Color.Magenta)
				' Column 0 is skipped, and only cells without their own ForeColor are tinted, so
				' rowleavecolor can undo exactly these two colours.
				For i = 1 To sender.Columns.Count - 1
					If sender.Rows(newcell.X).Cells(i).Style.ForeColor = Nothing Then sender.Rows(newcell.X).Cells(i).Style.ForeColor = rc
				Next

				Dim celltext As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
				If sender.Columns(e.ColumnIndex).Name = "etata" Then
					' The attachments column gets a tooltip listing the attached file names from
					' the database. An SMS without attachments keeps its cell text. If the record
					' is gone, the handler returns before lastcell is updated, so the next move
					' tries again.
					Dim etest As oEt = Form1.pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
					If IsNothing(etest) Then Exit Sub
					If etest.attas.Count > 0 Then
						celltext = "Fișiere atașate la mesaj:" & Environment.NewLine
						For Each a As oAtt In etest.attas
							celltext &= a.file & Environment.NewLine
						Next
					Else
						If etest.tip <> "SMS" Then celltext = "Mesajul nu are atașamente"
					End If
				End If

				' An empty result from Form1.dgvtext removes all tooltips instead of showing an
				' empty one.
				ttip = Form1.dgvtext(celltext)
			End If

			If ttip = "" Then
				ToolTip1.RemoveAll()
			Else
				ToolTip1.AutoPopDelay = 15000
				ToolTip1.SetToolTip(sender, ttip)
			End If
			lastcell = newcell
		End If
	End Sub
	Private Sub DataGridView1_MouseLeave(sender As Object, e As EventArgs) Handles DataGridView1.MouseLeave
		' While the context menu is open, the highlight stays so that the clicked row remains
		' marked.
		If MenuEmail.Visible = False Then
			rowleavecolor(sender)
			lastcell = New Point(-1, -1)
		End If
	End Sub
	''' <summary>
	''' The bounds check is needed because a refresh may have removed rows since lastcell was
	''' stored. Only the two highlight colours are reset, so other per-cell colours stay.
	''' </summary>
	Sub rowleavecolor(ByVal sender As DataGridView)
		If lastcell.X >= 0 AndAlso
		   lastcell.X < sender.Rows.Count Then
			For i = 1 To sender.Columns.Count - 1
				If Array.IndexOf({Color.LightYellow, Color.Magenta}, sender.Rows(lastcell.X).Cells(i).Style.ForeColor) >= 0 Then sender.Rows(lastcell.X).Cells(i).Style.ForeColor = Nothing
			Next
		End If
	End Sub
	Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
		' Selection is cleared at once so that the row colours from showtabelemail are never
		' hidden by the selection colour.
		DataGridView1.ClearSelection()
	End Sub

	Private Sub DataGridView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown
		mspt = New Point(e.X, e.Y)
	End Sub
	Private Sub DataGridView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseUp
		mspt = Nothing
	End Sub
	Private Sub DataGridView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseMove
		' The hit test uses the press point, not the current one, so the drag carries the row
		' where the press began.
		Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(mspt.X, mspt.Y)
		If hti.RowIndex >= 0 Then
			If mspt <> Nothing AndAlso
			   Math.Sqrt((Math.Abs(mspt.X - e.X) ^ 2 + (Math.Abs(mspt.Y - e.Y) ^ 2))) > 10 Then
				myClickEt = Form1.pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", New ObjectId(DataGridView1.Rows(hti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
				If IsNothing(myClickEt) Then Exit Sub

				Dim stringCollection As New System.Collections.Specialized.StringCollection
				Me.Cursor = Cursors.WaitCursor
				Dim tempPath As String = Form1.pr.AppData & "temp\" & myClickEt._id.ToString & "_export"
				export_et(tempPath)
				' Only top-level files are offered, which are the attachments plus the mesaj.html
				' that export_et writes.
				For Each foundFile As System.IO.FileInfo In New System.IO.DirectoryInfo(tempPath).GetFiles("*.*", System.IO.SearchOption.TopDirectoryOnly)
					stringCollection.Add(foundFile.FullName)
				Next
				If stringCollection.Count > 0 Then
					Dim doj As New DataObject
					doj.SetFileDropList(stringCollection)
					' DoDragDrop blocks until the drop ends, so the wait cursor is reset before it
					' as well as after.
					Me.Cursor = Cursors.Default
					DataGridView1.DoDragDrop(doj, DragDropEffects.Copy)
				End If
				Me.Cursor = Cursors.Default
				mspt = Nothing
			End If
		End If
	End Sub
	Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
		Dim dgv As DataGridView = DirectCast(sender, DataGridView)
		' Only header cells (row -1, excluding the row-header column -1) are drawn by hand: text
		' centred vertically, plus a purple ▲ or ▼ on the right from SortGlyphDirection. e.Handled
		' stops the default painting.
		If e.RowIndex = -1 AndAlso e.ColumnIndex > -1 Then
			e.PaintBackground(e.CellBounds, False)
			TextRenderer.DrawText(e.Graphics, String.Format("{0}", e.FormattedValue), e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter)
			If dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection <> SortOrder.None Then
				TextRenderer.DrawText(
					e.Graphics,
					If(dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending, "▲", "▼"),
					e.CellStyle.Font,
					e.CellBounds,
					Color.Purple,
					TextFormatFlags.Right Or TextFormatFlags.VerticalCenter
				)
			End If
			e.Handled = True
		End If
	End Sub

	Private Sub MenuEmail_Closing(sender As Object, e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles MenuEmail.Closing
		' The row-count check guards against a refresh that removed the stored row while the menu
		' was open.
		If DataGridView1.Rows.Count > lastrow Then DataGridView1.Rows(lastrow).DefaultCellStyle.ForeColor = Color.Black
	End Sub

	Private Sub Dialog17_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The timer calls tkr every 5000 ms, and tkr reloads the grid; the sort and search saved
        ' under "et" in Form1 are restored before the first load.
        AddHandler tmr.Tick, AddressOf tkr
        tmr.Interval = 5000
        tmr.Enabled = True

        If Form1.myfsort.ContainsKey("et") Then Form1.tbsort_Change(Form1.myfsort("et").col, Form1.myfsort("et").ord)
        If Form1.myfsearch.ContainsKey("et") AndAlso Form1.myfsearch("et") <> "" Then etfsearch.Text = Form1.myfsearch("et")
        showtabelemail()
	End Sub

	Private Sub Dialog17_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
		' Stopping the timer prevents reloads after the form has closed.
		tmr.Enabled = False
		If Not IsNothing(histMenu) Then
			histMenu.Dispose()
			histMenu = Nothing
		End If
	End Sub
	Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		' The search panel and box follow the form width with fixed margins of 230 and 275 pixels.
		paneletsearch.Width = Me.Width - 230
		etfsearch.Width = Me.Width - 275
	End Sub

	Private Sub tkr(ByVal sender As Object, ByVal e As System.EventArgs)
		showtabelemail()
	End Sub

	Sub showtabelemail()
		Dim t1start As Date = Date.Now
		' The "up" document with _id "et" gives the last update time; it turns OrangeRed when
		' older than five minutes, e.g. 10:00 seen at 10:06.
		Dim emup As oUp = Form1.pr.db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "et")).FirstOrDefault
		If Not IsNothing(emup) Then
			etupd.Text = emup.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
			If emup.data.ToLocalTime < Date.Now.AddMinutes(-5) Then
				etupd.ForeColor = Color.OrangeRed
			Else
				etupd.ForeColor = SystemColors.ControlText
			End If
		End If

		' Existing rows are overwritten in place and new ones added only as needed, so a reload
		' does not rebuild the grid.
		Dim emails = Form1.pr.db.GetCollection(Of oEt)("et").Find(Form1.myFiltersEt).Sort(Form1.mySortEt).Limit(Form1.pr.myLimit).ToList
		Dim nr As Integer = 0
		For Each em As oEt In emails
			If nr >= DataGridView1.Rows.Count Then DataGridView1.Rows.Add()
			DataGridView1.Rows(nr).Cells(0).Value = em._id.ToString
			DataGridView1.Rows(nr).Cells("etdata").Value = em.data.ToLocalTime.ToString("yyyy-MM-dd HH:mm")
			DataGridView1.Rows(nr).Cells("etexpe").Value = em.expe
			DataGridView1.Rows(nr).Cells("etdest").Value = em.dest
			DataGridView1.Rows(nr).Cells("etfirma").Value = em.firma
			DataGridView1.Rows(nr).Cells("etcui").Value = em.cui
			DataGridView1.Rows(nr).Cells("ettip").Value = em.tip
			' The custom format "#" turns 0 into an empty string, so rows without attachments show
			' a blank cell.
			DataGridView1.Rows(nr).Cells("etata").Value = em.attas.Count.ToString("#")
			DataGridView1.Rows(nr).Cells("etstare_text").Value = em.stare_text
			' For state 3 the start time is added to the text: more than a day ahead shows " în"
			' and the date; later within a day shows " la" and the time; already past shows "
			' imediat". With t1start at 10:00, 15:30 the same day gives " la 15:30:00".
			If em.stare_tip = 3 AndAlso Not IsNothing(em.time_start) Then
				If em.time_start.ToLocalTime > t1start Then
					If em.time_start.ToLocalTime > t1start.AddDays(1) Then
						DataGridView1.Rows(nr).Cells("etstare_text").Value &= " în " & em.time_start.ToLocalTime.ToString("dd.MM.yyyy")
					Else
						DataGridView1.Rows(nr).Cells("etstare_text").Value &= " la " & em.time_start.ToLocalTime.ToString("HH:mm:ss")
					End If
				Else
					DataGridView1.Rows(nr).Cells("etstare_text").Value &= " imediat"
				End If
			End If
			DataGridView1.Rows(nr).Cells("etusn").Value = em.usn
			' Row background comes from Form1.tabelrowcolor by stare_tip; the hover code chooses
			' its highlight from this colour.
			DataGridView1.Rows(nr).DefaultCellStyle.BackColor = Form1.tabelrowcolor(em.stare_tip, False, False)

			nr += 1
		Next

		' Rows left over from a longer previous result are removed; an empty result removes them
		' all.
		While DataGridView1.Rows.Count > nr
			DataGridView1.Rows.Remove(DataGridView1.Rows(nr))
		End While

		etfsc.Text = Form1.to10k(DataGridView1.Rows.Count)
	End Sub


	Private Sub fsearch_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles etfsearch.MouseClick
		Dim txcol As IMongoCollection(Of oTx) = Form1.pr.db.GetCollection(Of oTx)("tx")
	End Sub
	Private Sub fsearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles etfsearch.TextChanged
		' The icon defaults to refresh. For real text, a Form1.tbfilters is built from the box,
		' and non-empty text shows the asterisk icon.
		etfss.Image = My.Resources.refresh
		If sender.Text <> "Caută..." Then
			Dim filters As New Form1.tbfilters(sender)
			If sender.Text <> "" Then etfss.Image = My.Resources.asterisk
		End If
	End Sub
	Private Sub fsearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles etfsearch.GotFocus
		If sender.Text = "Caută..." Then sender.Text = ""
	End Sub
	Private Sub fsearch_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles etfsearch.LostFocus
		' An empty box gets the placeholder back in silver, coloured through select, colour and
		' deselect. The explicit TextChanged call updates the filter and icon even when the text
		' did not change.
		If sender.Text = "" Then
			sender.Text = "Caută..."
			sender.SelectAll()
			sender.SelectionColor = Color.Silver
			sender.DeselectAll()
		End If
		fsearch_TextChanged(sender, EventArgs.Empty)
	End Sub
	''' <summary>
	''' History menu handler: "Șterge istoric" deletes every "tx" entry of type "et", and any other
	''' item puts its text into the box and runs the lost-focus path.
	''' </summary>
	Private Sub cautms_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		If sender.Text = "Șterge istoric" Then
			Form1.pr.db.GetCollection(Of oTx)("tx").DeleteMany(Builders(Of oTx).Filter.Eq("tip", "et"))
			sender.Image = My.Resources.cross
		Else
			etfsearch.Text = sender.Text
			fsearch_LostFocus(etfsearch, EventArgs.Empty)
		End If
	End Sub
	Private Sub etfss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles etfss.Click
		Dim tx As IMongoCollection(Of oTx) = Form1.pr.db.GetCollection(Of oTx)("tx")
		Dim ftext As String = etfsearch.Text
		Dim ftip As String = "et"

		If ftext <> "Caută..." AndAlso ftext <> "" Then
			' Store the text only if it is new. Before inserting, everything past the 14 newest
			' entries is deleted, so at most 15 remain: with 20 stored, 6 go and the new
			' one makes 15.
			If tx.CountDocuments(Builders(Of oTx).Filter.And(Builders(Of oTx).Filter.Eq("tip", ftip), Builders(Of oTx).Filter.Eq("text", ftext))) = 0 Then
				' ObjectIds begin with a timestamp, so sorting _id descending puts the newest
				' first and Skip(14) returns everything older than the 14 newest.
				Dim tx0 As List(Of oTx) = tx.Find(Builders(Of oTx).Filter.Eq("tip", ftip)).Sort(Builders(Of oTx).Sort.Descending("_id")).Skip(14).ToList
				Dim tx0list As New List(Of ObjectId)
				For Each t As oTx In tx0
					tx0list.Add(t._id)
				Next
				If tx0list.Count > 0 Then
					tx.DeleteMany(Builders(Of oTx).Filter.In("_id", tx0list))
				End If
				tx.InsertOne(New oTx With {._id = ObjectId.GenerateNewId, .tip = ftip, .text = ftext})
			End If
			sender.Image = My.Resources.tick
		End If

        ' The full history, newest first, becomes a new menu, with the red delete item last. The
        ' previous menu is disposed first, and the new one opens just below the button.
        Dim mslist As List(Of oTx) = tx.Find(Builders(Of oTx).Filter.Eq("tip", ftip)).Sort(Builders(Of oTx).Sort.Descending("_id")).ToList
        If mslist.Count > 0 Then
            If Not IsNothing(histMenu) Then histMenu.Dispose()
            Dim ctms As New ContextMenuStrip With {.ShowImageMargin = False}
            histMenu = ctms
            For Each t As oTx In mslist
                ctms.Items.Add(New ToolStripMenuItem(t.text, Nothing, AddressOf cautms_Click, ftip & "caut_" & t._id.ToString))
            Next
            Dim delms = New ToolStripMenuItem("Șterge istoric", Nothing, AddressOf cautms_Click, ftip & "caut_xdel")
            delms.ForeColor = Color.Red
            ctms.Items.Add(delms)
            ctms.Show(sender, New Point(0, sender.Height))
        End If
    End Sub

	Private Sub Cauta_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cauta.Click
		Dim tb As RichTextBox = etfsearch
		' For the CIF column only the value is used, otherwise header="value", e.g. Tip="SMS".
		' Clicking the same cell again removes that term from the box instead of adding it twice.
		Dim hname As String = DataGridView1.Columns(mycell.Y).HeaderText
		Dim hval As String = DataGridView1.Rows(mycell.X).Cells(mycell.Y).Value.ToString
		If hname <> "CIF" Then hval = hname & "=""" & hval & """"

		If tb.Text = "Caută..." Then
			tb.Text = ""
		End If
		If tb.Text.Contains(hval) Then
			tb.Text = tb.Text.Replace(hval, "")
		Else
			If tb.Text <> "" Then tb.Text += " "
			tb.Text += hval
		End If
		fsearch_LostFocus(tb, EventArgs.Empty)

		showtabelemail()
	End Sub

	Private Sub etfsc_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles etfsc.MouseHover
		' The tooltip compares the shown row count with the unfiltered total of the whole
		' collection.
		Dim xrows As Long = Form1.pr.db.GetCollection(Of oEt)("et").CountDocuments(Builders(Of oEt).Filter.Empty)
		ToolTip1.AutoPopDelay = 15000
		ToolTip1.SetToolTip(sender, sender.Text & " din " & xrows & " mesaje afișate")
	End Sub
	Private Sub IncearcaDinNouToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncearcaDinNouToolStripMenuItem.Click
		' After confirmation, each visible row is reloaded and passed to et_retry, which changes
		' only states 11 and 13.
		If MessageBox.Show("Încearcă din nou efectuarea procedurilor întrerupte sau amânate pentru toate obiectele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
			Dim xet As IMongoCollection(Of oEt) = Form1.pr.db.GetCollection(Of oEt)("et")
			For i As Integer = 0 To DataGridView1.Rows.Count - 1
				Dim nom As oEt = xet.Find(Builders(Of oEt).Filter.Eq("_id", New ObjectId(DataGridView1.Rows(i).Cells(0).Value.ToString))).FirstOrDefault
				et_retry(nom)
			Next
			showtabelemail()
		End If
	End Sub
	Private Sub RaportMesaje_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RaportMesaje.Click
		' tip is set on Dialog13 before ShowDialog so the report opens in "ETS" mode.
		Dialog13.tip = "ETS"
		Dialog13.ShowDialog()
	End Sub

	Private Sub IncearcaDinNou_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncearcaDinNou.Click
		et_retry(myClickEt)
		showtabelemail()
	End Sub
	Private Sub Sterge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Sterge.Click
		' Before the record is deleted, each attachment is removed from GridFS only when no de,
		' fa, tr, sp or ac document references its id in the listed file fields, so shared files
		' stay. Errors from these delete calls are ignored.
		Dim xde As IMongoCollection(Of oDe) = Form1.pr.db.GetCollection(Of oDe)("de")
		Dim xfa As IMongoCollection(Of oFa) = Form1.pr.db.GetCollection(Of oFa)("fa")
		Dim xtr As IMongoCollection(Of oTr) = Form1.pr.db.GetCollection(Of oTr)("tr")
		Dim xsp As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
		Dim xac As IMongoCollection(Of oAc) = Form1.pr.db.GetCollection(Of oAc)("ac")
		Dim xet As IMongoCollection(Of oEt) = Form1.pr.db.GetCollection(Of oEt)("et")
		Dim ATTbucket As New GridFSBucket(Form1.pr.db)

		For Each a As oAtt In myClickEt.attas
			Dim count As Long = xde.CountDocuments(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq("file_PDF", a._id), Builders(Of oDe).Filter.Eq("file_recip", a._id), Builders(Of oDe).Filter.Eq("file_vtva", a._id)))
			count += xfa.CountDocuments(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Eq("file_XML", a._id), Builders(Of oFa).Filter.Eq("file_ZIP", a._id)))
			count += xtr.CountDocuments(Builders(Of oTr).Filter.Eq("file_XML", a._id))
			count += xsp.CountDocuments(Builders(Of oSp).Filter.Eq("file_PDF", a._id))
			count += xac.CountDocuments(Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Eq("file_sol", a._id), Builders(Of oAc).Filter.Eq("file_ras", a._id)))
			If count = 0 Then
				Try
					ATTbucket.DeleteAsync(a._id)
				Catch ex As Exception
				End Try
			End If
		Next
		' The body is a GridFS file unless it equals Form1.pr.Object0, which marks that there is
		' none.
		If myClickEt.body <> Form1.pr.Object0 Then
			Try
				ATTbucket.DeleteAsync(myClickEt.body)
			Catch ex As Exception
			End Try
		End If
		' Every reference to the deleted record in other collections is set to Form1.pr.Object0,
		' and its matching *_stare field is set to 0.
		xde.UpdateMany(Builders(Of oDe).Filter.Eq("email_de_id", myClickEt._id), Builders(Of oDe).Update.Set("email_de_id", Form1.pr.Object0).Set("email_de_stare", 0))
		xde.UpdateMany(Builders(Of oDe).Filter.Eq("email_pl_id", myClickEt._id), Builders(Of oDe).Update.Set("email_pl_id", Form1.pr.Object0).Set("email_pl_stare", 0))
		xde.UpdateMany(Builders(Of oDe).Filter.Eq("sms_pl_id", myClickEt._id), Builders(Of oDe).Update.Set("sms_pl_id", Form1.pr.Object0).Set("sms_pl_stare", 0))
		xfa.UpdateMany(Builders(Of oFa).Filter.Eq("email_fa_id", myClickEt._id), Builders(Of oFa).Update.Set("email_fa_id", Form1.pr.Object0).Set("email_fa_stare", 0))
		xtr.UpdateMany(Builders(Of oTr).Filter.Eq("email_tr_id", myClickEt._id), Builders(Of oTr).Update.Set("email_tr_id", Form1.pr.Object0).Set("email_tr_stare", 0))
		xsp.UpdateMany(Builders(Of oSp).Filter.Eq("email_sp_id", myClickEt._id), Builders(Of oSp).Update.Set("email_sp_id", Form1.pr.Object0).Set("email_sp_stare", 0))
		xsp.UpdateMany(Builders(Of oSp).Filter.Eq("email_pl_id", myClickEt._id), Builders(Of oSp).Update.Set("email_pl_id", Form1.pr.Object0).Set("email_pl_stare", 0))
		xsp.UpdateMany(Builders(Of oSp).Filter.Eq("sms_pl_id", myClickEt._id), Builders(Of oSp).Update.Set("sms_pl_id", Form1.pr.Object0).Set("sms_pl_stare", 0))
		xac.UpdateMany(Builders(Of oAc).Filter.Eq("email_ac_id", myClickEt._id), Builders(Of oAc).Update.Set("email_ac_id", Form1.pr.Object0).Set("email_ac_stare", 0))
		xet.DeleteOne(Builders(Of oEt).Filter.Eq("_id", myClickEt._id))
		showtabelemail()
	End Sub

	''' <summary>
	''' State 11 goes to 1 and state 13 to 3. For 13, a sender given as an e-mail address is
	''' replaced by the key of the first user with that e-mail. Any other state, 3 included, writes
	''' nothing. time_start is set to now, so the next refresh shows " imediat".
	''' </summary>
	Sub et_retry(ByVal myEt As oEt)
		Dim ok As Boolean = True
		Select Case myEt.stare_tip
			Case 11
				myEt.stare_tip = 1
				myEt.stare_text = "Așteaptă semnarea"
			Case 13
				myEt.stare_tip = 3
				myEt.stare_text = "Așteaptă transmiterea"
				If myEt.expe.Contains("@") Then
					For Each user As KeyValuePair(Of String, oUser) In Form1.pr.mySet.users
						If user.Value.email = myEt.expe Then
							myEt.expe = user.Key
							Exit For
						End If
					Next
				End If
			Case Else
				ok = False
		End Select
		If ok Then Form1.pr.db.GetCollection(Of oEt)("et").UpdateOne(Builders(Of oEt).Filter.Eq("_id", myEt._id),
																	 Builders(Of oEt).Update.Set("time_start", Date.Now).Set("stare_tip", myEt.stare_tip).Set("stare_text", myEt.stare_text).Set("expe", myEt.expe))
	End Sub

	Private Sub ExportAtasamente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportAtasamente.Click
		Dim mybrowse As New WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser
		mybrowse.Title = "Alege folderul unde se face export fișiere"
		' Export runs only when the dialog returns OK and Form1.pr.isfolderpermission accepts the
		' chosen folder.
		If mybrowse.ShowDialog(Me) = DialogResult.OK AndAlso Form1.pr.isfolderpermission(mybrowse.SelectedFolder) Then
			export_et(mybrowse.SelectedFolder)
		End If
		mybrowse = Nothing
	End Sub
	Private Sub export_et(ByVal path As String)
		' In passive mode, with pasvcui set, Form1.pr.probleme is called for records sent by
		' another user.
		If Form1.pr.mySet.pasvcui AndAlso Form1.pr.modpasiv > 0 AndAlso myClickEt.usn <> Form1.pr.myUsername Then Form1.pr.probleme("Exportul atașamentelor pentru mesajele trimise de alt utilizator nu este permis")
		If Not IO.Directory.Exists(path) Then IO.Directory.CreateDirectory(path)

		Dim ATTbucket As New GridFSBucket(Form1.pr.db)
		Dim firma As String = Form1.pr.str_firma(myClickEt.firma)
		If firma.Length > 30 Then firma = firma.Substring(0, 30)

		Dim path2 = path & "\"
		For Each a As oAtt In myClickEt.attas
			' Files that already exist are not overwritten, so repeated drags reuse the earlier
			' export, and attachments with the same name are written once.
			If Not IO.File.Exists(path2 & a.file) Then
				Using Destination As New IO.FileStream(path2 & a.file, IO.FileMode.Create, IO.FileAccess.Write)
					ATTbucket.DownloadToStream(a._id, Destination)
					Destination.Close()
				End Using
			End If
		Next

		' The text comes from mesaj unless a body file exists; in that case the GridFS bytes are
		' decoded as UTF-8. The result is wrapped in an HTML page with a UTF-8 meta tag, and
		' mesaj.html is rewritten every time.
		Dim mymsg As String = myClickEt.mesaj
		If myClickEt.body <> Form1.pr.Object0 Then
			Dim resp As New IO.MemoryStream()
			ATTbucket.DownloadToStream(myClickEt.body, resp)
			mymsg = System.Text.Encoding.UTF8.GetString(resp.ToArray())
		End If
		Dim mymsg2 As String = "<html lang=""ro""><head><meta charset=""UTF-8""><meta http-equiv=""X-UA-Compatible"" content=""IE=Edge"" /></head><body style=""font:13px Arial;user-select:none;"">" & mymsg & "</body></html>"
		IO.File.WriteAllText(path2 & "mesaj.html", mymsg2)
	End Sub

	Private Sub btninstrumente_Click(sender As Object, e As EventArgs) Handles btninstrumente.Click
		' The tools menu opens directly below its button.
		MenuInstrumente.Show(btninstrumente, New Point(0, btninstrumente.Height))
	End Sub

End Class
