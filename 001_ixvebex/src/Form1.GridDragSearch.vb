' Adds mouse and search behaviour to the form's six record grids. It handles hover cleanup,
' drag-out of exported records as files, suppressed selection, custom header painting, search-box
' placeholders, a per-type search history stored in MongoDB, and toggling column filters into the
' search text. MouseDown stores the press point in mspt, and the per-grid MouseMove handlers use
' that point to detect a drag, look up the pressed row's document and start a file-copy drag. The
' search boxes share the placeholder "Caută...". fsearch_LostFocus always ends by calling
' fsearch_TextChanged, so the history menu and Cauta_Click refresh a box by routing through
' LostFocus.
Imports IO = System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports System.Math
Imports System.IO
Imports Microsoft.Win32
Imports System.IO.Compression
Imports System.Web

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' While any of the six menus is open, the hover colouring and lastcell are left as they are.
    ''' Otherwise the last hovered row is uncoloured and lastcell is set to (-1,-1), so
    ''' rowleavecolor's bounds check skips it until a new row is recorded.
    ''' </summary>
    Private Sub DataGridView_MouseLeave(sender As Object, e As EventArgs) Handles DataGridView1.MouseLeave, DataGridView2.MouseLeave, DataGridView3.MouseLeave, DataGridView4.MouseLeave, DataGridView5.MouseLeave, DataGridView6.MouseLeave
        If MenuDecl.Visible Or MenuFact.Visible Or MenuTran.Visible Or MenuSpv.Visible Or MenuAc.Visible Or MenuFirme.Visible Then
        Else
            rowleavecolor(sender)
            lastcell = New Point(-1, -1)
        End If
    End Sub

    ''' <summary>
    ''' lastcell.X is used as a row index and is bounds-checked because the grid may have fewer rows
    ''' by now. Column 0 is skipped. Only cells coloured LightYellow or Magenta are reset, so any
    ''' other custom fore colour survives. Setting Nothing makes the cell fall back to its inherited
    ''' style colour.
    ''' </summary>
    Public Sub rowleavecolor(sender As DataGridView)
        If lastcell.X >= 0 AndAlso lastcell.X < sender.Rows.Count Then
            For j = 1 To sender.Columns.Count - 1
                If Array.IndexOf({Color.LightYellow, Color.Magenta}, sender.Rows(lastcell.X).Cells(j).Style.ForeColor) >= 0 Then
                    sender.Rows(lastcell.X).Cells(j).Style.ForeColor = Nothing
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns "" for text of 20 characters or fewer and for the string a Bitmap cell value gives
    ''' from ToString. Text that already has line breaks comes back unchanged. Anything else is
    ''' word-wrapped at spaces.
    ''' </summary>
    Public Function dgvtext(text As String) As String
        Dim vl As String = ""
        If text.Length > 20 AndAlso Not text = "System.Drawing.Bitmap" Then
            If Not text.Contains(Environment.NewLine) Then
                Dim tx As String = ""
                For Each dz As String In text.Split(" ")
                    ' tx holds the current line, including the leading space added before each
                    ' word. If tx is 55 characters and the next word is 5, the sum 60 reaches the
                    ' limit, so the word starts a new line. With a 4-letter word it stays on the
                    ' line.
                    If tx.Length + dz.Length >= 60 Then
                        vl &= Environment.NewLine
                        tx = ""
                    Else
                        vl &= " "
                        tx &= " "
                    End If
                    vl &= dz
                    tx &= dz
                Next
                ' Removes the space that the first word always receives from the Else branch.
                vl = Trim(vl)
            Else
                vl = text
            End If
        End If
        Return vl
    End Function

    Private Sub DataGridView1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown, DataGridView2.MouseDown, DataGridView3.MouseDown, DataGridView4.MouseDown, DataGridView5.MouseDown
        ' Press point in grid client coordinates, read by the MouseMove handlers below.
        mspt = New Point(e.X, e.Y)
    End Sub

    Private Sub DataGridView1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseUp, DataGridView2.MouseUp, DataGridView3.MouseUp, DataGridView4.MouseUp, DataGridView5.MouseUp
        ' Nothing for a Point is (0,0). The MouseMove handlers read mspt = Nothing as no press in
        ' progress.
        mspt = Nothing
    End Sub

    Private Sub DataGridView1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseMove
        ' The hit test uses the press point, not the current one, so the dragged row is the one
        ' first pressed even after the pointer has moved onto another row.
        Dim mhti = DataGridView1.HitTest(mspt.X, mspt.Y)
        If mhti.RowIndex >= 0 Then
            ' A drag starts only beyond 10 pixels of straight-line travel. A move of 6 right and 9
            ' down gives sqrt(117) ≈ 10.8 and starts a drag, while 6 and 8 gives exactly 10 and
            ' does not.
            If Not mspt = Nothing AndAlso Sqrt((Abs(mspt.X - e.X)) ^ 2 + (Abs(mspt.Y - e.Y)) ^ 2) > 10 Then
                ' Column 0 must hold the record's ObjectId as a hex string. If no "de" document
                ' matches, nothing below runs and mspt is kept, so every further move repeats the
                ' query.
                myClickDe = pr.db.GetCollection(Of proces.oDe)("de").Find(Builders(Of proces.oDe).Filter.Eq("_id", New ObjectId(DataGridView1.Rows(mhti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                If Not IsNothing(myClickDe) Then
                    Dim path As New Collections.Specialized.StringCollection
                    Me.Cursor = Cursors.WaitCursor
                    ' The record is exported into its own folder under the temp directory, named
                    ' after its id. All top-level files found there become the drag payload.
                    Dim xpath As String = pr.AppData & "temp\" & myClickDe._id.ToString & "_export"
                    pr.export_de(myClickDe, Nothing, xpath)
                    ' Only files directly in the export folder are offered; subfolders are
                    ' ignored.
                    For Each FileToInc As IO.FileInfo In New IO.DirectoryInfo(xpath).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                        path.Add(FileToInc.FullName)
                    Next
                    If path.Count > 0 Then
                        Dim dataObject1 As New DataObject
                        dataObject1.SetFileDropList(path)
                        ' The cursor is reset before DoDragDrop because that call blocks until the
                        ' drop ends.
                        Me.Cursor = Cursors.Default
                        DataGridView1.DoDragDrop(dataObject1, DragDropEffects.Copy)
                    End If
                    Me.Cursor = Cursors.Default
                    ' Clearing the press point stops further movement from exporting and dragging
                    ' again before the next MouseDown.
                    mspt = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag-out sequence as grid 1, using the "sp" collection and export_sp.
    ''' </summary>
    Private Sub DataGridView2_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView2.MouseMove
        Dim mhti = DataGridView2.HitTest(mspt.X, mspt.Y)
        If mhti.RowIndex >= 0 Then
            If Not mspt = Nothing AndAlso Sqrt((Abs(mspt.X - e.X)) ^ 2 + (Abs(mspt.Y - e.Y)) ^ 2) > 10 Then
                myClickSp = pr.db.GetCollection(Of proces.oSp)("sp").Find(Builders(Of proces.oSp).Filter.Eq("_id", New ObjectId(DataGridView2.Rows(mhti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                If Not IsNothing(myClickSp) Then
                    Dim path As New Collections.Specialized.StringCollection
                    Me.Cursor = Cursors.WaitCursor
                    Dim xpath As String = pr.AppData & "temp\" & myClickSp._id.ToString & "_export"
                    pr.export_sp(myClickSp, Nothing, xpath)
                    For Each FileToInc As IO.FileInfo In New IO.DirectoryInfo(xpath).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                        path.Add(FileToInc.FullName)
                    Next
                    If path.Count > 0 Then
                        Dim dataObject1 As New DataObject
                        dataObject1.SetFileDropList(path)
                        Me.Cursor = Cursors.Default
                        DataGridView2.DoDragDrop(dataObject1, DragDropEffects.Copy)
                    End If
                    Me.Cursor = Cursors.Default
                    mspt = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag-out sequence as grid 1, using the "fa" collection and export_fa.
    ''' </summary>
    Private Sub DataGridView4_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView4.MouseMove
        Dim mhti = DataGridView4.HitTest(mspt.X, mspt.Y)
        If mhti.RowIndex >= 0 Then
            If Not mspt = Nothing AndAlso Sqrt((Abs(mspt.X - e.X)) ^ 2 + (Abs(mspt.Y - e.Y)) ^ 2) > 10 Then
                myClickFa = pr.db.GetCollection(Of proces.oFa)("fa").Find(Builders(Of proces.oFa).Filter.Eq("_id", New ObjectId(DataGridView4.Rows(mhti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                If Not IsNothing(myClickFa) Then
                    Dim path As New Collections.Specialized.StringCollection
                    Me.Cursor = Cursors.WaitCursor
                    Dim xpath As String = pr.AppData & "temp\" & myClickFa._id.ToString & "_export"
                    pr.export_fa(myClickFa, Nothing, xpath)
                    For Each FileToInc As IO.FileInfo In New IO.DirectoryInfo(xpath).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                        path.Add(FileToInc.FullName)
                    Next
                    If path.Count > 0 Then
                        Dim dataObject1 As New DataObject
                        dataObject1.SetFileDropList(path)
                        Me.Cursor = Cursors.Default
                        DataGridView4.DoDragDrop(dataObject1, DragDropEffects.Copy)
                    End If
                    Me.Cursor = Cursors.Default
                    mspt = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same drag-out sequence as grid 1, using the "tr" collection and export_tr.
    ''' </summary>
    Private Sub DataGridView5_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DataGridView5.MouseMove
        Dim mhti = DataGridView5.HitTest(mspt.X, mspt.Y)
        If mhti.RowIndex >= 0 Then
            If Not mspt = Nothing AndAlso Sqrt((Abs(mspt.X - e.X)) ^ 2 + (Abs(mspt.Y - e.Y)) ^ 2) > 10 Then
                myClickTr = pr.db.GetCollection(Of proces.oTr)("tr").Find(Builders(Of proces.oTr).Filter.Eq("_id", New ObjectId(DataGridView5.Rows(mhti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                If Not IsNothing(myClickTr) Then
                    Dim path As New Collections.Specialized.StringCollection
                    Me.Cursor = Cursors.WaitCursor
                    Dim xpath As String = pr.AppData & "temp\" & myClickTr._id.ToString & "_export"
                    pr.export_tr(myClickTr, Nothing, xpath)
                    For Each FileToInc As IO.FileInfo In New IO.DirectoryInfo(xpath).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                        path.Add(FileToInc.FullName)
                    Next
                    If path.Count > 0 Then
                        Dim dataObject1 As New DataObject
                        dataObject1.SetFileDropList(path)
                        Me.Cursor = Cursors.Default
                        DataGridView5.DoDragDrop(dataObject1, DragDropEffects.Copy)
                    End If
                    Me.Cursor = Cursors.Default
                    mspt = Nothing
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged, DataGridView2.SelectionChanged, DataGridView3.SelectionChanged, DataGridView4.SelectionChanged, DataGridView5.SelectionChanged, DataGridView6.SelectionChanged
        ' Selection is wiped as soon as it changes, so these grids never show selected cells. Row
        ' emphasis is done through cell fore colours instead.
        sender.ClearSelection()
    End Sub

    Private Sub DataGridView1_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting, DataGridView2.CellPainting, DataGridView3.CellPainting, DataGridView4.CellPainting, DataGridView5.CellPainting, DataGridView6.CellPainting
        Dim dgv = DirectCast(sender, DataGridView)
        ' Row index -1 is the column header row. Column index -1 is the top-left corner cell,
        ' which keeps default painting.
        If e.RowIndex = -1 AndAlso e.ColumnIndex > -1 Then
            e.PaintBackground(e.CellBounds, False)
            TextRenderer.DrawText(e.Graphics, String.Format("{0}", e.FormattedValue), e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter)
            If Not dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.None Then
                ' The sort arrow is drawn in purple at the right edge, after the left-aligned
                ' header text.
                TextRenderer.DrawText(e.Graphics, If(dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending, "▲", "▼"), e.CellStyle.Font, e.CellBounds, Color.Purple, TextFormatFlags.VerticalCenter Or TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            End If
            ' Marking the event handled suppresses the default header rendering, so the built-in
            ' sort glyph is not drawn as well.
            e.Handled = True
        End If
    End Sub

    Private Sub fsearch_GotFocus(sender As Object, e As System.EventArgs) Handles defsearch.GotFocus, fafsearch.GotFocus, trfsearch.GotFocus, spfsearch.GotFocus, acfsearch.GotFocus, fifsearch.GotFocus
        ' The members are late-bound on Object. Focusing a box that shows the placeholder empties
        ' it for typing.
        If sender.Text = "Caută..." Then sender.Text = ""
    End Sub

    Private Sub fsearch_LostFocus(sender As Object, e As System.EventArgs) Handles defsearch.LostFocus, fafsearch.LostFocus, trfsearch.LostFocus, spfsearch.LostFocus, acfsearch.LostFocus, fifsearch.LostFocus
        ' An emptied box gets the placeholder back, coloured silver through its selection colour.
        If sender.Text = "" Then
            sender.Text = "Caută..."
            sender.SelectAll()
            sender.SelectionColor = Color.Silver
            sender.DeselectAll()
        End If
        ' Runs whether or not the placeholder was restored, so the status icon and filters always
        ' reflect the final text.
        fsearch_TextChanged(sender, EventArgs.Empty)
    End Sub

    Private Sub fsearch_TextChanged(sender As Object, e As System.EventArgs) Handles defsearch.TextChanged, fafsearch.TextChanged, trfsearch.TextChanged, spfsearch.TextChanged, acfsearch.TextChanged, fifsearch.TextChanged
        ' defss is the default and covers defsearch as well as any name not listed.
        Dim fss As PictureBox = defss
        Select Case sender.Name
            Case "fafsearch" : fss = fafss
            Case "trfsearch" : fss = trfss
            Case "spfsearch" : fss = spfss
            Case "acfsearch" : fss = acfss
            Case "fifsearch" : fss = fifss
        End Select
        ' The refresh icon shows for the placeholder and for empty text. The asterisk is set only
        ' when real text is present.
        fss.Image = My.Resources.refresh
        If Not sender.Text = "Caută..." Then
            ' A tbfilters is built from the box for any non-placeholder text, including "", and
            ' the instance is not kept.
            Dim tbs = New tbfilters(sender)
            If Not sender.Text = "" Then fss.Image = My.Resources.asterisk
        End If
    End Sub

    Private Sub cautms_Click(sender As Object, e As EventArgs)
        ' History items are named tip & "caut_" & suffix, so the first two characters recover the
        ' record type, such as "fa" or "cf".
        Dim at As String = sender.Name.ToString.Substring(0, 2)
        If sender.Text = "Șterge istoric" Then
            ' The clear item deletes every history entry of this type and marks the item with a
            ' cross. The open menu is left as it is.
            pr.db.GetCollection(Of proces.oTx)("tx").DeleteMany(Builders(Of proces.oTx).Filter.Eq("tip", at))
            sender.Image = My.Resources.cross
        Else
            Dim tbs = defsearch
            Select Case at
                Case "fa" : tbs = fafsearch
                Case "tr" : tbs = trfsearch
                Case "sp" : tbs = spfsearch
                Case "ac" : tbs = acfsearch
                Case "cf" : tbs = fifsearch
            End Select
            ' The chosen history text replaces the box content. LostFocus then refreshes the icon
            ' and filters as if the user had left the box.
            tbs.Text = sender.Text
            fsearch_LostFocus(tbs, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The history menu currently in use. It is disposed before a new one is built, so repeated
    ''' clicks do not pile up menus.
    ''' </summary>
    Private ccautms As ContextMenuStrip = Nothing
    Private Sub fss_Click(sender As Object, e As EventArgs) Handles defss.Click, fafss.Click, trfss.Click, spfss.Click, acfss.Click, fifss.Click
        Dim ttip = pr.db.GetCollection(Of proces.oTx)("tx")
        Dim text As String = defsearch.Text
        Dim tip As String = "de"
        Select Case sender.Name
            Case "fafss" : text = fafsearch.Text : tip = "fa"
            Case "trfss" : text = trfsearch.Text : tip = "tr"
            Case "spfss" : text = spfsearch.Text : tip = "sp"
            Case "acfss" : text = acfsearch.Text : tip = "ac"
            Case "fifss" : text = fifsearch.Text : tip = "cf"
        End Select
        ' Only real text is recorded, and the tick image is shown for it even when the text is
        ' already in history.
        If Not text = "Caută..." AndAlso Not text = "" Then
            ' A duplicate text for the same type is neither stored again nor moved to the top.
            If ttip.CountDocuments(Builders(Of proces.oTx).Filter.And(Builders(Of proces.oTx).Filter.Eq("tip", tip), Builders(Of proces.oTx).Filter.Eq("text", text))) = 0 Then
                ' ObjectIds begin with a timestamp, so a descending _id sort lists entries newest
                ' first. Skipping 14 selects everything older than the 14 newest. With 15 stored,
                ' 1 is deleted and the insert brings the count back to 15.
                Dim toclean = ttip.Find(Builders(Of proces.oTx).Filter.Eq("tip", tip)).Sort(Builders(Of proces.oTx).Sort.Descending("_id")).Skip(14).ToList
                Dim key As New List(Of ObjectId)
                For Each txx In toclean
                    key.Add(txx._id)
                Next
                If key.Count > 0 Then ttip.DeleteMany(Builders(Of proces.oTx).Filter.In("_id", key))
                ttip.InsertOne(New proces.oTx With {._id = ObjectId.GenerateNewId, .tip = tip, .text = text})
            End If
            sender.Image = My.Resources.tick
        End If
        ' The menu lists all entries of this type, newest first, followed by a red clear item. It
        ' appears below the clicked picture box only if history exists.
        Dim all = ttip.Find(Builders(Of proces.oTx).Filter.Eq("tip", tip)).Sort(Builders(Of proces.oTx).Sort.Descending("_id")).ToList
        If all.Count > 0 Then
            If Not IsNothing(ccautms) Then ccautms.Dispose()
            ccautms = New ContextMenuStrip With {.ShowImageMargin = False}
            For Each txx In all
                ccautms.Items.Add(New ToolStripMenuItem With {.Text = txx.text, .Name = tip & "caut_" & txx._id.ToString})
                AddHandler ccautms.Items.Item(ccautms.Items.Count - 1).Click, AddressOf cautms_Click
            Next
            Dim xds = New ToolStripMenuItem With {.Text = "Șterge istoric", .Name = tip & "caut_xdel"}
            xds.ForeColor = Color.Red
            ccautms.Items.Add(xds)
            AddHandler ccautms.Items.Item(ccautms.Items.Count - 1).Click, AddressOf cautms_Click
            ccautms.Show(sender, New Point(0, sender.Height))
        End If
    End Sub


    Private Sub Cauta_Click(sender As Object, e As EventArgs) Handles FaCauta.Click, TrCauta.Click, AcCauta.Click, SpvCauta.Click, FirmeCauta.Click, DeclCauta.Click
        ' The grid defaults to DataGridView1 with defsearch; each other button name picks its own
        ' box and grid.
        Dim tbs = defsearch
        Dim gv = DataGridView1
        Select Case sender.Name
            Case "FaCauta" : tbs = fafsearch : gv = DataGridView4
            Case "TrCauta" : tbs = trfsearch : gv = DataGridView5
            Case "SpvCauta" : tbs = spfsearch : gv = DataGridView2
            Case "AcCauta" : tbs = acfsearch : gv = DataGridView6
            Case "FirmeCauta" : tbs = fifsearch : gv = DataGridView3
        End Select
        ' mycell is read with X as the row index and Y as the column index.
        Dim colname = gv.Columns(mycell.Y).HeaderText
        Dim colvalue = gv.Rows(mycell.X).Cells(mycell.Y).Value.ToString
        Dim addme As String = ""
        If Array.IndexOf({"CIF", "Luna", "Tip", "AMEF", "UIT", "Tr.Email", "Plăți"}, colname) > -1 Then
            ' For these columns the filter text is taken from the clicked item's own text after
            ' its first six characters.
            addme = sender.Text.ToString.Substring(6)
        Else
            ' A "●" cell value is written into the filter as "da", giving for example Col="da".
            If colvalue = "●" Then colvalue = "da"
            addme = colname & "=""" & colvalue & """"
        End If
        If tbs.Text = "Caută..." Then tbs.Text = ""
        ' Clicking the same filter again removes it, which toggles it. Removal can leave extra
        ' spaces behind in the text.
        If tbs.Text.Contains(addme) Then
            tbs.Text = tbs.Text.Replace(addme, "")
        Else
            If Not tbs.Text = "" Then tbs.Text &= " "
            tbs.Text &= addme
        End If
        ' LostFocus restores the placeholder if the toggle emptied the box and refreshes filters
        ' before the table is redrawn.
        fsearch_LostFocus(tbs, EventArgs.Empty)
        showtabel(False)
    End Sub

End Class
