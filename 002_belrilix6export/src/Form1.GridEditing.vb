' Keeps two grids on the form in step with the current firm's settings and shows help on their
' column headers. Mouse moves over either grid show a tooltip chosen by header text and by the
' firm's SoftwareName. The shared lastcell field stops work from repeating while the pointer stays
' in one cell, and MouseLeave resets it. When a row of DataGridView1 is edited, its cells are
' copied into the matching entry of _currentFirm.amefs. When a row of DataGridView2 is edited, its
' amounts are copied into the current month's per-warehouse account totals. Either path calls
' updatemyFm only when some stored value actually changed, and DataGridView1 also calls
' gest_change.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove, DataGridView2.CellMouseMove
        Dim sDesc As String
        ' The point holds (row, column) and is compared with lastcell, so the tooltip is worked
        ' out only once per cell the pointer enters.
        Dim myCell = New Point(e.RowIndex, e.ColumnIndex)
        Dim doClear As Boolean = False
        Dim i As Integer
        If myCell <> lastcell Then
            ' Row -1 is the header row, so only column headers get a description; the top-left
            ' corner cell (column -1) and data cells fall through and clear the tooltip.
            If e.RowIndex = -1 AndAlso e.ColumnIndex > -1 Then
                Dim values(0) As String
                values(0) = sender.Columns(e.ColumnIndex).HeaderText
                sDesc = ""
                ' Each description is picked by the exact header text; a header not listed here,
                ' or a firm using any other software, leaves sDesc empty.
                Select Case _currentFirm.SoftwareName
                    Case "Winmentor", "WME"
                        For i = 0 To 0
                            Select Case values(i)
                                Case "AMEF"
                                    sDesc = "Numărul unic de înregistrare al AMEF"
                                Case "Gestiune"
                                    sDesc = "Simbolul gestiunii definită în Winmentor"
                                Case "CasaLei"
                                    sDesc = "Număr cont pentru 'Casa lei' definită în Winmentor"
                                Case "TVA0%", "TVA5%", "TVA9%", "TVA19%"
                                    sDesc = "Cod Intern articol vânzări/servicii definit în Winmentor"
                                Case "Card", "Avans", "Numerar", "Tichete", "BonVal", "Voucher", "Credit", "Modern", "Altele"
                                    sDesc = "Tip de încasare: NUMERAR / CARD / BONVALORIC / CEC / necompletat=automat"
                                Case "CasaCard", "CasaAvans", "CasaNumerar", "CasaTichete", "CasaBonVal", "CasaVoucher", "CasaCredit", "CasaModern", "CasaAltele"
                                    sDesc = "Număr cont pentru 'Casa' definită în Winmentor"
                                Case "371_0%", "378_0%", "371_5%", "378_5%", "371_9%", "378_9%", "371_19%", "378_19%"
                                    sDesc = "Sumă cont din balanță pentru această cotă de TVA (opțional)"
                            End Select
                        Next
                    Case "Saga"
                        For i = 0 To 0
                            Select Case values(i)
                                Case "AMEF"
                                    sDesc = "Numărul unic de înregistrare al AMEF"
                                Case "Gestiune"
                                    sDesc = "Saga PS: necompletat sau codul sau denumirea gestiunii"
                                Case "Client"
                                    sDesc = "Contul analitic pentru clienții persoane fizice (opțional)"
                                Case "Activitate"
                                    sDesc = "Codul, așa cum este definit în SAGA la Activități / Centre de profit (opțional)"
                                Case "TVA0%", "TVA5%", "TVA9%", "TVA19%"
                                    sDesc = "Saga C: Contul contabil pentru vânzări/prestări. Saga PS: necompletat sau tip"
                                Case "Card", "Avans", "Numerar", "Tichete", "BonVal", "Voucher", "Credit", "Modern", "Altele"
                                    sDesc = "Saga C: Contul contabil pentru încasare; necompletat = nu se exportă. Saga PS: necompletat"
                            End Select
                        Next
                    Case Else
                        sDesc = ""
                End Select
                ' A tooltip is set only when a description was found; doClear then keeps the
                ' RemoveAll below from wiping it straight away.
                If sDesc.Length > 0 Then
                    doClear = True
                    Me.Cursor = Cursors.Default
                    ' Keeps the description visible for 15 seconds, since several of the texts are
                    ' long.
                    ToolTip1.AutoPopDelay = 15000
                    ToolTip1.SetToolTip(DirectCast(sender, Control), sDesc)
                End If
            End If
            ' Reached for data cells, the corner cell and headers with no description, so any
            ' tooltip left from an earlier header is removed.
            If doClear = False Then
                Me.Cursor = Cursors.Default
                ToolTip1.RemoveAll()
            End If
            lastcell = myCell
        End If
    End Sub

    Private Sub DataGridView1_MouseLeave(sender As Object, e As EventArgs) Handles DataGridView1.MouseLeave, DataGridView2.MouseLeave
        Me.Cursor = Cursors.Default
        ToolTip1.RemoveAll()
        ' Resets to a value no data or header cell with a valid column takes, so the first move
        ' after re-entering the grid is always worked out again.
        lastcell = New Point(-1, -1)
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        ' Pushes the value being edited (for example a just-clicked checkbox) into the cell's
        ' Value, so the sync below reads the new state without waiting for the user to leave the
        ' cell.
        DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        ' Reuses the end-edit sync so a click is stored the same way as a finished edit.
        DataGridView1_CellEndEdit(sender, e)
    End Sub

    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        Dim doUpdate As Boolean = False
        Dim mycota As Integer
        Dim amid As String

        ' Header clicks and edits arrive with row -1 and have no device row to sync.
        If e.RowIndex < 0 Then
            Return
        End If

        ' The hidden amid column holds the key into _currentFirm.amefs; each field below is
        ' compared with that entry and written only when it differs, so doUpdate means a real
        ' change.
        amid = DataGridView1.Rows(e.RowIndex).Cells("amid").Value
        Dim cell = DataGridView1.Rows(e.RowIndex).Cells("amsel").Value
        If cell <> _currentFirm.amefs(amid).IsSelected Then
            doUpdate = True
            _currentFirm.amefs(amid).IsSelected = cell
        End If
        cell = DataGridView1.Rows(e.RowIndex).Cells("amclient").Value
        If cell <> _currentFirm.amefs(amid).client Then
            doUpdate = True
            _currentFirm.amefs(amid).client = cell
        End If
        cell = DataGridView1.Rows(e.RowIndex).Cells("amacti").Value
        If cell <> _currentFirm.amefs(amid).Activity Then
            doUpdate = True
            _currentFirm.amefs(amid).Activity = cell
        End If
        cell = DataGridView1.Rows(e.RowIndex).Cells("amcasalei").Value
        If cell <> _currentFirm.amefs(amid).casalei Then
            doUpdate = True
            _currentFirm.amefs(amid).casalei = cell
        End If
        cell = DataGridView1.Rows(e.RowIndex).Cells("amgest").Value
        If cell <> _currentFirm.amefs(amid).WarehouseCode Then
            doUpdate = True
            _currentFirm.amefs(amid).WarehouseCode = cell
        End If
        ' For each VAT rate shown, the cell "amtva<rate>" maps to Quotas keyed by that rate. An
        ' empty cell or "0" deletes the key, a different value replaces it, and a new non-empty
        ' value adds it. For example, typing 0 in amtva19 removes key 19.
        For Each mycota In afis_cotas
            cell = DataGridView1.Rows(e.RowIndex).Cells("amtva" & mycota).Value
            If cell = "0" Then
                cell = ""
            End If
            If _currentFirm.amefs(amid).Quotas.ContainsKey(mycota) Then
                If cell = "" Then
                    doUpdate = True
                    _currentFirm.amefs(amid).Quotas.Remove(mycota)
                ElseIf Not _currentFirm.amefs(amid).Quotas(mycota) = cell Then
                    doUpdate = True
                    _currentFirm.amefs(amid).Quotas(mycota) = cell
                End If
            ElseIf cell <> "" Then
                doUpdate = True
                _currentFirm.amefs(amid).Quotas.Add(mycota, cell)
            End If
        Next
        ' Payment types are numbered 1 to 9, and each has an account column "ampl<n>" and a cash
        ' column "amcasa<n>"; both are kept as sparse dictionaries with the same add, replace or
        ' remove rule as the rates.
        For mycota = 1 To 9
            'ampl1, amcasa1
            cell = DataGridView1.Rows(e.RowIndex).Cells("ampl" & mycota).Value
            If cell = "0" Then
                cell = ""
            End If
            If _currentFirm.amefs(amid).PaymentAccounts.ContainsKey(mycota) Then
                If cell = "" Then
                    doUpdate = True
                    _currentFirm.amefs(amid).PaymentAccounts.Remove(mycota)
                ElseIf Not _currentFirm.amefs(amid).PaymentAccounts(mycota) = cell Then
                    doUpdate = True
                    _currentFirm.amefs(amid).PaymentAccounts(mycota) = cell
                End If
            ElseIf cell <> "" Then
                doUpdate = True
                _currentFirm.amefs(amid).PaymentAccounts.Add(mycota, cell)
            End If
            ' Unlike the ampl columns, a "0" here is not turned into empty, so it is stored as a
            ' value.
            cell = DataGridView1.Rows(e.RowIndex).Cells("amcasa" & mycota).Value
            If _currentFirm.amefs(amid).CashLines.ContainsKey(mycota) Then
                If cell = "" Then
                    doUpdate = True
                    _currentFirm.amefs(amid).CashLines.Remove(mycota)
                ElseIf Not _currentFirm.amefs(amid).CashLines(mycota) = cell Then
                    doUpdate = True
                    _currentFirm.amefs(amid).CashLines(mycota) = cell
                End If
            ElseIf cell <> "" Then
                doUpdate = True
                _currentFirm.amefs(amid).CashLines.Add(mycota, cell)
            End If
        Next


        ' Follow-up refreshes run once per edit and only when something changed, not once per
        ' field.
        If doUpdate Then
            updatemyFm()
            gest_change()
        End If
    End Sub

    Private Sub DataGridView2_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellEndEdit
        Dim doUpdate As Boolean = False
        If e.RowIndex < 0 Then
            Return
        End If
        ' The warehouse code is looked up with each "." replaced by "·", the form in which the
        ' keys of gests are matched.
        Dim wmgest As String = DataGridView2.Rows(e.RowIndex).Cells("wmgest").Value.ToString.Replace(".", "·")
        For Each wmcont As String In afis_conts
            Dim colvalue = DataGridView2.Rows(e.RowIndex).Cells("wm" & wmcont).Value
            Dim cell As Decimal = 0
            ' TryParse leaves 0 for text that is not a number, so an unreadable amount is treated
            ' like an empty cell and removes the stored entry.
            Decimal.TryParse(colvalue, cell)
            ' The accounts of one warehouse in month myLuna are sparse: only non-zero amounts are
            ' kept, using the same add, replace or remove rule as the first grid.
            If _currentFirm.lunas(myLuna).gests(wmgest).conts.ContainsKey(wmcont) Then
                If cell = 0 Then
                    doUpdate = True
                    _currentFirm.lunas(myLuna).gests(wmgest).conts.Remove(wmcont)
                ElseIf (_currentFirm.lunas(myLuna).gests(wmgest).conts(wmcont) <> cell) Then
                    doUpdate = True
                    ' Writes the parsed Decimal back into the cell, so the grid shows the number
                    ' that was stored rather than the raw text typed.
                    DataGridView2.Rows(e.RowIndex).Cells("wm" & wmcont).Value = cell
                    _currentFirm.lunas(myLuna).gests(wmgest).conts(wmcont) = cell
                End If
            ElseIf cell <> 0 Then
                doUpdate = True
                _currentFirm.lunas(myLuna).gests(wmgest).conts.Add(wmcont, cell)
            End If
            '371 vs 378
            If wmcont.StartsWith("378") Then
                ' Pairs each 378-prefixed account with the 371 account of the same suffix, for
                ' example "378_19%" with "371_19%". The 371 cell is read from the grid, so a blank
                ' or non-numeric 371 counts as 0.
                Dim wmcont371 = wmcont.Replace("378", "371")
                Dim cel371 = DataGridView2.Rows(e.RowIndex).Cells("wm" & wmcont371).Value
                Dim vcel371 As Decimal = 0
                Decimal.TryParse(cel371, vcel371)
                Dim myCol As Color = Color.Black
                ' The 378 cell turns red when its amount exceeds the 371 amount, for example 378 =
                ' 150 against 371 = 100, and goes back to black otherwise. This check does not
                ' affect doUpdate.
                If vcel371 < cell Then myCol = Color.Red
                DataGridView2.Rows(e.RowIndex).Cells("wm" & wmcont).Style.ForeColor = myCol
            End If
        Next
        If doUpdate Then
            updatemyFm()
        End If
    End Sub
End Class
