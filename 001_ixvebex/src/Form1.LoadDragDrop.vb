' Handles the main form's startup, taking in files by drag-and-drop or an open-file dialog, sort
' state for the data grids, and timed table refreshes. Dropped or selected paths go to pr.bg_drag
' on a BackgroundWorker, together with a move flag and a category code. bg_drag_ready then shows
' the outcome on three status labels, logs any failure to the "lg" collection and re-arms
' drag_ttm, whose tick (drag_ttk) hides and resets those labels. tbsort_Change maps a prefixed
' column name to one grid and its MongoDB sort definition, records the choice in myfsort and
' clears the grid's rows. ttm is a one-shot timer whose tick reloads the table named by ttb.
Imports MongoDB.Driver
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Visible = False

        pr.init()

        ' ttk disables ttm on each tick, so ttm acts as a one-shot that has to be enabled again
        ' for every refresh it should trigger.
        AddHandler ttm.Tick, AddressOf ttk
        AddHandler drag_ttm.Tick, AddressOf drag_ttk
        ' The first drag_ttm tick, 100 ms after load, runs drag_ttk, which puts the idle prompt on
        ' the three drop labels, hides them and disables the timer again.
        drag_ttm.Interval = 100
        drag_ttm.Enabled = True
    End Sub

#Region "DragDrop"
    Private Sub Form1_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        ' Effect is set only when the data is a non-null file drop and file adding is enabled;
        ' otherwise it keeps its default and the form does not accept the drop.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            If Not IsNothing(e.Data.GetData(DataFormats.FileDrop)) Then
                If AdaugaFisiere.Enabled Then
                    ' KeyState 5 is the left mouse button (1) plus Shift (4), so a Shift-drag
                    ' moves the files and any other combination, Ctrl included, copies them.
                    If e.KeyState = 5 Then
                        e.Effect = DragDropEffects.Move
                        destart.Text = "Mutați fișierele în BelriLix"
                    Else
                        e.Effect = DragDropEffects.Copy
                        destart.Text = "Copiați fișierele în BelriLix"
                    End If
                    fastart.Text = destart.Text
                    trstart.Text = destart.Text

                    ' The labels are shown only while mspt is Nothing, and each one only if its
                    ' tab is enabled; DragDrop checks the same mspt condition before starting any
                    ' work.
                    If mspt = Nothing Then
                        destart.Visible = tabde.Enabled
                        fastart.Visible = tabfa.Enabled
                        trstart.Visible = tabtr.Enabled
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub Form1_DragLeave(sender As Object, e As System.EventArgs) Handles Me.DragLeave
        ' Leaving the form resets the labels exactly as the timer tick does.
        drag_ttk(sender, e)
    End Sub
    Private Sub Form1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        If mspt = Nothing Then
            If AdaugaFisiere.Enabled Then
                Dim fls As New List(Of String)
                Try
                    ' GetData yields the dropped paths as a string array; any failure is
                    ' swallowed, leaving the list empty so the Count check below skips the upload.
                    fls.AddRange(e.Data.GetData(DataFormats.FileDrop))
                Catch ex As Exception

                End Try
                If fls.Count > 0 Then
                    ' The category code follows the selected tab: index 1 gives "fa", 2 gives
                    ' "tr", and index 0 or any other value keeps "de".
                    Dim cfcnt As String = "de"
                    If DotNetBarTabcontrol1.SelectedIndex = 1 Then cfcnt = "fa"
                    If DotNetBarTabcontrol1.SelectedIndex = 2 Then cfcnt = "tr"
                    Dim bg As New System.ComponentModel.BackgroundWorker
                    AddHandler bg.DoWork, AddressOf pr.bg_drag
                    AddHandler bg.RunWorkerCompleted, AddressOf Me.bg_drag_ready

                    ' pr.bg_drag gets a three-element array: the path list, True when DragEnter
                    ' chose Move as the effect, and the category code. It runs off the UI thread,
                    ' and bg_drag_ready runs when it finishes.
                    bg.RunWorkerAsync(New Object() {fls, e.Effect = DragDropEffects.Move, cfcnt})

                    destart.Text = "Se încarcă fișierele"
                    fastart.Text = destart.Text
                    trstart.Text = destart.Text
                End If
            End If
        End If

    End Sub
    Private Sub bg_drag_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim ttx = "Fișierele au fost încărcate"
        ' An exception from DoWork takes precedence over the result. An empty or Nothing result
        ' counts as success, since VB string equality treats Nothing as equal to "".
        Dim res As String = If(e.Error Is Nothing, e.Result, e.Error.Message)
        If res = "" Then
            ' On success the message stays up for one second and the current table is reloaded
            ' through showtabel(False).
            drag_ttm.Interval = 1000
            showtabel(False)
        Else
            ttx = "A fost întâmpinată o problemă"
            ' A failure is stored as a log document with a fresh ObjectId, the current time,
            ' category "FileSystem", the error text and pr.myUsername; the insert runs on the UI
            ' thread.
            Dim lg As New proces.oLg With {._id = MongoDB.Bson.ObjectId.GenerateNewId,
                .data = Now,
                .cat = "FileSystem",
                .des = "Eroare Drag&Drop " & res,
                .usn = pr.myUsername}
            pr.db.GetCollection(Of proces.oLg)("lg").InsertOne(lg)

            ' Error messages stay visible for three seconds before drag_ttk clears them.
            drag_ttm.Interval = 3000
        End If

        destart.Text = ttx
        fastart.Text = destart.Text
        trstart.Text = destart.Text
        ' Re-enabling the timer makes drag_ttk run once after the interval chosen above, which
        ' hides the labels.
        drag_ttm.Enabled = True
    End Sub
    Private Sub drag_ttk(sender As Object, e As EventArgs)

        ' Disabling the timer first means each enable of drag_ttm produces a single tick.
        drag_ttm.Enabled = False
        destart.Visible = False
        fastart.Visible = False
        trstart.Visible = False

        destart.Text = "Trageți fișierele sau folderele aici"
        fastart.Text = destart.Text
        trstart.Text = destart.Text
    End Sub
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' The search panels get the form width minus 400 and the search fields inside them minus
        ' 440; a 1200-pixel form gives 800 and 760.
        Dim wd = Me.Width - 400
        paneldesearch.Width = wd
        panelfasearch.Width = wd
        paneltrsearch.Width = wd
        panelspsearch.Width = wd
        panelacsearch.Width = wd
        panelfisearch.Width = wd

        wd = Me.Width - 440
        defsearch.Width = wd
        fafsearch.Width = wd
        trfsearch.Width = wd
        spfsearch.Width = wd
        acfsearch.Width = wd
        fifsearch.Width = wd

    End Sub
