' Shows records from the MongoDB "lg" collection in a grid, using the filters, sort and row limit
' kept on Form1, and reloads them every five seconds from a timer that runs from load until close.
' On load, the saved sort and search text for the "lg" key are restored before the first fill.
' Clicking a sortable column header passes the column name to Form1.tbsort_Change and reloads at
' once. Hovering tints the text of the row under the pointer and shows a tooltip from
' Form1.dgvtext. rowleavecolor undoes the tint.
Imports MongoDB.Driver

Public Class Dialog29
    Private tmr As New Timer
    Private mycell As New Point(-1, -1)
    ''' <summary>
    ''' X holds the row index and Y the column index of the hovered cell. (-1, -1) means no cell is
    ''' hovered.
    ''' </summary>
    Private lastcell As New Point(-1, -1)
    Private lastrow = 0
    Private closeMenuTbl As Boolean = False
    Dim sort_column As DataGridViewColumn = Nothing
    Dim sort_order As SortOrder = SortOrder.None
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Only left clicks on headers of Programmatic columns count. SortOrder.None is passed, so
        ' tbsort_Change is given only the column name.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.ColumnHeader AndAlso DataGridView1.Columns(hti.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
            Form1.tbsort_Change(DataGridView1.Columns(hti.ColumnIndex).Name, SortOrder.None)
            showtabellg()
        End If
    End Sub

    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim mess As String = ""
        Dim cell As New Point(e.RowIndex, e.ColumnIndex)
        ' Runs only when the pointer enters a different cell, so moving inside one cell does not
        ' reset colors or the tooltip.
        If cell <> lastcell Then
            rowleavecolor(sender)
            If e.RowIndex >= 0 Then
                Dim col = sender.Rows(cell.X).DefaultCellStyle.BackColor
                If cell.X >= 0 Then
                    ' Uses luma weights. A white row gives 255, which is not below 200, so it gets
                    ' Magenta. A navy row (0,0,128) gives about 9.2, so it gets LightYellow.
                    col = If(((col.R * 0.2126) + (col.G * 0.7152) + (col.B * 0.0722)) < 200, Color.LightYellow, Color.Magenta)
                End If
                ' Starts at 1, leaving column 0 (the _id) untinted. Cells that already have their
                ' own ForeColor are left as they are.
                For i = 1 To sender.Columns.Count - 1
                    If sender.Rows(cell.X).Cells(i).Style.ForeColor = Nothing Then
                        sender.Rows(cell.X).Cells(i).Style.ForeColor = col
                    End If
                Next
                Dim val = Convert.ToString(sender.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                mess = Form1.dgvtext(val)
            End If
            If mess = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, mess)
            End If
            ' Remembered so rowleavecolor can find the tinted row later.
            lastcell = cell
        End If
    End Sub

    Private Sub DataGridView1_MouseLeave(sender As Object, e As EventArgs) Handles DataGridView1.MouseLeave
        rowleavecolor(sender)
        ' Resetting means that re-entering the same cell counts as a change again.
        lastcell = New Point(-1, -1)
    End Sub

    Sub rowleavecolor(ByVal sender As DataGridView)
        ' The bounds check matters because a timer refresh may have removed the remembered row.
        ' Only the two highlight colors are cleared.
        If lastcell.X >= 0 AndAlso lastcell.X < sender.Rows.Count Then
            For i = 1 To sender.Columns.Count - 1
                If Array.IndexOf({Color.LightYellow, Color.Magenta}, sender.Rows(lastcell.X).Cells(i).Style.ForeColor) >= 0 Then
                    sender.Rows(lastcell.X).Cells(i).Style.ForeColor = Nothing
                End If
            Next
        End If
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Any selection is cleared as soon as it is made.
        DataGridView1.ClearSelection()
    End Sub

    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        ' Applies only to column header cells, not to the top-left corner cell. The text is drawn
        ' on the left and a purple arrow on the right, and Handled stops the default painting.
        If ((e.RowIndex = -1) AndAlso (e.ColumnIndex > -1)) Then
            e.PaintBackground(e.CellBounds, False)
            TextRenderer.DrawText(e.Graphics, String.Format("{0}", e.FormattedValue), e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, (TextFormatFlags.VerticalCenter Or TextFormatFlags.Left))
            If Not (dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.None) Then
                TextRenderer.DrawText(e.Graphics, If(dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending, "▲", "▼"), e.CellStyle.Font, e.CellBounds, Color.Purple, (TextFormatFlags.Right Or TextFormatFlags.VerticalCenter))
            End If

            e.Handled = True
        End If
    End Sub

    Private Sub Dialog29_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler tmr.Tick, AddressOf tkr
        tmr.Interval = 5000
        tmr.Enabled = True
        'Sort
        If Form1.myfsort.ContainsKey("lg") Then Form1.tbsort_Change(Form1.myfsort("lg").col, Form1.myfsort("lg").ord)
        'Search
        If Form1.myfsearch.ContainsKey("lg") AndAlso Form1.myfsearch("lg") <> "" Then lgfsearch.Text = Form1.myfsearch("lg")
        ' Sort and search are restored first so that the first query already uses them.
        showtabellg()
    End Sub

    Private Sub Dialog29_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Stops the timer so that no reloads run after the form closes.
        tmr.Enabled = False
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Fixed margins of 230 and 275 pixels keep the search panel and box in step with the
        ' form's width.
        Dim mywidth As Integer = Me.Width - 230
        panellgsearch.Width = mywidth
        mywidth = Me.Width - 275
        lgfsearch.Width = mywidth
    End Sub
    Private Sub tkr(sender As Object, e As EventArgs)
        showtabellg()
    End Sub
    '###############################LG   ##############################################
    Sub showtabellg()
        Dim rez As List(Of proces.oLg) = Form1.pr.db.GetCollection(Of proces.oLg)("lg").Find(Form1.myFiltersLg).Sort(Form1.mySortLg).Limit(Form1.pr.myLimit).ToList
        Dim ro = 0
        For Each obj In rez
            ' Existing rows are overwritten in place and new ones are added only when needed. For
            ' example, with 8 rows shown and 5 results, rows 0 to 4 are refilled and the loop
            ' below removes rows 5 to 7.
            If ro >= DataGridView1.Rows.Count Then
                DataGridView1.Rows.Add()
            End If
            DataGridView1.Rows(ro).Cells(0).Value = obj._id.ToString
            DataGridView1.Rows(ro).Cells("lgdata").Value = obj.data.ToLocalTime.ToString("yyyy-MM-dd HH:mm")
            DataGridView1.Rows(ro).Cells("lgcat").Value = obj.cat
            DataGridView1.Rows(ro).Cells("lgcui").Value = obj.cui
            DataGridView1.Rows(ro).Cells("lgdes").Value = obj.des
            DataGridView1.Rows(ro).Cells("lgusn").Value = obj.usn
            ' This row color is what CellMouseMove later weighs to choose a highlight.
            DataGridView1.Rows(ro).DefaultCellStyle.BackColor = Form1.tabelrowcolor(obj.tip, False, False)
            ro += 1
        Next
        While (DataGridView1.Rows.Count > ro)
            DataGridView1.Rows.Remove(DataGridView1.Rows(ro))
        End While
        lgfsc.Text = Form1.to10k(DataGridView1.Rows.Count)
    End Sub
    Private Sub fsearch_TextChanged(sender As Object, e As EventArgs) Handles lgfsearch.TextChanged
        ' The placeholder text is never passed on as a search term.
        If sender.Text <> "Caută..." Then
            Dim filters = New Form1.tbfilters(sender)
        End If
    End Sub

    Private Sub fsearch_GotFocus(sender As Object, e As EventArgs) Handles lgfsearch.GotFocus
        If sender.Text = "Caută..." Then
            sender.Text = ""
        End If
    End Sub
    Private Sub fsearch_LostFocus(sender As Object, e As EventArgs) Handles lgfsearch.LostFocus
        ' An empty box gets the silver placeholder back, and the change handler is then called
        ' directly.
        If sender.Text = "" Then
            sender.Text = "Caută..."
            sender.SelectAll()
            sender.SelectionColor = Color.Silver
            sender.DeselectAll()
        End If
        fsearch_TextChanged(sender, EventArgs.Empty)
    End Sub

    Private Sub RaportMesaje_Click(sender As Object, e As EventArgs) Handles RaportMesaje.Click
        ' The type has to be set before ShowDialog so that the report dialog opens with it.
        Dialog13.tip = "LGS"
        Dialog13.ShowDialog()
    End Sub

    Private Sub btninstrumente_Click(sender As Object, e As EventArgs) Handles btninstrumente.Click
        MenuInstrumente.Show(btninstrumente, New Point(0, btninstrumente.Height))
    End Sub

End Class
