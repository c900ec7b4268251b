' Lets the user pick one contract/order pair for the invoice in myFa and save it to the database.
' The caller must set myFa before the form loads. Load fills the grid from the "cf" document whose
' _id is the invoice's cui and may add two special rows in front of the contract rows. recalcul
' hides rows that do not match the search box and enables OK only when exactly one row is ticked.
' OK reloads the invoice from "fa", writes the chosen pair and refreshes the main table.
Imports MongoDB.Driver
Imports MongoDB.Bson

Public Class Dialog20
    Public myFa As proces.oFa
    ''' <summary>
    ''' Grid cell (row, column) that last set the tooltip. It starts at (-1, -1) so the first move
    ''' always counts.
    ''' </summary>
    Private lastcell As Point = New Point(-1, -1)

    Private Sub Dialog20_Load(sender As Object, e As EventArgs) Handles Me.Load
        DataGridView1.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
        DataGridView1.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
        DataGridView1.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

        ' The grid starts empty, so the counter i below always equals the index of the row just
        ' added.
        DataGridView1.Rows.Clear()

        ffact.Text = myFa.tip & " / " & myFa.cui & " / " & myFa.fact_id & " / " & myFa.fact_data.toRomanianTime.ToString("dd.MM.yyyy") & " de la " & myFa.firma_f

        Dim myCf As proces.oCf = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", myFa.cui)).FirstOrDefault()

        If Not IsNothing(myCf) Then
            Dim i As Integer = 0

            ' This row puts back the invoice's fact_ctri/fact_ordi values. When both this row and
            ' the next one are added, contract rows start at index 2.
            If myFa.fact_ctri <> "" Or myFa.fact_ordi <> "" Then
                DataGridView1.Rows.Add()
                DataGridView1.Rows(i).Cells("id").Value = i.ToString
                DataGridView1.Rows(i).Cells("contract").Value = myFa.fact_ctri
                DataGridView1.Rows(i).Cells("comanda").Value = myFa.fact_ordi
                DataGridView1.Rows(i).Cells("descriere").Value = "Revenire la valorile din factură"
                i += 1
            End If

            If myFa.fact_ctr <> "" Or myFa.fact_ord <> "" Then
                DataGridView1.Rows.Add()
                DataGridView1.Rows(i).Cells("id").Value = i.ToString
                ' btnok_Click treats this "(niciunul)" contract text as a marker and clears both
                ' fields.
                DataGridView1.Rows(i).Cells("contract").Value = "(niciunul)"
                DataGridView1.Rows(i).Cells("comanda").Value = "(niciuna)"
                DataGridView1.Rows(i).Cells("descriere").Value = "Șterge valorile"
                i += 1
            End If

            For Each c As proces.oCtr In myCf.ctrs
                ' A contract row is listed when its tip is empty or equals the invoice's tip, and
                ' its cui_p is 0 or matches the invoice's cui_c or cui_f.
                If (c.tip = myFa.tip Or c.tip = "") AndAlso (c.cui_p = myFa.cui_c Or c.cui_p = myFa.cui_f Or c.cui_p = 0) Then
                    DataGridView1.Rows.Add()
                    DataGridView1.Rows(i).Cells("id").Value = i.ToString
                    ' Pre-ticks the pair already on the invoice. If several rows match, nsel is
                    ' above 1 and OK stays disabled until the user clicks one row.
                    DataGridView1.Rows(i).Cells("sel").Value = (c.ctr = myFa.fact_ctr AndAlso c.ord = myFa.fact_ord)
                    DataGridView1.Rows(i).Cells("contract").Value = c.ctr
                    DataGridView1.Rows(i).Cells("comanda").Value = c.ord
                    DataGridView1.Rows(i).Cells("descriere").Value = c.des
                    i += 1
                End If
            Next
        End If

        fretr.Checked = False
        ' Only enabled when email_fa_id is not already Form1.pr.Object0.
        fretr.Enabled = (myFa.email_fa_id <> Form1.pr.Object0)

        recalcul()
    End Sub
    Private Sub recalcul()
        If IsNothing(myFa) Then Exit Sub

        Dim nsel As Integer = 0

        Dim search As String = ctfsearch.Text
        ' The placeholder text counts as no search, so every row stays visible.
        If search = "Caută..." Then search = ""

        For i = 0 To DataGridView1.Rows.Count - 1
            Dim row As DataGridViewRow = DataGridView1.Rows(i)
            row.Visible = (search = "" Or DataGridView1.Rows(i).Cells("contract").Value.Contains(search) _
                       Or DataGridView1.Rows(i).Cells("comanda").Value.Contains(search) _
                       Or DataGridView1.Rows(i).Cells("descriere").Value.Contains(search))

            If DataGridView1.Rows(i).Cells("sel").Value Then nsel += 1
        Next

        btnok.Enabled = (nsel = 1)
    End Sub

    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)

        ' All rows are cleared before the toggle, so the clicked row always ends up ticked and is
        ' the only ticked row.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell AndAlso hti.ColumnIndex = 1 Then
            For i = 0 To DataGridView1.Rows.Count - 1
                DataGridView1.Rows(i).Cells("sel").Value = False
            Next
            DataGridView1.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(hti.RowIndex).Cells("sel").Value

            recalcul()
        End If
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' The grid's own highlight is removed, so the "sel" column is the only visible selection.
        DataGridView1.ClearSelection()
    End Sub

    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim tooltiptext As String = ""
        Dim cp As Point = New Point(e.RowIndex, e.ColumnIndex)
        ' Leaving early while the pointer stays in the same cell stops the tooltip from being
        ' reset on every mouse move.
        If cp = lastcell Then Exit Sub
        ' Header cells (row -1) and the first two columns never get a tooltip.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex > 1 Then
            Dim cell As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
            tooltiptext = Form1.dgvtext(cell)
        End If
        If tooltiptext = "" Then
            ToolTip1.RemoveAll()
        Else
            ToolTip1.AutoPopDelay = 15000
            ToolTip1.SetToolTip(sender, tooltiptext)
        End If

        lastcell = cp
    End Sub

    Private Sub fsearch_TextChanged(sender As Object, e As EventArgs) Handles ctfsearch.TextChanged
        If sender.Text <> "Caută..." Then
            sender.ForeColor = Color.Black
            recalcul()
        End If
    End Sub

    Private Sub fsearch_GotFocus(sender As Object, e As EventArgs) Handles ctfsearch.GotFocus
        If sender.Text = "Caută..." Then sender.Text = ""
    End Sub

    Private Sub fsearch_LostFocus(sender As Object, e As EventArgs) Handles ctfsearch.LostFocus
        If sender.Text = "" Then
            sender.Text = "Caută..."
            sender.ForeColor = Color.Silver
            recalcul()
        End If
        ' After the placeholder is restored, this call does nothing. When real text remains, it
        ' turns the text black and recalculates.
        fsearch_TextChanged(sender, EventArgs.Empty)
    End Sub

    Private Sub btnok_Click(sender As Object, e As EventArgs) Handles btnok.Click
        For i = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("sel").Value Then
                Dim colfa As IMongoCollection(Of proces.oFa) = Form1.pr.db.GetCollection(Of proces.oFa)("fa")
                ' Reads the stored invoice again, so ReplaceOne writes the current database copy
                ' and not the one loaded when the dialog opened. If the document no longer exists,
                ' nothing is written.
                myFa = colfa.Find(Builders(Of proces.oFa).Filter.Eq("_id", myFa._id)).FirstOrDefault()
                If Not IsNothing(myFa) Then
                    If DataGridView1.Rows(i).Cells("contract").Value = "(niciunul)" Then
                        myFa.fact_ctr = ""
                        myFa.fact_ord = ""
                    Else
                        myFa.fact_ctr = DataGridView1.Rows(i).Cells("contract").Value
                        myFa.fact_ord = DataGridView1.Rows(i).Cells("comanda").Value
                    End If

                    ' When ticked, email_fa_id is reset to Form1.pr.Object0, the value that also
                    ' disables this box in Load.
                    If fretr.Checked Then myFa.email_fa_id = Form1.pr.Object0
                    colfa.ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", myFa._id), myFa)
                End If
            End If
        Next

        ' Refreshes the main form's table before closing, so the change shows there.
        Form1.showtabel(False)

        Close()
    End Sub
End Class