#End Region

    Private Sub AdaugaFisiere_Click(sender As Object, e As EventArgs) Handles AdaugaFisiere.Click

        MessageBox.Show("Puteți adăuga fișiere mai simplu, prin drag & drop peste fereastra BelriLix", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Dim dl = New OpenFileDialog
        dl.CheckFileExists = True
        dl.CheckPathExists = True
        dl.Multiselect = True
        dl.Filter = "Fișiere PDF, XML sau Arhivă|*.7z;*.p7*;*.pdf;*.rar;*.xml;*.zip;"
        dl.Title = "Adaugă fișiere declarații"
        If dl.ShowDialog = DialogResult.OK Then
            Dim fls As New List(Of String)
            fls.AddRange(dl.FileNames)
            Dim bg As New System.ComponentModel.BackgroundWorker
            AddHandler bg.DoWork, AddressOf pr.bg_drag
            AddHandler bg.RunWorkerCompleted, AddressOf Me.bg_drag_ready

            ' Files picked in the dialog are always copied (move flag False) and always filed
            ' under "de", whatever tab is selected. Unlike DragDrop, this path neither checks mspt
            ' nor shows the loading text.
            bg.RunWorkerAsync(New Object() {fls, False, "de"})
        End If
    End Sub

#Region "Sort"
    ''' <summary>
    ''' sort_column is a two-letter table prefix followed by the field name; a value such as
    ''' "denume" selects table "de" and sorts on "nume". It must have at least two characters for
    ''' Substring to succeed.
    ''' </summary>
    Public Sub tbsort_Change(ByRef sort_column As String, Optional new_order As Windows.Forms.SortOrder = Nothing)
        Dim sort_table = sort_column.Substring(0, 2)
        Dim sort_base = sort_column.Substring(2)

        Dim old_sort As String = ""
        If myfsort.ContainsKey(sort_table) Then old_sort = myfsort(sort_table).col

        ' The optional default Nothing equals SortOrder.None, so passing None explicitly also
        ' triggers cycling. Repeated calls on the same column go None, Ascending, Descending,
        ' None; a different column starts at Ascending, because the stored order is read only when
        ' the column matches.
        If new_order = Nothing Then
            If sort_column = old_sort Then new_order = myfsort(sort_table).ord

            Select Case new_order
                Case Nothing : new_order = SortOrder.Ascending
                Case SortOrder.Ascending : new_order = SortOrder.Descending
                Case SortOrder.Descending : new_order = SortOrder.None
            End Select
        End If

        Select Case sort_table
            Case "de"
                If DataGridView1.Columns.Contains(sort_column) Then
                    ' When the column changes, the glyph on the previously sorted column of this
                    ' grid is cleared so only one header shows an arrow.
                    If DataGridView1.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then DataGridView1.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                    Select Case new_order
                        ' None restores this table's default sort, descending by _id.
                        Case Nothing : mySortDe = MongoDB.Driver.Builders(Of proces.oDe).Sort.Descending("_id")
                        Case SortOrder.Ascending : mySortDe = MongoDB.Driver.Builders(Of proces.oDe).Sort.Ascending(sort_base)
                        Case SortOrder.Descending : mySortDe = MongoDB.Driver.Builders(Of proces.oDe).Sort.Descending(sort_base)
                    End Select
                    DataGridView1.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                    ' Clearing the rows throws away results loaded under the old sort, so the next
                    ' load queries again with mySortDe.
                    DataGridView1.Rows.Clear()
                Else
                    ' A column this grid does not have leaves both the sort definition and myfsort
                    ' untouched.
                    Exit Sub
                End If

            Case "fa"
                If DataGridView4.Columns.Contains(sort_column) Then
                    If DataGridView4.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then DataGridView4.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                    Select Case new_order
                        Case Nothing : mySortFa = MongoDB.Driver.Builders(Of proces.oFa).Sort.Descending("_id")
                        Case SortOrder.Ascending : mySortFa = MongoDB.Driver.Builders(Of proces.oFa).Sort.Ascending(sort_base)
                        Case SortOrder.Descending : mySortFa = MongoDB.Driver.Builders(Of proces.oFa).Sort.Descending(sort_base)
                    End Select
                    DataGridView4.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                    DataGridView4.Rows.Clear()
                Else
                    Exit Sub
                End If

            Case "tr"
                If DataGridView5.Columns.Contains(sort_column) Then
                    If DataGridView5.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then DataGridView5.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                    Select Case new_order
                        Case Nothing : mySortTr = MongoDB.Driver.Builders(Of proces.oTr).Sort.Descending("_id")
                        Case SortOrder.Ascending : mySortTr = MongoDB.Driver.Builders(Of proces.oTr).Sort.Ascending(sort_base)
                        Case SortOrder.Descending : mySortTr = MongoDB.Driver.Builders(Of proces.oTr).Sort.Descending(sort_base)
                    End Select
                    DataGridView5.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                    DataGridView5.Rows.Clear()
                Else
                    Exit Sub
                End If

            Case "sp"
                If DataGridView2.Columns.Contains(sort_column) Then
                    If DataGridView2.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then DataGridView2.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                    Select Case new_order
                        Case Nothing : mySortSp = MongoDB.Driver.Builders(Of proces.oSp).Sort.Descending("_id")
                        Case SortOrder.Ascending : mySortSp = MongoDB.Driver.Builders(Of proces.oSp).Sort.Ascending(sort_base)
                        Case SortOrder.Descending : mySortSp = MongoDB.Driver.Builders(Of proces.oSp).Sort.Descending(sort_base)
                    End Select
                    DataGridView2.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                    DataGridView2.Rows.Clear()
                Else
                    Exit Sub
                End If

            Case "ac"
                If DataGridView6.Columns.Contains(sort_column) Then
                    If DataGridView6.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then DataGridView6.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                    Select Case new_order
                        ' The default for this table orders by prioritate ascending, then by _id
                        ' descending.
                        Case Nothing : mySortAc = MongoDB.Driver.Builders(Of proces.oAc).Sort.Ascending("prioritate").Descending("_id")
                        Case SortOrder.Ascending : mySortAc = MongoDB.Driver.Builders(Of proces.oAc).Sort.Ascending(sort_base)
                        Case SortOrder.Descending : mySortAc = MongoDB.Driver.Builders(Of proces.oAc).Sort.Descending(sort_base)
                    End Select
                    DataGridView6.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                    DataGridView6.Rows.Clear()
                Else
                    Exit Sub
                End If

            Case "fi"
                If DataGridView3.Columns.Contains(sort_column) Then
                    If DataGridView3.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then DataGridView3.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                    Select Case new_order
                        ' The default for "fi" is firma ascending.
                        Case Nothing : mySortCf = MongoDB.Driver.Builders(Of proces.oCf).Sort.Ascending("firma")
                        Case SortOrder.Ascending : mySortCf = MongoDB.Driver.Builders(Of proces.oCf).Sort.Ascending(sort_base)
                        Case SortOrder.Descending : mySortCf = MongoDB.Driver.Builders(Of proces.oCf).Sort.Descending(sort_base)
                    End Select
                    DataGridView3.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                    DataGridView3.Rows.Clear()
                Else
                    Exit Sub
                End If

            Case "et"
                ' For the dialog grids, the column check runs only when a sort is already recorded
                ' for that table.
                If old_sort <> "" Then
                    If Not Dialog17.DataGridView1.Columns.Contains(sort_column) Then Exit Sub
                End If
                If Dialog17.DataGridView1.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then Dialog17.DataGridView1.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                Select Case new_order
                    Case Nothing : mySortEt = MongoDB.Driver.Builders(Of proces.oEt).Sort.Descending("_id")
                    Case SortOrder.Ascending : mySortEt = MongoDB.Driver.Builders(Of proces.oEt).Sort.Ascending(sort_base)
                    Case SortOrder.Descending : mySortEt = MongoDB.Driver.Builders(Of proces.oEt).Sort.Descending(sort_base)
                End Select
                Dialog17.DataGridView1.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                Dialog17.DataGridView1.Rows.Clear()

            Case "em"
                If old_sort <> "" Then
                    If Not Dialog15.DataGridView1.Columns.Contains(sort_column) Then Exit Sub
                End If
                If Dialog15.DataGridView1.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then Dialog15.DataGridView1.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                Select Case new_order
                    Case Nothing : mySortEm = MongoDB.Driver.Builders(Of proces.oEm).Sort.Descending("_id")
                    Case SortOrder.Ascending : mySortEm = MongoDB.Driver.Builders(Of proces.oEm).Sort.Ascending(sort_base)
                    Case SortOrder.Descending : mySortEm = MongoDB.Driver.Builders(Of proces.oEm).Sort.Descending(sort_base)
                End Select
                Dialog15.DataGridView1.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                Dialog15.DataGridView1.Rows.Clear()

            Case "lg"
                If old_sort <> "" Then
                    If Not Dialog29.DataGridView1.Columns.Contains(sort_column) Then Exit Sub
                End If
                If Dialog29.DataGridView1.Columns.Contains(old_sort) Then If Not sort_column = old_sort Then Dialog29.DataGridView1.Columns(old_sort).HeaderCell.SortGlyphDirection = SortOrder.None
                Select Case new_order
                    Case Nothing : mySortLg = MongoDB.Driver.Builders(Of proces.oLg).Sort.Descending("_id")
                    Case SortOrder.Ascending : mySortLg = MongoDB.Driver.Builders(Of proces.oLg).Sort.Ascending(sort_base)
                    Case SortOrder.Descending : mySortLg = MongoDB.Driver.Builders(Of proces.oLg).Sort.Descending(sort_base)
                End Select
                Dialog29.DataGridView1.Columns(sort_column).HeaderCell.SortGlyphDirection = new_order
                Dialog29.DataGridView1.Rows.Clear()
        End Select

        ' A prefix that matches no case above still reaches this bookkeeping. None removes the
        ' table's entry, so the next call on that column begins again at Ascending.
        If new_order = Nothing Then
            If myfsort.ContainsKey(sort_table) Then myfsort.Remove(sort_table)
        Else
            If Not myfsort.ContainsKey(sort_table) Then myfsort.Add(sort_table, New oFsort)
            Dim vfs As New oFsort With {.col = sort_column, .ord = new_order}
            ' Each table keeps a single entry, replaced whole, holding the active column and its
            ' order.
            myfsort.Item(sort_table) = vfs
        End If

    End Sub
#End Region

    Private Sub ttk(sender As Object, e As EventArgs)
        ttm.Enabled = False
        ' ttb decides what is reloaded: the six main tables share showtabel(False), while "et",
        ' "em" and "lg" reload the grids on Dialog17, Dialog15 and Dialog29; any other value does
        ' nothing.
        Select Case ttb
            Case "de"
                showtabel(False)
            Case "sp"
                showtabel(False)
            Case "ac"
                showtabel(False)
            Case "fi"
                showtabel(False)
            Case "fa"
                showtabel(False)
            Case "tr"
                showtabel(False)
            Case "et"
                Dialog17.showtabelemail()
            Case "em"
                Dialog15.showtabelemail()
            Case "lg"
                Dialog29.showtabellg()
        End Select
    End Sub

    ''' <summary>
    ''' Shortens counts of 10000 or more to whole thousands, rounding down: 12345 becomes 12.345, is
    ''' floored to 12 and returns "12k", while 9999 returns "9999" unchanged.
    ''' </summary>
    Function to10k(n As Long) As String
        If n >= 10000 Then
            Return Math.Floor(n / 1000) & "k"
        Else
            Return n.ToString
        End If
    End Function

End Class
