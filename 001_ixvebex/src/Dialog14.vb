' Lists the active company records from the MongoDB "cf" collection in a grid with a selection
' check box, lets the user attach PDF files to them, and prepares email or SMS notifications for
' the selected rows. Dropped or picked PDFs go to a background worker that extracts their text
' with iTextSharp and matches it against the templates in pr.mySet.acsig. From a match it takes a
' tax id, an optional sum and a signature box, and it falls back to digits in the file name when
' no template matches. The worker merges its results into ats and sums on the UI thread. recalcul
' then rebuilds the counters, the header check box and the button states from the grid and from
' ats. Sending runs a second worker that builds one Dialog22.oDr per selected row and uploads the
' attachments to GridFS, recording their ids in dls so they can be deleted if the run fails or
' Dialog22 is cancelled.
Imports IO = System.IO
Imports MongoDB.Driver
Imports MongoDB.Bson
Public Class Dialog14
	''' <summary>
	''' When non-empty at load time, these ids replace Form1.myFiltersCf as the query filter.
	''' </summary>
	Public cuis As New List(Of Long)
	''' <summary>
	''' Last (row, column) hovered, so the tooltip is rebuilt only when the pointer enters a
	''' different cell; it starts outside any grid cell.
	''' </summary>
	Dim lastcell As New Point(-1, -1)
	''' <summary>
	''' Loaded active records keyed by id; addpdf_bw accepts attachments only for ids found here,
	''' and emails_bw looks rows up here.
	''' </summary>
	Dim cfs As New Dictionary(Of Long, proces.oCf)
	''' <summary>
	''' Attachments per record id, written only on the UI thread; while it is non-empty, check box
	''' clicks are ignored and selection follows attachments.
	''' </summary>
	Dim ats As New Dictionary(Of Long, List(Of proces.oAtt))
	''' <summary>
	''' Accumulated sum per record id, summed across all matched PDFs and shown in the tooltip and
	''' as the SUM variable.
	''' </summary>
	Dim sums As New Dictionary(Of Long, Decimal)
	Dim is_sms As Boolean = False
	Dim drs As New List(Of Dialog22.oDr)
	Dim ets As New Dictionary(Of String, Dialog22.oDr)
	''' <summary>
	''' GridFS ids uploaded during the current send, kept for deletion on error or cancel and
	''' cleared after every run.
	''' </summary>
	Dim dls As New List(Of ObjectId)
	Dim bgw As System.ComponentModel.BackgroundWorker
	''' <summary>
	''' Type-ahead prefix, reset by stick after the timer's 3000 ms pass without a key.
	''' </summary>
	Dim searchs As String = ""
	Dim stim As New System.Windows.Forms.Timer

	Private Sub Dialog14_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		cfs.Clear()
		ats.Clear()
		sums.Clear()
		Dim i As Integer = 0
		DataGridView1.Rows.Clear()
		Dim cflist = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
		Dim cfi As FilterDefinition(Of proces.oCf) = Form1.myFiltersCf
		If cuis.Count > 0 Then
			cfi = Builders(Of proces.oCf).Filter.In(Of Long)("_id", cuis)
		End If
		For Each cf In cflist.Find(cfi).ToList
			' Inactive records are skipped, so they appear neither in the grid nor in cfs.
			If cf.activa Then
				cfs.Add(cf._id, cf)
				' Rows are appended in order before sorting, so i is the index of the row just
				' added.
				DataGridView1.Rows.Add()
				DataGridView1.Rows(i).Cells("id").Value = cf._id.ToString
				DataGridView1.Rows(i).Cells("sel").Value = True
				DataGridView1.Rows(i).Cells("nume").Value = cf.firma
				DataGridView1.Rows(i).Cells("ata").Value = 0
				Dim t As String = ""
				If cf.email <> "" Then t = "●"
				DataGridView1.Rows(i).Cells("email").Value = t
				t = ""
				If cf.tel <> "" Then t = "●"
				DataGridView1.Rows(i).Cells("tel").Value = t
				i += 1
			End If
		Next
		' Sorting reorders rows, so later code always reads a row's id from its cell rather than
		' relying on position.
		DataGridView1.Sort(DataGridView1.Columns("nume"), System.ComponentModel.ListSortDirection.Ascending)
		recalcul()
		btnsms.Enabled = True
		headcb.Enabled = True
		AddHandler stim.Tick, Sub() stick()
		stim.Enabled = True
		stim.Interval = 3000
	End Sub

	Private Sub Form_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
		DataGridView1.Width = Me.Width - 244
		DataGridView1.Height = Me.Height - 90
	End Sub

	''' <summary>
	''' This is type-ahead search. Typed keys accumulate and scroll to the first cell starting with
	''' them. Columns 0 and 1 are skipped: the hidden id and the check box.
	''' </summary>
	Private Sub Dialog_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
		' Runs on KeyDown despite the name; Backspace trims one character from the prefix.
		If e.KeyCode = Keys.Back Then
			If searchs.Length > 0 Then searchs = searchs.Substring(0, searchs.Length - 1)
		Else
			' The key's name is lowercased and "numpad" is removed, so NumPad5 adds "5".
			searchs &= New System.Windows.Forms.KeysConverter().ConvertToString(e.KeyCode).ToLower.Replace("numpad", "")
			For i = 0 To DataGridView1.Rows.Count - 1
				For c = 2 To DataGridView1.ColumnCount - 1
					If DataGridView1.Rows(i).Cells(c).Value.ToString.ToLower.StartsWith(searchs) Then
						DataGridView1.FirstDisplayedScrollingRowIndex = i
						' Setting both loop variables past their ends leaves both loops, so the
						' first match in row order wins.
						c = DataGridView1.ColumnCount : i = DataGridView1.Rows.Count
					End If
				Next
			Next
		End If
		' Disabling and re-enabling restarts the timer, so the 3 s count runs from the last
		' keystroke.
		stim.Enabled = False
		stim.Enabled = True
		sskey.Visible = True
	End Sub

	Public Sub stick()
		searchs = ""
		stim.Enabled = False
		sskey.Visible = False
	End Sub

	''' <summary>
	''' The check state is toggled by hand, so Indeterminate goes to Checked, and the new value is
	''' copied to every row.
	''' </summary>
	Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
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
		' Only left clicks in the check box column count, and only while no attachments exist.
		If e.Button = Windows.Forms.MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell AndAlso hti.ColumnIndex = 1 AndAlso ats.Count = 0 Then
			DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(hti.RowIndex).Cells("sel").Value
			recalcul()
		End If
	End Sub

	Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
		Dim tips As String = ""
		Dim thiscell As New Point(e.RowIndex, e.ColumnIndex)
		If thiscell <> lastcell Then
			If e.RowIndex >= 0 Then
				tips = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
				' For column 3 the tooltip lists attached file names, marks with (S) those whose
				' signature page is set (sign(0) > -1), then shows the sum in Romanian number
				' format.
				If e.ColumnIndex = 3 Then
					Dim t = DataGridView1.Rows(e.RowIndex).Cells(0).Value
					If ats.ContainsKey(t) Then
						tips = "Atașamente:"
						For Each s In ats(t)
							tips &= Environment.NewLine & IO.Path.GetFileName(s.file)
							If s.sign(0) > -1 Then tips &= " (S)"
						Next
					End If
					If sums.ContainsKey(t) Then tips &= Environment.NewLine & "Valoare {SUM} = " & sums(t).ToString("#,##0.00", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
				End If
				If e.ColumnIndex = 2 Then tips &= Environment.NewLine & "CUI " & DataGridView1.Rows(e.RowIndex).Cells(0).Value.ToString
				tips = Form1.dgvtext(tips)
			End If
			If tips = "" Then
				ToolTip1.RemoveAll()
			Else
				ToolTip1.AutoPopDelay = 15000
				ToolTip1.SetToolTip(sender, tips)
			End If
			lastcell = thiscell
		End If
	End Sub

	Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
		' Grid selection is cleared at once; the "sel" check box is the only selection the dialog
		' uses.
		sender.ClearSelection()
	End Sub

	Private Sub Dialog14_DragDrop(sender As Object, e As DragEventArgs) Handles MyBase.DragDrop
		Dim sls As New List(Of String)
		Dim ls As New List(Of String)
		' A failed read leaves the list empty, so nothing is loaded.
		Try
			ls.AddRange(e.Data.GetData(DataFormats.FileDrop))
		Catch ex As Exception

		End Try
		If ls.Count > 0 Then
			fistart.Text = "Se încarcă fișierele"
			For Each f In ls
				' Only existing files with a .pdf extension, compared case-insensitively, are
				' passed on.
				If IO.File.Exists(f) AndAlso IO.Path.GetExtension(f).ToLower = ".pdf" Then
					sls.Add(f)
				End If
			Next
			addpdf_list(sls)
		End If
	End Sub

	Private Sub Dialog14_DragEnter(sender As Object, e As DragEventArgs) Handles MyBase.DragEnter
		If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso Not IsNothing(e.Data.GetData(DataFormats.FileDrop)) Then
			' KeyState 5 is the left mouse button (1) plus Shift (4); only the label and the
			' effect differ, because the drop handler reads the files the same way.
			If e.KeyState = 5 Then
				e.Effect = DragDropEffects.Move
				fistart.Text = "Mutați fișierele aici"
			Else
				e.Effect = DragDropEffects.Copy
				fistart.Text = "Copiați fișierele aici"
			End If
			fistart.Visible = True
		End If
	End Sub

	Private Sub Form1_DragLeave(sender As Object, e As EventArgs) Handles MyBase.DragLeave
		fistart.Visible = False
	End Sub

	Private Sub btnaddpdf_Click(sender As Object, e As EventArgs) Handles btnaddpdf.Click
		Dim opf As New OpenFileDialog With {.Title = "Adaugă atașamente PDF", .Multiselect = True, .Filter = "Fișiere PDF|*.pdf"}
		If opf.ShowDialog() = Windows.Forms.DialogResult.OK Then
			Dim ls As New List(Of String)
			ls.AddRange(opf.FileNames)
			addpdf_list(ls)
		End If
	End Sub

	Private Sub btndel_Click(sender As Object, e As EventArgs) Handles btndel.Click
		' Drops all attachments and sums but keeps the check boxes; recalcul then re-enables the
		' header box and SMS.
		ats.Clear()
		sums.Clear()
		recalcul()
	End Sub

	''' <summary>
	''' Each batch gets its own worker; pr and the file list travel as a two-element array.
	''' </summary>
	Private Sub addpdf_list(ls As List(Of String))
		Dim bw As New System.ComponentModel.BackgroundWorker
		AddHandler bw.DoWork, AddressOf addpdf_bw
		AddHandler bw.RunWorkerCompleted, AddressOf addpdf_ready
		bw.RunWorkerAsync({Form1.pr, ls})
	End Sub
	Private Sub addpdf_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
		Dim pr As proces = e.Argument(0)
		Dim ls As List(Of String) = e.Argument(1)
		Dim err As String = ""
		' Results collect in local maps so the shared dictionaries are touched only in the Invoke
		' below.
		Dim lsums As New Dictionary(Of Long, Decimal)
		Dim lats As New Dictionary(Of Long, List(Of proces.oAtt))
		Dim cfc = pr.db.GetCollection(Of proces.oCf)("cf")
		For Each pdff In ls
			Dim file = IO.Path.GetFileName(pdff)
			Dim ltes As New MyLocationTextExtractionStrategy
			Dim rdr As iTextSharp.text.pdf.PdfReader = Nothing
			Try
				Dim pagetext As String = ""
				Dim cp As Integer = 1
				' Signature box as {page, x1, y1, x2, y2}; all -1 means no signature position.
				Dim signpoz As Integer() = {-1, -1, -1, -1, -1}
				rdr = New iTextSharp.text.pdf.PdfReader(pdff)
				Dim mxp = rdr.NumberOfPages
				' Pages 1 to 10 are read; after page 10 cp jumps to Max(11, mxp - 1), so a 30-page
				' file reads pages 1–10, 29 and 30, while a 12-page file reads all pages.
				While cp <= mxp
					' Setting myPage before each page lets the collected text points carry their
					' page number.
					ltes.myPage = cp
					pagetext &= iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(rdr, cp, ltes) & Environment.NewLine
					cp += 1
					If cp = 11 Then cp = Math.Max(cp, mxp - 1)
				End While
				rdr.Close()
				Dim m As System.Text.RegularExpressions.Match = Nothing
				Dim idf As Long = 0
				' Each template key, with "·" read as ".", is looked for in the text; the first
				' template that yields an id ends the loop.
				For Each acs In pr.mySet.acsig
					If pagetext.IndexOf(acs.Key.Replace("·", ".")) >= 0 Then
						For Each t In ltes.myPoints
							m = Form1.pr.reo_acccif.Match(t.text)
							Dim cf As String = ""
							While m.Success
								' Within one text chunk the last match that passes verif_cif is
								' kept.
								If pr.verif_cif(m.Groups(1).Captures(0).Value) Then cf = m.Groups(1).Captures(0).Value
								m = m.NextMatch
							End While
							If cf <> "" Then
								Dim tpoz As Integer() = {t.firstX, t.firstY, t.lastX, t.lastY}
								' A chunk matches when one coordinate equals the template's cifpoz
								' exactly and its paired coordinate is within 50 units; for
								' example, cifpoz starting at (100, 700) accepts a chunk starting
								' at (100, 660).
								If (acs.Value.cifpoz(0) = tpoz(0) AndAlso Math.Abs(acs.Value.cifpoz(1) - tpoz(1)) < 50) Or (acs.Value.cifpoz(1) = tpoz(1) AndAlso Math.Abs(acs.Value.cifpoz(0) - tpoz(0)) < 50) Or (acs.Value.cifpoz(2) = tpoz(2) AndAlso Math.Abs(acs.Value.cifpoz(3) - tpoz(3)) < 50) Or (acs.Value.cifpoz(3) = tpoz(3) AndAlso Math.Abs(acs.Value.cifpoz(2) - tpoz(2)) < 50) Then
									idf = cf
									Exit For
								End If
							End If
						Next
						If idf > 0 Then
							' sumcrt is the zero-based index of the reo_accsum match whose group 2
							' holds the amount.
							If acs.Value.sumcrt >= 0 Then
								Dim crt As Integer = 0
								m = pr.reo_accsum.Match(pagetext)
								While m.Success
									Dim val As String = m.Groups(2).Captures(0).Value.ToString.Replace(" ", "")
									If crt = acs.Value.sumcrt Then
										Dim d As Double = 0
										If val.Length > 3 Then
											' The third-to-last character decides the decimal
											' mark: "1,234.56" and "1.234,56" both become
											' "1234.56", and "1234" loses any separators; values
											' of three characters or fewer are left as they are.
											Select Case val.Substring(val.Length - 3, 1)
												Case "."
													val = val.Replace(",", "")
												Case ","
													val = val.Replace(".", "").Replace(",", ".")
												Case Else
													val = val.Replace(".", "").Replace(",", "")
											End Select
										End If
										' A value that fails to parse adds 0.
										Decimal.TryParse(val, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
										If Not lsums.ContainsKey(idf) Then lsums.Add(idf, 0)
										lsums(idf) += d
										Exit While
									End If
									crt += 1
									m = m.NextMatch
								End While
							End If
							' "Da" sets only the page to 0, "Fixă" uses the last page with a 140
							' by 35 box at the template's point, "Nu" keeps all -1, and any other
							' key is looked up as text.
							If acs.Value.signkey = "Da" Then
								signpoz(0) = 0
							ElseIf acs.Value.signkey = "Fixă" Then
								signpoz = {mxp, acs.Value.signpoz(0), acs.Value.signpoz(1), acs.Value.signpoz(0) + 140, acs.Value.signpoz(1) - 35}
							ElseIf acs.Value.signkey <> "Nu" Then
								signpoz(0) = 0
								For Each s In ltes.myPoints
									' Only letters, hyphens, parentheses and spaces are compared;
									' when several chunks match, the last one wins.
									If System.Text.RegularExpressions.Regex.Replace(s.text, "[^a-zA-ZÀ-žȘ-ț\-\(\) ]", "").Trim = acs.Value.signkey Then
										Dim px1 As Decimal = 0
										Dim py1 As Decimal = 0
										Dim pz1 As Decimal = 0
										' Text running left to right uses its coordinates directly
										' against the page width; otherwise the axes are swapped
										' and the page height is the limit.
										If s.firstX < s.lastX Then
											px1 = s.firstX : py1 = s.firstY : pz1 = rdr.GetPageSize(s.page).Width
										Else
											px1 = s.firstY : py1 = rdr.GetPageSize(s.page).Width - s.firstX : pz1 = rdr.GetPageSize(s.page).Height
										End If
										' Clamping keeps the 140-wide box inside the page and y at
										' least 40; on a 595-wide page, x = 500 becomes 450.
										px1 = Math.Min(px1, pz1 - 145) : py1 = Math.Max(py1, 40)
										signpoz = {s.page, px1, py1, px1 + 140, py1 - 35}
									End If
								Next
							End If
						End If
					End If
					If idf > 0 Then Exit For
				Next
				If idf = 0 Then
					' Fallback: the first run of 2 to 13 digits in the file name that passes
					' verif_cif.
					m = New System.Text.RegularExpressions.Regex("[.\-\d]{0}(\d{2,13})[.\-\d]{0}").Match(file)
					While m.Success
						If pr.verif_cif(m.Groups(1).Value) Then
							idf = m.Groups(1).Value
							Exit While
						End If
						m = m.NextMatch()
					End While
				End If
				' The id must exist in the database and also be loaded in this dialog; otherwise a
				' reason line is added to err.
				If idf > 0 Then
					Dim cl = cfc.Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", idf)).FirstOrDefault
					If Not IsNothing(cl) Then
						If cfs.ContainsKey(cl._id) Then
							If Not lats.ContainsKey(cl._id) Then lats.Add(cl._id, New List(Of proces.oAtt))
							lats(cl._id).Add(New proces.oAtt With {.file = pdff, .sign = signpoz})
						Else
							err &= file & " - Firmă neselectată (" & idf & ")" & Environment.NewLine
						End If
					Else
						err &= file & " - Firmă neidentificată (" & idf & ")" & Environment.NewLine
					End If
				Else
					err &= file & " - Format fișier neidentificat. Adăugați modele de fișiere PDF noi în Accesorii > Setări aplicație > Signer" & Environment.NewLine
				End If
			Catch ex As Exception
				If rdr IsNot Nothing Then rdr.Close()
				err &= file & " - " & ex.Message & Environment.NewLine
			End Try
		Next
		' The found sums and attachments are merged on the UI thread, which reads them.
		Me.Invoke(Sub()
					  For Each kv In lsums
						  If Not sums.ContainsKey(kv.Key) Then sums.Add(kv.Key, 0)
						  sums(kv.Key) += kv.Value
					  Next
					  For Each kv In lats
						  If Not ats.ContainsKey(kv.Key) Then ats.Add(kv.Key, New List(Of proces.oAtt))
						  ats(kv.Key).AddRange(kv.Value)
					  Next
				  End Sub)
		' Empty when every file was matched; addpdf_ready reports anything else.
		e.Result = err
	End Sub

	Private Sub addpdf_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
		If e.Result <> "" Then Form1.pr.probleme(e.Result)
		btnemail.Enabled = True
		For i = 0 To DataGridView1.Rows.Count - 1
			' Selection is reset to exactly the rows that have attachments from all batches so
			' far.
			DataGridView1.Rows(i).Cells("sel").Value = ats.ContainsKey(Long.Parse(DataGridView1.Rows(i).Cells("id").Value))
		Next
		recalcul()
		fistart.Visible = False
	End Sub

	Private Sub recalcul()
		Dim i As Integer = 0
		Dim isatt As Integer = 0
		For t = 0 To DataGridView1.Rows.Count - 1
			If DataGridView1.Rows(t).Cells("sel").Value Then i += 1
			Dim iw = Long.Parse(DataGridView1.Rows(t).Cells(0).Value)
			Dim sq As Integer = 0
			If ats.ContainsKey(iw) Then
				sq = ats(iw).Count
			End If
			isatt += sq
			' The "#" format turns 0 into an empty cell.
			DataGridView1.Rows(t).Cells("ata").Value = sq.ToString("#")
		Next
		fsum.Text = i
		If DataGridView1.Rows.Count > 0 Then
			' The header box shows Checked when all rows are selected, Unchecked when none are,
			' and Indeterminate otherwise.
			If i = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then headcb.CheckState = CheckState.Checked
			If i = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then headcb.CheckState = CheckState.Unchecked
			If i > 0 AndAlso i < DataGridView1.Rows.Count Then headcb.CheckState = CheckState.Indeterminate
		End If
		btnemail.Enabled = i > 0
		btnaddpdf.Text = If(isatt > 0, "      Atașamente (" & isatt & ")", "      Atașează fișiere")
		btndel.Enabled = isatt > 0
		' SMS is offered only when there are no attachments, and the header box is locked while
		' attachments exist.
		btnsms.Enabled = isatt = 0 AndAlso i > 0
		headcb.Enabled = isatt = 0
	End Sub

	Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click, btnsms.Click
		' One handler serves both buttons; the worker reads is_sms to choose the destination and
		' whether to build attachments.
		is_sms = sender.Name = "btnsms"
		btnemail.Enabled = False
		btnsms.Enabled = False
		pgr.Visible = True
		bgw = New System.ComponentModel.BackgroundWorker
		AddHandler bgw.DoWork, AddressOf emails_bw
		AddHandler bgw.RunWorkerCompleted, AddressOf emails_ready
		AddHandler bgw.ProgressChanged, AddressOf emails_ProgressChanged
		bgw.WorkerReportsProgress = True
		bgw.WorkerSupportsCancellation = True
		bgw.RunWorkerAsync(Form1.pr)
	End Sub

	Sub emails_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
		pgr.Value = e.ProgressPercentage
	End Sub

	Private Sub emails_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
		pgr.Style = ProgressBarStyle.Marquee
		If e.Error IsNot Nothing Then
			Form1.pr.probleme(e.Error.Message)
			' On a worker error, deletion of every uploaded file is started without waiting for
			' it.
			Dim bucket As New GridFS.GridFSBucket(Form1.pr.db)
			For Each d In dls
				bucket.DeleteAsync(d)
			Next
		ElseIf Not e.Cancelled Then
			Dim dit As New Dialog22
			dit.cat = "Email notificări"
			dit.drs = drs
			If is_sms Then dit.cat = "SMS notificări"
			' Cancelling Dialog22 also deletes the uploads; the form closes whatever the outcome.
			If dit.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
				Dim bucket As New GridFS.GridFSBucket(Form1.pr.db)
				For Each d In dls
					bucket.DeleteAsync(d)
				Next
			End If
		End If
		dls.Clear()
		pgr.Style = ProgressBarStyle.Continuous
		btnemail.Enabled = True
		btnsms.Enabled = True
		pgr.Visible = False
		Me.Close()
	End Sub

	Private Sub emails_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
		' Only 0 is ever reported, so the bar stays at the start until the marquee.
		bgw.ReportProgress(0)
		Dim pr As proces = e.Argument
		drs.Clear()
		ets.Clear()
		Dim bucket As New GridFS.GridFSBucket(pr.db)
		For i = 0 To DataGridView1.Rows.Count - 1
			If DataGridView1.Rows(i).Cells("sel").Value Then
				Dim cf = cfs.Item(Long.Parse(DataGridView1.Rows(i).Cells(0).Value))
				Dim pi As String = "NOTIFICARE"
				' Email goes to the address stored under "NOTIFICARE" when present, otherwise to
				' the general address; SMS uses the phone number.
				Dim dest As String = If(cf.emailfi.ContainsKey(pi), cf.emailfi(pi), cf.email)
				If is_sms Then dest = cf.tel
				' Rows with an empty destination produce no entry in drs.
				If dest <> "" Then
					Dim t = cf._id & ":" & dest
					If pr.mySet.etcumul = 1 Then t &= ":" & i.ToString

					Dim dr As New Dialog22.oDr
					dr.cf = cf
					dr.dest = dest
					If Not is_sms Then

						Dim vars As New Dictionary(Of String, String)
						Dim var As String = ""
						' SUM is an empty string for records without a sum.
						If sums.ContainsKey(cf._id) Then var = sums(cf._id).ToString("#,##0.00", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
						vars.Add("SUM", var)
						dr.vars = vars

						If ats.ContainsKey(cf._id) Then
							For Each a In ats(cf._id)
								Using stream As New IO.FileStream(a.file, IO.FileMode.Open, IO.FileAccess.Read)
									' Each file is stored under a freshly generated name, while
									' oAtt.file keeps the original file name for display.
									Dim nid As ObjectId = bucket.UploadFromStream(ObjectId.GenerateNewId().ToString & "_doc.pdf", stream)
									stream.Close()
									dr.ats.Add(New proces.oAtt With {._id = nid, .file = IO.Path.GetFileName(a.file), .sign = a.sign})
									dls.Add(nid)
								End Using
							Next
						End If

					End If
					drs.Add(dr)
				End If
			End If
		Next
	End Sub

End Class
