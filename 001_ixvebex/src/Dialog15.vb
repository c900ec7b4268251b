' Shows email records from the MongoDB "em" collection in a grid and lets the user search, sort,
' authorize senders and delete records for reprocessing. On load it applies the sort and search
' saved in Form1, then calls showtabelemail, which a 5-second timer calls again to refresh the
' grid. The query comes from the filters, sort and limit held in Form1, and the status labels come
' from the "up" document whose _id is "em". A left click on a cell loads that row's record into
' myClickEm and stores its position in mycell, and the context-menu handlers then act on that
' record. The "tx" collection keeps search history for the search button's drop-down menu.
Imports MongoDB.Bson
Imports MongoDB.Driver
Public Class Dialog15
    '------------------------------------------------------
    '-- flux instrumente
    '------------------------------------------------------
    Private myClickEm As proces.oEm = Nothing
    ''' <summary>
    ''' Drives the periodic refresh: Load sets it to tick every 5000 ms, and Closed turns it off.
    ''' </summary>
    Dim tmr As New Timer
    ''' <summary>
    ''' Holds the last clicked cell with X as the row index and Y as the column index; Cauta_Click
    ''' reads it back in that order.
    ''' </summary>
    Dim mycell As New Point(-1, -1)
    ''' <summary>
    ''' Holds the cell the mouse last hovered over, as (row, column), so hover work runs only when
    ''' the cell changes; (-1,-1) means no cell.
    ''' </summary>
    Dim lastcell As New Point(-1, -1)
    ''' <summary>
    ''' Holds the mouse-down position, so a header click can be told apart from a column drag;
    ''' MouseUp resets it.
    ''' </summary>
    Dim mspt As Point = Nothing
    ''' <summary>
    ''' Row of the last cell click; MenuEmail_Closing resets that row's text colour.
    ''' </summary>
    Dim lastrow = 0
    Dim closeMenuTbl As Boolean = False
    ''' <summary>
    ''' History menu built by the search button; it is disposed before each rebuild and when the
    ''' form closes.
    ''' </summary>
    Dim tbchs As ContextMenuStrip = Nothing
    '-- sorter
    Private sort_column As DataGridViewColumn = Nothing
    Private sort_order As SortOrder = SortOrder.None
    '------------------------------------------------------
    '-- initializari
    '------------------------------------------------------
    Private Sub Dialog15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '-- autorefresh si initializare
        AddHandler tmr.Tick, AddressOf tkr
        ' 5000 ms, so showtabelemail runs every five seconds while the form is open.
        tmr.Interval = 5000
        tmr.Enabled = True
        '-- preia filtru sortare si cautare
        If Form1.myfsort.ContainsKey("em") Then
            ' Applies the saved sort for "em" before the first query, so the first grid fill
            ' already uses it.
            Form1.tbsort_Change(Form1.myfsort("em").col, Form1.myfsort("em").ord)
        End If
        ' Restores a saved, non-empty search text; assigning Text raises TextChanged, which runs
        ' the filter handler.
        If Form1.myfsearch.ContainsKey("em") AndAlso Form1.myfsearch("em") <> "" Then
            emfsearch.Text = Form1.myfsearch("em")
        End If
        '-- afișează grid
        showtabelemail()
    End Sub
    Private Sub Dialog15_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        tmr.Enabled = False
        ' The history menu is created only after the search button is used, so it may still be
        ' Nothing here.
        If tbchs IsNot Nothing Then tbchs.Dispose()
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' The search panel and the text box keep fixed margins of 230 and 275 pixels from the form
        ' width.
        Dim twidth As Integer = Me.Width - 230
        panelemsearch.Width = twidth
        twidth = Me.Width - 275
        emfsearch.Width = twidth
    End Sub
    '------------------------------------------------------
    '-- flux date/baza de date
    '------------------------------------------------------
    Private Sub tkr(ByVal sender As Object, ByVal e As System.EventArgs)
        '-- rulare periodica
        showtabelemail()
    End Sub
    Sub showtabelemail()
        ' Reads the status document with _id "em"; if it is missing, the status labels keep their
        ' previous values.
        Dim upd As proces.oUp = Form1.pr.db.GetCollection(Of proces.oUp)("up").Find(Builders(Of proces.oUp).Filter.Eq(Function(x) x._id, "em")).FirstOrDefault
        If IsNothing(upd) = False Then
            '-- actualizează status db
            emupd.Text = upd.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
            emibox.Text = upd.stare_text
            emibox.Visible = (upd.stare_text <> "")
            ' Marks the update time as stale when it is more than five minutes old: an update at
            ' 12:00 shown at 12:06 turns orange-red, while one at 12:03 stays in the normal
            ' colour.
            If upd.data.ToLocalTime < DateTime.Now.AddMinutes(-5) Then emupd.ForeColor = Color.OrangeRed Else emupd.ForeColor = SystemColors.ControlText
        End If
        '-- trece prin filtrele de sortare/cautare
        Dim myitems As List(Of proces.oEm) = Form1.pr.db.GetCollection(Of proces.oEm)("em").Find(Form1.myFiltersEm).Sort(Form1.mySortEm).Limit(Form1.pr.myLimit).ToList
        '-- afișează rezultatele
        Dim myc As Integer = 0
        ' Rows are overwritten in place, and a row is added only when the result list is longer
        ' than the grid. For example, with 8 existing rows and 5 results, rows 0–4 are rewritten
        ' and the While loop below removes the other three.
        For Each item As proces.oEm In myitems
            If myc >= DataGridView1.Rows.Count Then
                DataGridView1.Rows.Add()
            End If
            ' Column 0 holds the record _id as text, which the click and re-analysis handlers
            ' parse back into an ObjectId.
            DataGridView1.Rows(myc).Cells(0).Value = item._id.ToString
            DataGridView1.Rows(myc).Cells("emdata").Value = item.data.ToLocalTime.ToString("yyyy-MM-dd HH:mm")
            DataGridView1.Rows(myc).Cells("emexpe").Value = item.expe
            DataGridView1.Rows(myc).Cells("emdest").Value = item.dest
            DataGridView1.Rows(myc).Cells("emfirma").Value = item.firma
            DataGridView1.Rows(myc).Cells("emcui").Value = item.cui
            DataGridView1.Rows(myc).Cells("emamef").Value = item.amef
            DataGridView1.Rows(myc).Cells("emstare_text").Value = item.stare_text
            DataGridView1.Rows(myc).Cells("emusn").Value = item.usn
            DataGridView1.Rows(myc).DefaultCellStyle.BackColor = Form1.tabelrowcolor(item.stare_tip, False, False)
            myc += 1
        Next
        '-- curăţe restul
        While DataGridView1.Rows.Count > myc
            ' Always removes the row at index myc, because each removal shifts the next surplus
            ' row into that index.
            DataGridView1.Rows.Remove(DataGridView1.Rows(myc))
        End While
        ' The counter shows how many rows are displayed, after formatting by Form1.to10k.
        emfsc.Text = Form1.to10k(DataGridView1.Rows.Count)
    End Sub
    '-- gridview click
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hittest As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        '-- deschide meniu email
        If e.Button = MouseButtons.Left AndAlso hittest.Type = DataGridViewHitTestType.Cell Then
            ' Stored as (row, column), matching the order used by mycell everywhere else.
            mycell = New Point(hittest.RowIndex, hittest.ColumnIndex)
            myClickEm = Form1.pr.db.GetCollection(Of proces.oEm)("em").Find(Builders(Of proces.oEm).Filter.Eq(Function(x) x._id, New ObjectId(DataGridView1.Rows(hittest.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
            ' If the record is gone, for example deleted since the last refresh, no menu opens and
            ' myClickEm stays Nothing.
            If IsNothing(myClickEm) Then Exit Sub
            ' Each authorize item is enabled only for one exact stare_tip value: 12 for the email
            ' item and 22 for the company item.
            AutorizeazaEmail.Enabled = myClickEm.stare_tip = 12
            AutorizeazaFirma.Enabled = myClickEm.stare_tip = 22
            lastrow = hittest.RowIndex
            '-- activează comanda caută in coloane vizibile
            Dim mytxt As String = DataGridView1.Rows(hittest.RowIndex).Cells(hittest.ColumnIndex).Value.ToString
            ' The search-by-value item appears only for the listed data columns and only when the
            ' cell text has at least two characters. The menu label is cut to 10 characters plus
            ' "…", so a 15-character value shows its first 10; Cauta_Click still uses the full
            ' cell value.
            If {"emdata", "emexpe", "emdest", "emfirma", "emcui", "emamef", "emstare_text", "emusn"}.Contains(DataGridView1.Columns(hittest.ColumnIndex).Name) AndAlso mytxt.Length > 1 Then
                If mytxt.Length > 10 Then mytxt = mytxt.Substring(0, 10) + "…"
                Cauta.Text = "Caută " + mytxt
                Cauta.Visible = True
            Else
                Cauta.Visible = False
            End If
            MenuEmail.Show(DataGridView1, New Point(e.X, e.Y))
        End If
        '-- click pe header de tabel - sortare
        If e.Button = MouseButtons.Left AndAlso hittest.Type = DataGridViewHitTestType.ColumnHeader AndAlso DataGridView1.Columns(hittest.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
            ' Counts as a click only if the pointer moved less than 2 pixels since mouse-down. A
            ' down at (10,5) and a click at (11,5) give a distance of 1, so the sort changes; a
            ' larger move is treated as a drag and ignored.
            If mspt <> Nothing AndAlso Math.Sqrt((Math.Abs(mspt.X - e.X)) ^ 2 + (Math.Abs(mspt.Y - e.Y)) ^ 2) < 2 Then
                '-- suntem pe click, nu pe drag
                Form1.tbsort_Change(DataGridView1.Columns(hittest.ColumnIndex).Name, SortOrder.None)
                '-- afisează tabel din nou
                showtabelemail()
            End If
        End If
    End Sub
    '-- hover col popup cu valoarea celulei
    Private Sub DataGridView1_CellMouseMove(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim ms As String = ""
        Dim currentcell As New Point(e.RowIndex, e.ColumnIndex)
        ' Hover work runs once per cell change: the old row's highlight is cleared first, then the
        ' new row is coloured.
        If currentcell <> lastcell Then
            rowleavecolor(sender)
            '-- trece pe noul rand
            If e.RowIndex >= 0 Then
                Dim cbc As Object = sender.Rows(currentcell.X).DefaultCellStyle.BackColor
                '-- hover low
                If currentcell.X >= 0 Then
                    ' Picks the hover text colour from the row's luminance, weighting red, green
                    ' and blue by 0.2126, 0.7152 and 0.0722. A white row gives 255, which is 200
                    ' or more, so it gets magenta; a row of (139,0,0) gives about 29.6, so it gets
                    ' light yellow.
                    If cbc.R * 0.2126 + cbc.G * 0.7152 + cbc.B * 0.0722 < 200 Then
                        cbc = Color.LightYellow
                    Else
                        cbc = Color.Magenta
                    End If
                End If
                ' Column 0 (the id) is skipped, and only cells without their own text colour are
                ' tinted, so rowleavecolor can safely reset just these two colours.
                For i = 1 To sender.Columns.Count - 1
                    If sender.Rows(currentcell.X).Cells(i).Style.ForeColor = Nothing Then
                        sender.Rows(currentcell.X).Cells(i).Style.ForeColor = cbc
                    End If
                Next
                If sender.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
                    ms = sender.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                    '-- textul de hover este cel din celula curenta
                    ms = Form1.dgvtext(ms)
                End If
            End If
            ' An empty hover text removes every tooltip, so a value from an earlier cell does not
            ' linger.
            If ms = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, ms)
            End If
            lastcell = currentcell
        End If
    End Sub
    Private Sub DataGridView1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.MouseLeave
        '-- curăţă la ieşirea mouse-ului din tabel
        If MenuEmail.Visible = False Then
            rowleavecolor(sender)
            lastcell = New Point(-1, -1)
        End If
    End Sub
    Public Sub rowleavecolor(ByVal sender As DataGridView)
        ' The bounds check covers a refresh that removed rows, leaving lastcell pointing past the
        ' end of the grid.
        If lastcell.X >= 0 AndAlso lastcell.X < sender.Rows.Count Then
            For col As Integer = 1 To sender.Columns.Count - 1
                ' Only light yellow and magenta are reset, so cell colours set elsewhere survive
                ' leaving the row.
                If {Color.LightYellow, Color.Magenta}.Contains(sender.Rows(lastcell.X).Cells(col).Style.ForeColor) Then
                    sender.Rows(lastcell.X).Cells(col).Style.ForeColor = Nothing
                End If
            Next
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        ' Clears every selection as soon as it changes, so no row ever shows as selected.
        DataGridView1.ClearSelection()
    End Sub
    '-- sedintele de sortare in gridul principal (poz mouse)
    Private Sub DataGridView1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DataGridView1.MouseDown
        mspt = New Point(e.X, e.Y)
    End Sub
    Private Sub DataGridView1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DataGridView1.MouseUp
        mspt = Nothing
    End Sub
    '-- sedintele de sortare in gridul principal (desen header)
    Private Sub DataGridView1_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        Dim dgv As DataGridView = CType(sender, DataGridView)
        '-- header de colună - trebuie să desenez ceva ?
        If e.RowIndex = -1 AndAlso e.ColumnIndex > -1 Then
            ' Header cells are drawn by hand: background, then the title, then a purple ▲ or ▼ on
            ' the right when the column has a sort direction. Setting Handled stops the grid's own
            ' drawing.
            e.PaintBackground(e.CellBounds, False)
            '-- desenează titlul coloanei
            TextRenderer.DrawText(e.Graphics, String.Format("{0}", e.FormattedValue), e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter)
            If dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection <> SortOrder.None Then
                TextRenderer.DrawText(e.Graphics, If(dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending, "▲", "▼"), e.CellStyle.Font, e.CellBounds, Color.Purple, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            End If
            e.Handled = True
        End If
    End Sub
    '-- meniu Email
    Private Sub MenuEmail_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles MenuEmail.Closing
        ' lastrow is checked against the row count because a timer refresh may have shortened the
        ' grid while the menu was open.
        If lastrow < DataGridView1.Rows.Count Then DataGridView1.Rows(lastrow).DefaultCellStyle.ForeColor = Color.Black
    End Sub
    '------------------------------------------------------
    '-- flux Cautare
    '------------------------------------------------------
    '-- setup se modifica in bază de date + autorefresh
    Private Sub fsearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles emfsearch.TextChanged
        ' The refresh icon is the default; it changes to the asterisk only for real, non-empty
        ' search text.
        emfss.Image = My.Resources.refresh
        ' The filter object is built from the box for any text other than the placeholder,
        ' including empty text.
        If sender.Text <> "Caută..." Then
            Dim myfilters As Form1.tbfilters = New Form1.tbfilters(sender)
            If sender.Text <> "" Then
                emfss.Image = My.Resources.asterisk
            End If
        End If
    End Sub
    '-- focus in text box, clear pentru textul implicit
    Private Sub fsearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles emfsearch.GotFocus
        ' Clears the "Caută..." placeholder on entry, so typing starts from an empty box.
        If sender.Text = "Caută..." Then
            sender.Text = ""
        End If
    End Sub
    '-- lost focus - aici facem trigger doar daca nu exista deja
    Private Sub fsearch_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles emfsearch.LostFocus
        ' Puts the placeholder back in silver when the box is left empty, then runs the
        ' TextChanged logic explicitly so the filter is re-evaluated even if the text did not
        ' change.
        If sender.Text = "" Then
            sender.Text = "Caută..."
            sender.SelectAll()
            sender.SelectionColor = Color.Silver
            sender.DeselectAll()
        End If
        fsearch_TextChanged(sender, EventArgs.Empty)
    End Sub
    '-- meniu sterge istoric / click set
    Private Sub cautms_Click(sender As Object, e As EventArgs)
        ' Attached by AddressOf when the history menu is built. The red "Șterge istoric" item
        ' deletes all "em" history entries; any other item copies its text into the search box and
        ' runs the lost-focus path.
        If sender.Text = "Șterge istoric" Then
            Form1.pr.db.GetCollection(Of proces.oTx)("tx").DeleteMany(Builders(Of proces.oTx).Filter.Eq(Function(x) x.tip, "em"))
            sender.Image = My.Resources.cross
        Else
            emfsearch.Text = sender.Text
            fsearch_LostFocus(emfsearch, EventArgs.Empty)
        End If
    End Sub
    '-- buton search
    Private Sub etfss_Click(sender As Object, e As EventArgs) Handles emfss.Click
        '-- salvează în istoric valorile căutate deocamdată numai când se închide filtrul
        Dim cltx = Form1.pr.db.GetCollection(Of proces.oTx)("tx")
        Dim myval As String = emfsearch.Text
        Dim mytip As String = "em"
        ' The placeholder and empty text are never saved. A text already in the history is neither
        ' inserted again nor triggers the trimming, so the 15-entry cap is applied only when a new
        ' value is added.
        If myval <> "Caută..." AndAlso myval <> "" Then
            '-- jos la 15 tranzactii/utilizator, le ștergem pe cele mai vechi
            If cltx.CountDocuments(Builders(Of proces.oTx).Filter.And(
                Builders(Of proces.oTx).Filter.Eq(Function(x) x.tip, mytip),
                Builders(Of proces.oTx).Filter.Eq(Function(x) x.text, myval) _
                )) = 0 Then
                ' Everything after the 14 newest entries is deleted.
                ' The insert that follows then makes 15. For example, 20 stored entries lose 6,
                ' and the insert brings the total back to 15.
                Dim todel As List(Of proces.oTx) = cltx.Find(Builders(Of proces.oTx).Filter.Eq(Function(x) x.tip, mytip)).Sort(Builders(Of proces.oTx).Sort.Descending(Function(x) x._id)).Skip(14).ToList
                Dim mydel As New List(Of ObjectId)
                For Each piece As proces.oTx In todel
                    mydel.Add(piece._id)
                Next
                If mydel.Count > 0 Then cltx.DeleteMany(Builders(Of proces.oTx).Filter.In(Function(x) x._id, mydel))
                '-- insereaza valoarea curenta
                cltx.InsertOne(New proces.oTx With {._id = ObjectId.GenerateNewId(), .tip = mytip, .text = myval})
            End If
            ' The tick icon appears whenever a real search value was submitted, whether or not it
            ' was new.
            sender.Image = My.Resources.tick
        End If
        '-- construieşte meniul
        Dim mytx As List(Of proces.oTx) = cltx.Find(Builders(Of proces.oTx).Filter.Eq(Function(x) x.tip, mytip)).Sort(Builders(Of proces.oTx).Sort.Descending(Function(x) x._id)).ToList
        If mytx.Count > 0 Then
            If tbchs IsNot Nothing Then tbchs.Dispose()
            tbchs = New ContextMenuStrip() With {.ShowImageMargin = False}
            For Each piece As proces.oTx In mytx
                ' Each item's name combines the type, "caut_" and the entry _id, which keeps the
                ' names distinct.
                tbchs.Items.Add(New ToolStripMenuItem(piece.text, Nothing, AddressOf cautms_Click, mytip + "caut_" + piece._id.ToString))
            Next
            Dim eraseitem As New ToolStripMenuItem("Șterge istoric", Nothing, AddressOf cautms_Click, mytip + "caut_xdel") With {.ForeColor = Color.Red}
            tbchs.Items.Add(eraseitem)
            tbchs.Show(sender, New Point(0, sender.Height))
        End If
    End Sub
    '-- meniu caută dupa valoarea celulei
    Private Sub Cauta_Click(sender As Object, e As EventArgs) Handles Cauta.Click
        Dim emschtb As RichTextBox = emfsearch
        ' The column header text decides the search term format: a "CIF" column adds the bare
        ' value, and any other column adds Header="value". For example, header Firma with value
        ' ABC adds Firma="ABC".
        Dim mycol As String = DataGridView1.Columns(mycell.Y).HeaderText
        Dim myrow As String = DataGridView1.Rows(mycell.X).Cells(mycell.Y).Value.ToString
        If mycol <> "CIF" Then
            myrow = mycol + "=""" + myrow + """"
        End If
        If emschtb.Text = "Caută..." Then emschtb.Text = ""
        ' Clicking the same cell again toggles its term off, because the text already contains
        ' that exact term.
        If emschtb.Text.Contains(myrow) Then
            '-- scoate termenul de cautare
            emschtb.Text = emschtb.Text.Replace(myrow, "")
        Else
            '-- adauga termenul de cautare
            If emschtb.Text <> "" Then
                emschtb.Text += " "
            End If
            emschtb.Text += myrow
        End If
        '-- actualizate filtrele si rezultatele
        fsearch_LostFocus(emschtb, EventArgs.Empty)
        showtabelemail()
    End Sub
    '-- tooltip filtru search - numar maxim de inregistrari cu filtrele curente
    Private Sub emfsc_MouseHover(sender As Object, e As EventArgs) Handles emfsc.MouseHover
        ' Counts every document in "em" with an empty filter, so the tooltip shows the displayed
        ' count against the full collection total.
        Dim emtot As Long = Form1.pr.db.GetCollection(Of proces.oEt)("em").CountDocuments(Builders(Of proces.oEt).Filter.Empty)
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, sender.Text & " din " & emtot & " mesaje afișate")
    End Sub
    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '///   flux menu instrumente
    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '-- reanaliză
    Private Sub ReanalizeazaMesajeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReanalizeazaMesajeToolStripMenuItem.Click
        ' After confirmation, each grid row that is still visible is looked up by its _id, and the
        ' found record is passed to em_retry. Rows whose record is already gone are skipped.
        If MessageBox.Show("Încearcă din nou analiza pentru toate obiectele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim myitems As New List(Of proces.oEm)
            Dim cle = Form1.pr.db.GetCollection(Of proces.oEm)("em")
            For i = 0 To DataGridView1.Rows.Count - 1
                '-- comentează următoarele linii pentru ca analiza să se facă indiferent de vizibil
                If DataGridView1.Rows(i).Visible Then
                    Dim obj As proces.oEm = cle.Find(Builders(Of proces.oEm).Filter.Eq(Function(x) x._id, New ObjectId(DataGridView1.Rows(i).Cells(0).Value.ToString))).FirstOrDefault
                    If IsNothing(obj) = False Then em_retry(obj)
                End If
            Next
            showtabelemail()
        End If
    End Sub

    '-- emails
    Private Sub AutorizeazaEmail_Click(sender As Object, e As EventArgs) Handles AutorizeazaEmail.Click
        '-- ia obj firmă
        Dim cfs As IMongoCollection(Of proces.oCf) = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
        ' Looks up the company by the message's cui. If no company document exists, nothing is
        ' changed.
        Dim cf As proces.oCf = cfs.Find(Builders(Of proces.oCf).Filter.Eq(Function(x) x._id, myClickEm.cui)).FirstOrDefault
        If IsNothing(cf) = False Then
            '-- adauga email expeditor
            If cf.email <> "" Then cf.email += ","
            cf.email += myClickEm.expe
            ' Writes back only the email field, so the rest of the company document stays as
            ' stored.
            cfs.UpdateOne(Builders(Of proces.oCf).Filter.Eq(Function(x) x._id, myClickEm.cui), Builders(Of proces.oCf).Update.Set(Function(x) x.email, cf.email))
            '-- reanalizează
            em_retry(myClickEm)
            '-- reafișează
            showtabelemail()
        End If
    End Sub
    Private Sub AutorizeazaFirma_Click(sender As Object, e As EventArgs) Handles AutorizeazaFirma.Click
        '-- ia obj firmă
        Dim cfs As IMongoCollection(Of proces.oCf) = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
        Dim cf As proces.oCf = cfs.Find(Builders(Of proces.oCf).Filter.Eq(Function(x) x._id, myClickEm.cui)).FirstOrDefault
        ' Acts only when no company exists for the cui, creating one with firma "?", the sender as
        ' its only email and the current user as usn.
        If IsNothing(cf) = True Then
            '-- creează obj cf
            cf = New proces.oCf With {._id = myClickEm.cui, .firma = "?", .email = myClickEm.expe, .usn = Form1.pr.myUsername}
            cfs.InsertOne(cf)
            '-- reanalizează
            em_retry(myClickEm)
            '-- reafișează
            showtabelemail()
        End If
    End Sub
    '---------------------------------------------------------------------------------------------------
    '--- rapoarte
    '---------------------------------------------------------------------------------------------------
    '-- sumar mesaje EMS
    Private Sub RaportMesaje_Click(sender As Object, e As EventArgs) Handles RaportMesaje.Click
        '-- afiseaza dialogul
        Dialog13.tip = "EMS"
        ' The report dialog's type must be set to "EMS" before it opens modally.
        Dialog13.ShowDialog()
    End Sub
    ''' <summary>
    ''' Works on myClickEm, the record loaded by the last cell click.
    ''' </summary>
    Private Sub ReanalizeazaMesajul_Click(sender As Object, e As EventArgs) Handles ReanalizeazaMesajul.Click
        '-- reanalizează
        em_retry(myClickEm)
        '-- reafișează
        showtabelemail()
    End Sub
    ''' <summary>
    ''' Deletes the message document with this _id from "em"; the handlers above then refresh the
    ''' grid.
    ''' </summary>
    Public Sub em_retry(ByVal myEm As proces.oEm)
        Form1.pr.db.GetCollection(Of proces.oEm)("em").DeleteOne(Builders(Of proces.oEm).Filter.Eq(Function(x) x._id, myEm._id))
    End Sub
    Private Sub btninstrumente_Click(sender As Object, e As EventArgs) Handles btninstrumente.Click
        ' Opens the tools menu directly below its button.
        MenuInstrumente.Show(btninstrumente, New Point(0, btninstrumente.Height))
    End Sub
End Class
