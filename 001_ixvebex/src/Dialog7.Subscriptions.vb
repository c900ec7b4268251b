' Manages three editing areas of the form: a list of named variables (DataGridView2 with Panel2),
' a per-company print and email selection grid (DataGridView3 with Panel3), and a contracts grid
' with their activities (DataGridView4/5 with Panel4). Each grid's mouse handler stores the
' clicked row in myClickVa, myClickFi or myClickAb and opens a context menu, so every menu handler
' depends on a prior click. While an edit panel is open the matching grid is disabled, and saving
' or cancelling re-enables it. Edits go to the in-memory myCf object, except btnfsall and contract
' deletion checks, which use the MongoDB collections "cf" and "ac".
Imports ixvebex.proces
Imports ixvebex.fnc
Imports MongoDB.Driver
Imports MongoDB.Bson
Partial Public Class Dialog7
  Inherits System.Windows.Forms.Form

  Private Sub DataGridView2_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView2.MouseClick
    ' sender is typed Object, so HitTest and Rows are resolved by late binding at run time.
    Dim hti As DataGridView.HitTestInfo = sender.HitTest(e.X, e.Y)
    If e.Button = Windows.Forms.MouseButtons.Left Then
      If hti.Type = DataGridViewHitTestType.Cell Then
        ' Column 0 holds the variable name and column 1 its value; menu handlers read this pair to
        ' know which variable was clicked.
        myClickVa = New KeyValuePair(Of String, String)(CStr(sender.Rows(hti.RowIndex).Cells(0).Value), CStr(DataGridView2.Rows(hti.RowIndex).Cells(1).Value))
        MenuVars.Show(sender, New Point(e.X, e.Y))
      End If
    End If
  End Sub
  Private Sub VaModifica_Click(sender As Object, e As EventArgs) Handles VaModifica.Click
    ' myClickVa stays set while editing, so btnModVar can remove the old name before adding, which
    ' lets the name be changed.
    vaid.Text = myClickVa.Key
    vaval.Text = myClickVa.Value
    btnModVar.Text = "Modifică"
    DataGridView2.Enabled = False
    Panel2.Visible = True
    btnAddVar.Enabled = False
  End Sub
  Private Sub VaSterge_Click(sender As Object, e As EventArgs) Handles VaSterge.Click
    ' The grid is rebuilt from myCf.vars by loadvars, so the removal shows at once.
    myCf.vars.Remove(myClickVa.Key)
    loadvars()
  End Sub
  Private Sub btnModVar_Click(sender As Object, e As EventArgs) Handles btnModVar.Click
    ' fld_TextChanged is used as a validator that returns a Boolean; only the name field is
    ' checked, so an empty value is accepted.
    If fld_TextChanged(vaid, EventArgs.Empty) Then
      Dim vpair As New KeyValuePair(Of String, String)(vaid.Text, vaval.Text)
      ' In edit mode the key is the original name, so removing it first turns a rename into
      ' replace. In add mode myClickVa is Nothing, its Key is Nothing, and nothing is removed.
      If Not IsNothing(myClickVa.Key) Then myCf.vars.Remove(myClickVa.Key)
      myCf.vars.Add(vpair.Key, vpair.Value)
      loadvars()
      Panel2.Visible = False
      DataGridView2.Enabled = True
      btnAddVar.Enabled = True
      ' Reset so that a later cancel or add does not remove this variable again.
      myClickVa = Nothing
    Else
      Form1.pr.probleme("Completați corect și complet formularul!")
    End If
  End Sub
  Private Sub btnRenVar_Click(sender As Object, e As EventArgs) Handles btnRenVar.Click
    Panel2.Visible = False
    DataGridView2.Enabled = True
    btnAddVar.Enabled = True
  End Sub
  Private Sub btnAddVar_Click(sender As Object, e As EventArgs) Handles btnAddVar.Click
    ' A pair set to Nothing has a Key of Nothing, which btnModVar uses to tell adding from
    ' editing.
    myClickVa = Nothing
    Panel2.Visible = True
    DataGridView2.Enabled = False
    btnAddVar.Enabled = False
    btnModVar.Text = "Adaugă"
  End Sub

  Private Sub DataGridView3_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView3.MouseClick
    Dim hti As DataGridView.HitTestInfo = sender.HitTest(e.X, e.Y)
    If e.Button = Windows.Forms.MouseButtons.Left Then
      If hti.Type = DataGridViewHitTestType.Cell Then
        ' Columns 1 and 2 are checkbox flags toggled in place, then recalcul refreshes the header
        ' states. A click in any other column opens MenuFi for that row.
        If hti.ColumnIndex >= 1 AndAlso hti.ColumnIndex <= 2 Then
          sender.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value = Not sender.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value
          recalcul()
        Else
          myClickFi = hti.RowIndex
          MenuFi.Show(sender, New Point(e.X, e.Y))
        End If
      End If
    End If
  End Sub
  Private Sub headcbe_Click(sender As Object, e As EventArgs) Handles headcbe.Click
    ' Unchecked and Indeterminate both become Checked; the resulting Checked value is then copied
    ' into the psel cell of every row.
    If headcbe.CheckState = CheckState.Checked Then
      headcbe.CheckState = CheckState.Unchecked
    Else
      headcbe.CheckState = CheckState.Checked
    End If
    For n As Integer = 0 To DataGridView3.Rows.Count - 1
      DataGridView3.Rows(n).Cells("psel").Value = sender.Checked
    Next
    recalcul()
  End Sub
  Private Sub headcbp_Click(sender As Object, e As EventArgs) Handles headcbp.Click
    If headcbp.CheckState = CheckState.Checked Then
      headcbp.CheckState = CheckState.Unchecked
    Else
      headcbp.CheckState = CheckState.Checked
    End If
    For n As Integer = 0 To DataGridView3.Rows.Count - 1
      DataGridView3.Rows(n).Cells("esel").Value = sender.Checked
    Next
    recalcul()
  End Sub
  ''' <summary>
  ''' Counts rows with psel and esel set, colours invoice rows, locks summary rows, and counts rows
  ''' whose own email differs from femail, shown as "(+n)".
  ''' </summary>
  Private Sub recalcul()
    Dim nsel As Integer = 0, neml As Integer = 0, nplus As Integer = 0
    For n As Integer = 0 To DataGridView3.Rows.Count - 1
      Dim r As DataGridViewRow = DataGridView3.Rows(n)
      ' A row counts as an extra recipient only when its email is non-empty and differs from the
      ' main address. For example, two such rows give "(+2)".
      If r.Cells("cemailfi").Value <> "" AndAlso r.Cells("cemailfi").Value <> femail.Text Then nplus += 1
      Select Case r.Cells(0).Value
        Case "FACTURI PRIMITE", "FACTURI TRIMISE"
          Dim c As Color = Color.Empty
          ' This is a string comparison: "3" is greater than "0", but "", "0" and "-1" are not, so
          ' those leave the row uncoloured.
          If fctr.Text > "0" Then c = Color.Tomato
          r.DefaultCellStyle.BackColor = c
        Case "FACTURI SUMAR", "FACTURI ERORI", "Decizii de calcul accesorii"
          ' These rows are forced unprintable on every recalculation. After a header select-all
          ' they go back to False, and the header then shows Indeterminate.
          r.Cells("psel").Value = False : r.Cells("psel").ReadOnly = True
      End Select
      If r.Cells("psel").Value Then nsel += 1
      If r.Cells("esel").Value Then neml += 1
      r = Nothing
    Next
    If DataGridView3.Rows.Count > 0 Then
      If nsel = DataGridView3.Rows.Count AndAlso Not headcbe.CheckState = CheckState.Checked Then headcbe.CheckState = CheckState.Checked
      If neml = DataGridView3.Rows.Count AndAlso Not headcbp.CheckState = CheckState.Checked Then headcbp.CheckState = CheckState.Checked
      If nsel = 0 AndAlso Not headcbe.CheckState = CheckState.Unchecked Then headcbe.CheckState = CheckState.Unchecked
      If neml = 0 AndAlso Not headcbp.CheckState = CheckState.Unchecked Then headcbp.CheckState = CheckState.Unchecked
      If nsel > 0 AndAlso nsel < DataGridView3.Rows.Count Then headcbe.CheckState = CheckState.Indeterminate
      If neml > 0 AndAlso neml < DataGridView3.Rows.Count Then headcbp.CheckState = CheckState.Indeterminate
    End If
    If nplus > 0 Then
      femailplus.Text = "(+" & nplus & ")"
    Else
      femailplus.Text = ""
    End If
  End Sub
  Private Sub FiModifica_Click(sender As Object, e As EventArgs) Handles FiModifica.Click
    ' Cell values are converted implicitly to Boolean and String for the edit panel.
    fpsel.Checked = DataGridView3.Rows(myClickFi).Cells("psel").Value
    fesel.Checked = DataGridView3.Rows(myClickFi).Cells("esel").Value
    femailfi.Text = DataGridView3.Rows(myClickFi).Cells("cemailfi").Value
    DataGridView3.Enabled = False
    Panel3.Visible = True
  End Sub

  Private Sub btnFiSave_Click(sender As Object, e As EventArgs) Handles btnFiSave.Click
    ' Only the email field is validated; the two checkboxes are saved as they are.
    If fld_TextChanged(femailfi, EventArgs.Empty) Then
      DataGridView3.Rows(myClickFi).Cells("psel").Value = fpsel.Checked
      DataGridView3.Rows(myClickFi).Cells("esel").Value = fesel.Checked
      DataGridView3.Rows(myClickFi).Cells("cemailfi").Value = femailfi.Text
      Panel3.Visible = False
      DataGridView3.Enabled = True
      recalcul()
    Else
      Form1.pr.probleme("Completați corect și complet formularul!")
    End If
  End Sub
  Private Sub btnFiCancel_Click(sender As Object, e As EventArgs) Handles btnFiCancel.Click
    Panel3.Visible = False
    DataGridView3.Enabled = True
  End Sub
  Private Sub btnfsall_Click(sender As Object, e As EventArgs) Handles btnfsall.Click
    If MessageBox.Show("Aplică opțiunile de tipărire și trimitere email-uri la toate firmele vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
      ' The lists are rebuilt from column 0 of the rows whose flags are set, then written to every
      ' "cf" document matched by Form1.myFiltersCf, not only the current one.
      myCf.prts.Clear() : myCf.emls.Clear()
      For n As Integer = 0 To DataGridView3.Rows.Count - 1
        If DataGridView3.Rows(n).Cells("psel").Value Then myCf.prts.Add(DataGridView3.Rows(n).Cells(0).Value)
        If DataGridView3.Rows(n).Cells("esel").Value Then myCf.emls.Add(DataGridView3.Rows(n).Cells(0).Value)
      Next
      Form1.pr.db.GetCollection(Of oCf)("cf").UpdateMany(Form1.myFiltersCf, Builders(Of oCf).Update.Set("prts", myCf.prts).Set("emls", myCf.emls))
    End If
  End Sub

  Public Sub loadabos()
    DataGridView4.Rows.Clear() : DataGridView5.Rows.Clear() : ccontract.Items.Clear()
    ' d uses the "yyyy.MM" format, so month strings compare lexically in chronological order
    ' against luna_start and luna_stop.
    Dim i As Integer = 0, ia As Integer = 0, d = Date.Now.ToString("yyyy.MM")
    For Each kvp As KeyValuePair(Of String, oAbo) In myCf.abos
      ' i and ia track row indices while rows are appended; they are only valid before the grids
      ' are sorted at the end.
      DataGridView4.Rows.Add()
      DataGridView4.Rows(i).Cells("abcontract").Value = kvp.Key
      DataGridView4.Rows(i).Cells("abluna_start").Value = kvp.Value.luna_start
      DataGridView4.Rows(i).Cells("abluna_stop").Value = kvp.Value.luna_stop
      Dim val As String = "-"
      ' Both statements after Then belong to the single-line If, so the € prefix is added only
      ' when val > 0. For example, 1234.5 EUR gives "€1,234.50" with culture-dependent separators.
      If kvp.Value.val > 0 Then val = kvp.Value.val.ToString("N2") : If kvp.Value.mon = "EUR" Then val = "€" & val
      DataGridView4.Rows(i).Cells("abval").Value = val
      Dim c As Color = Color.Tomato
      ' A contract is active (green) when it has started and luna_stop is empty or not yet past;
      ' otherwise it is Tomato.
      If kvp.Value.luna_start <= d AndAlso (kvp.Value.luna_stop >= d Or kvp.Value.luna_stop = "") Then c = Color.PaleGreen
      DataGridView4.Rows(i).DefaultCellStyle.BackColor = c
      ccontract.Items.Add(kvp.Value.nume & " · " & kvp.Key)
      Dim ja As Integer = 0
      For Each act As oAct In kvp.Value.acts
        DataGridView5.Rows.Add()
        ' acid is the activity's position in its contract's acts list; ja restarts at 0 for each
        ' contract, so acid together with accontract identifies an activity.
        DataGridView5.Rows(ia).Cells("acid").Value = ja
        DataGridView5.Rows(ia).Cells("accontract").Value = kvp.Key
        DataGridView5.Rows(ia).Cells("acnume").Value = act.nume
        Dim per As String = "-"
        ' A period of -1 shows the activity's own date as "dd.MMM"; the named periods show one
        ' letter, and any other value shows "-".
        Select Case act.per
          Case -1
            per = act.data.ToString("dd.MMM")
          Case oAct_perioada.Lunar : per = "L"
          Case oAct_perioada.Trimestrial : per = "T"
          Case oAct_perioada.Semestrial : per = "S"
          Case oAct_perioada.Anual : per = "A"
        End Select
        DataGridView5.Rows(ia).Cells("acper").Value = per
        val = "-"
        If act.val > 0 Then val = act.val.ToString("N2") : If act.mon = "EUR" Then val = "€" & val
        DataGridView5.Rows(ia).Cells("acval").Value = val
        Dim c2 As Color = c
        ' Activities under an inactive contract keep its Tomato colour. Under an active one, sarcl
        ' is checked last, so it overrides the PaleTurquoise given to period 0.
        If Not c = Color.Tomato Then
          If act.per = 0 Then c2 = Color.PaleTurquoise
          If act.sarcl Then c2 = Color.GreenYellow
        End If
        DataGridView5.Rows(ia).DefaultCellStyle.BackColor = c2
        ia += 1 : ja += 1
      Next
      i += 1
    Next
    abcable(True)
    DataGridView4.Sort(DataGridView4.Columns("abcontract"), System.ComponentModel.ListSortDirection.Ascending)
    DataGridView5.Sort(DataGridView5.Columns("acnume"), System.ComponentModel.ListSortDirection.Ascending)
    ' Selecting the first item only after the list is full keeps ccontract consistent with the
    ' rebuilt contracts.
    If ccontract.Items.Count > 0 Then ccontract.SelectedIndex = 0
    loadvector()
  End Sub
  Public Sub hlabos(hl As Boolean)
    For n As Integer = 0 To DataGridView4.Rows.Count - 1
      ' With hl True, rows of the clicked contract (column 0 here, column 1 in DataGridView5) turn
      ' DarkMagenta; with False, every row returns to ControlText.
      DataGridView4.Rows(n).DefaultCellStyle.ForeColor = If(DataGridView4.Rows(n).Cells(0).Value = myClickAb.Key AndAlso Not hl = False, Color.DarkMagenta, SystemColors.ControlText)
    Next
    For n As Integer = 0 To DataGridView5.Rows.Count - 1
      DataGridView5.Rows(n).DefaultCellStyle.ForeColor = If(DataGridView5.Rows(n).Cells(1).Value = myClickAb.Key AndAlso Not hl = False, Color.DarkMagenta, SystemColors.ControlText)
    Next
  End Sub
  Private Sub MenuAb_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles MenuAb.Closing, MenuAc.Closing
    hlabos(False)
  End Sub
  Private Sub abcable(e As Boolean)
    ' Adding an activity requires at least one contract. The two handler calls refresh the
    ' controls that depend on bval and cper.
    DataGridView4.Enabled = e : DataGridView5.Enabled = e : btnAddAb.Enabled = e : btnAddAc.Enabled = e AndAlso myCf.abos.Count > 0
    bval_ValueChanged(bval, EventArgs.Empty) : cper_SelectedIndexChanged(cper, EventArgs.Empty)
  End Sub
  Private Sub DataGridView4_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView4.MouseClick
    Dim hti As DataGridView.HitTestInfo = sender.HitTest(e.X, e.Y)
    If e.Button = Windows.Forms.MouseButtons.Left Then
      If hti.Type = DataGridViewHitTestType.Cell Then
        ' The oAbo is looked up in myCf.abos by the contract number in column 0.
        myClickAb = New KeyValuePair(Of String, oAbo)(sender.Rows(hti.RowIndex).Cells(0).Value, myCf.abos(sender.Rows(hti.RowIndex).Cells(0).Value))
        MenuAb.Show(sender, New Point(e.X, e.Y)) : hlabos(True)
      End If
    End If
  End Sub
  Private Sub btnAddAb_Click(sender As Object, e As EventArgs) Handles btnAddAb.Click
    myClickAb = Nothing
    Panel4.Visible = True : btnSavAb.Text = "Adaugă" : abcable(False)
  End Sub
  Private Sub AbAddAc_Click(sender As Object, e As EventArgs) Handles AbAddAc.Click
    Panel5.Visible = True
    btnSavAc.Text = "Adaugă"
    ' The text uses the same "nume · key" format as the ccontract items.
    ccontract.Text = myClickAb.Value.nume & " · " & myClickAb.Key : cmon.Text = myClickAb.Value.mon
    abcable(False)
  End Sub
  Private Sub AbModifica_Click(sender As Object, e As EventArgs) Handles AbModifica.Click
    ' Selects the supplier item whose text ends with a space followed by the supplier id; if
    ' several match, the last one wins.
    For Each o As Object In bfurnizor.Items
      If o.ToString.EndsWith(" " & CStr(myClickAb.Value.furnizor)) Then bfurnizor.Text = o.ToString
    Next
    bcontract.Text = myClickAb.Key : bnume.Text = myClickAb.Value.nume
    bval.Value = myClickAb.Value.val : bmon.Text = myClickAb.Value.mon
    bavans.Checked = myClickAb.Value.avans
    Select Case myClickAb.Value.per
      ' per is a number of months, mapped to combo indexes 0 to 5; btnSavAb maps them back.
      Case 1 : bper.SelectedIndex = 0
      Case 2 : bper.SelectedIndex = 1
      Case 3 : bper.SelectedIndex = 2
      Case 4 : bper.SelectedIndex = 3
      Case 6 : bper.SelectedIndex = 4
      Case 12 : bper.SelectedIndex = 5
    End Select
    bzi.Value = myClickAb.Value.zi : bter.Value = myClickAb.Value.ter : bstart.Text = myClickAb.Value.luna_start
    bstop.Text = myClickAb.Value.luna_stop : bult_luna.Text = myClickAb.Value.ult_luna
    Panel4.Visible = True : btnSavAb.Text = "Modifică" : abcable(False)
  End Sub
  Private Sub AbSterge_Click(sender As Object, e As EventArgs) Handles AbSterge.Click
    ' Counts activities of this contract in "ac" with stare_tip 21. Any such record blocks
    ' deletion, but the grid is reloaded either way.
    Dim s As Long = Form1.pr.db.GetCollection(Of oAc)("ac").CountDocuments(Builders(Of oAc).Filter.And(Builders(Of oAc).Filter.Eq("contract", myClickAb.Key), Builders(Of oAc).Filter.Eq("stare_tip", 21)))
    If s > 0 Then
      Form1.pr.probleme("Nu poate fi șters deoarece există " & s & " activități nefacturate!")
    Else
      myCf.abos.Remove(myClickAb.Key)
    End If
    loadabos()
  End Sub
  Private Sub btnSavAb_Click(sender As Object, e As EventArgs) Handles btnSavAb.Click
    ' And, not AndAlso, so all three validators run and each can mark its own field.
    If fld_TextChanged(bfurnizor, EventArgs.Empty) And fld_TextChanged(bcontract, EventArgs.Empty) And fld_TextChanged(bnume, EventArgs.Empty) Then
      ' String comparison of "yyyy.MM" values; an empty stop means an open-ended contract.
      If bstart.Text > bstop.Text AndAlso Not bstop.Text = "" Then
        Form1.pr.probleme("Luna start > stop!") : Exit Sub
      End If
      ' The supplier text must contain " · " followed by a numeric id, because s(1) is parsed as a
      ' Long.
      Dim s() As String = bfurnizor.Text.Split(New String() {" · "}, StringSplitOptions.None)
      Dim ao As New oAbo With {.furnizor = Long.Parse(s(1)), .nume = bnume.Text, .val = bval.Value, .mon = bmon.Text, .avans = bavans.Checked, .zi = bzi.Value, .ter = bter.Value, .luna_start = bstart.Text, .luna_stop = bstop.Text, .ult_luna = bult_luna.Text}
      Select Case bper.SelectedIndex
        Case 0 : ao.per = 1
        Case 1 : ao.per = 2
        Case 2 : ao.per = 3
        Case 3 : ao.per = 4
        Case 4 : ao.per = 6
        Case 5 : ao.per = 12
      End Select

      ' In edit mode, changing the contract number is refused while activities with stare_tip 21
      ' exist. The old entry is removed before the duplicate check, so keeping the same number
      ' passes.
      If Not IsNothing(myClickAb.Key) Then
        If Not myClickAb.Key = bcontract.Text Then
          Dim c As Long = Form1.pr.db.GetCollection(Of oAc)("ac").CountDocuments(Builders(Of oAc).Filter.And(Builders(Of oAc).Filter.Eq("contract", myClickAb.Key), Builders(Of oAc).Filter.Eq("stare_tip", 21)))
          If c > 0 Then Form1.pr.probleme("Nu poate fi modificat deoarece există " & c & " activități nefacturate!") : Exit Sub
        End If
        ' The activities move over to the new entry because the form does not edit them.
        ao.acts = myClickAb.Value.acts : myCf.abos.Remove(myClickAb.Key)
      End If
      If myCf.abos.ContainsKey(bcontract.Text) Then
        ' The removed original is put back before aborting, so a failed rename loses nothing.
        If Not IsNothing(myClickAb.Key) Then myCf.abos.Add(myClickAb.Key, myClickAb.Value)
        Form1.pr.probleme("Există deja un contract cu acest număr!") : Exit Sub
      End If
      myCf.abos.Add(bcontract.Text, ao)
      loadabos() : Panel4.Visible = False : abcable(True)
    Else
      Form1.pr.probleme("Completați corect formularul!")
    End If
  End Sub
  Private Sub btnRenuntaAb_Click(sender As Object, e As EventArgs) Handles btnRenuntaAb.Click
    Panel4.Visible = False : abcable(True)
  End Sub
  Private Sub bval_ValueChanged(sender As Object, e As EventArgs) Handles bval.ValueChanged
    ' The advance option is usable only for a positive value.
    bavans.Enabled = bval.Value > 0
  End Sub
End Class
