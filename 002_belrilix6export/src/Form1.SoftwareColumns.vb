' Sets up the export window for the firm's accounting software and the selected month. gest_change
' shows or hides columns and buttons by software name and queries the "rz" receipts of the firm
' for the month. It marks in yellow the rate and payment columns that occur in receipts of the
' checked devices, and it sets the header checkbox from how many rows are checked. For Winmentor
' and WME it also matches the month's warehouse list to the devices' warehouse codes, saves
' through updatemyFm when the list changed, and fills DataGridView2. The header click checks or
' unchecks every row and then runs DataGridView1_CellEndEdit for each row.
Imports MongoDB.Driver

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the window for the firm's accounting software and month: column visibility,
    ''' highlights of the rates and payment types found in the month's receipts, the header checkbox
    ''' state and, for Winmentor/WME, the per-warehouse account rows.
    ''' </summary>
    Private Sub gest_change()
        ' An empty SoftwareName means no software is chosen, and the same test hides the other
        ' export controls below.
        DataGridView1.Visible = _currentFirm.SoftwareName <> ""
        DataGridView1.Columns("amgest").Visible = (_currentFirm.SoftwareName = "Saga" Or _currentFirm.SoftwareName = "Ciel" Or _currentFirm.SoftwareName = "Winmentor" Or _currentFirm.SoftwareName = "WME")
        DataGridView1.Columns("amclient").Visible = (_currentFirm.SoftwareName = "Saga" Or _currentFirm.SoftwareName = "Ciel")
        DataGridView1.Columns("amacti").Visible = (_currentFirm.SoftwareName = "Saga")
        DataGridView1.Columns("amcasalei").Visible = (_currentFirm.SoftwareName = "Winmentor")
        ' Each value in afis_cotas has its own "amtva" column, so the rate columns shown depend on
        ' that list.
        For Each i As Integer In afis_cotas
            DataGridView1.Columns("amtva" & i).Visible = (_currentFirm.SoftwareName = "Saga" Or _currentFirm.SoftwareName = "Ciel" Or _currentFirm.SoftwareName = "Winmentor" Or _currentFirm.SoftwareName = "WME")
        Next
        ' There are always nine payment columns, "ampl1" to "ampl9", and the "amcasa" columns
        ' follow the same 1 to 9 numbering.
        For j As Integer = 1 To 9
            DataGridView1.Columns("ampl" & j).Visible = (_currentFirm.SoftwareName = "Saga" Or _currentFirm.SoftwareName = "Ciel" Or _currentFirm.SoftwareName = "Winmentor" Or _currentFirm.SoftwareName = "WME")
            DataGridView1.Columns("amcasa" & j).Visible = (_currentFirm.SoftwareName = "WME")
        Next
        DataGridView2.Visible = False
        HeaderCheckBox.Visible = _currentFirm.SoftwareName <> ""
        fiesiri.Visible = False
        NoNuiCheckBox.Visible = False
        LocationButton.Visible = (_currentFirm.SoftwareName <> "")
        If _currentFirm.Location <> "" Then
            LocationButton.ForeColor = Color.DarkRed
        Else
            LocationButton.ForeColor = Color.Black
        End If
        If _currentFirm.SoftwareName = "Ciel" Then
            LocationButton.Image = My.Resources.database
        Else
            LocationButton.Image = My.Resources.folder
        End If

        bexport.Visible = _currentFirm.SoftwareName <> ""
        bsterge.Visible = _currentFirm.SoftwareName <> ""
        ProgressIndicator.Visible = _currentFirm.SoftwareName <> ""
        ProgressIndicator.Value = 0
        ' The query below keeps receipts with nrB greater than myZzero. When fzzero is unchecked,
        ' a receipt with nrB 0 passes (0 > -1). When fzzero is checked, the same receipt is
        ' dropped (0 > 0 is false).
        myZzero = -1
        If fzzero.Checked Then myZzero = 0

        DataGridView2.Rows.Clear()
        Dim cnt, zdisp As Integer
        cnt = 0
        zdisp = 0
        Dim sidzs As New List(Of Int64)
        ' Collects the amid of every checked row, parsed to Int64 so it matches receipt Nui
        ' values. cnt is kept for the header checkbox state set further down.
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("amsel").Value Then
                sidzs.Add(Int64.Parse(DataGridView1.Rows(i).Cells("amid").Value))
                cnt = cnt + 1
            End If
        Next
        ' Keyed by device Nui. An entry is made for every device that has receipts, but only
        ' checked devices get their key sets filled.
        Dim amefsupdate As New SortedDictionary(Of Int64, oAmef)
        ' The month range is half-open: receipts from selLuna up to, but not including,
        ' selendLuna.
        Dim zzz = Database.GetCollection(Of Receipt)("rz").Find(Builders(Of Receipt).Filter.And(Builders(Of Receipt).Filter.Eq("cui", _currentFirm.Id),
                                                                                  Builders(Of Receipt).Filter.Gt("nrB", myZzero),
                                                                                  Builders(Of Receipt).Filter.Gte("data", selLuna),
                                                                                  Builders(Of Receipt).Filter.Lt("data", selendLuna))).ToList
        For Each zz In zzz
            ' zdisp counts receipts, not devices, so one device with three receipts adds 3.
            If Not amefsupdate.ContainsKey(zz.Nui) Then amefsupdate.Add(zz.Nui, New oAmef())
            If sidzs.Contains(zz.Nui) Then
                zdisp = zdisp + 1
                For Each pl In zz.PaymentLines
                    ' Only the key matters. The value 1 just marks that the payment key appeared
                    ' in at least one receipt.
                    If Not amefsupdate(zz.Nui).PaymentAccounts.ContainsKey(pl.Key) Then
                        amefsupdate(zz.Nui).PaymentAccounts.Add(pl.Key, 1)
                    End If
                Next
                For Each ct In zz.coteZ
                    If Not amefsupdate(zz.Nui).Quotas.ContainsKey(ct.Key) Then
                        amefsupdate(zz.Nui).Quotas.Add(ct.Key, 1)
                    End If
                Next
            End If

        Next
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            ' sid is the cell's raw value, and the dictionary lookups depend on it converting to
            ' Int64.
            Dim sid = DataGridView1.Rows(i).Cells("amid").Value
            For Each ctot In afis_cotas
                ' Every cell starts from the row's default colour, so highlights from an earlier
                ' month or selection are cleared.
                Dim cotaColor = DataGridView1.Rows(i).DefaultCellStyle.BackColor
                ' Quota keys are strings, so the rate is turned into a string first. For example,
                ' rate 19 matches the key "19".
                If (amefsupdate.ContainsKey(sid)) AndAlso amefsupdate(sid).Quotas.ContainsKey(CStr(ctot)) Then cotaColor = Color.Yellow
                DataGridView1.Rows(i).Cells("amtva" & ctot).Style.BackColor = cotaColor
            Next
            For pl As Integer = 1 To 9
                Dim plColor = DataGridView1.Rows(i).DefaultCellStyle.BackColor
                If amefsupdate.ContainsKey(sid) AndAlso amefsupdate(sid).PaymentAccounts.ContainsKey(CStr(pl)) Then plColor = Color.Yellow
                DataGridView1.Rows(i).Cells("ampl" & pl).Style.BackColor = plColor
                ' The amcasa cell with the same index gets the same colour as its ampl cell.
                DataGridView1.Rows(i).Cells("amcasa" & pl).Style.BackColor = plColor
            Next
        Next

        StatusLabel2.Text = zdisp & " Z-uri disponibile"
        ' Export stays disabled until at least one receipt from a checked device falls in the
        ' month.
        bexport.Enabled = (zdisp > 0)
        If DataGridView1.Rows.Count > 0 Then
            ' All rows checked gives Checked, none gives Unchecked, and some gives Indeterminate.
            ' For example, 2 of 5 rows checked gives Indeterminate.
            If cnt = DataGridView1.Rows.Count AndAlso Not (HeaderCheckBox.CheckState = CheckState.Checked) Then
                HeaderCheckBox.CheckState = CheckState.Checked
            End If
            If cnt = 0 AndAlso HeaderCheckBox.CheckState <> CheckState.Unchecked Then
                HeaderCheckBox.CheckState = CheckState.Unchecked
            End If
            If cnt > 0 AndAlso cnt < DataGridView1.Rows.Count Then
                HeaderCheckBox.CheckState = CheckState.Indeterminate
            End If
        End If

        If (_currentFirm.SoftwareName = "Altele" Or _currentFirm.SoftwareName = "Excel") Then resize_dgv()
        If (_currentFirm.SoftwareName = "Saga" Or _currentFirm.SoftwareName = "Ciel") Then
            resize_dgv()
            fiesiri.Visible = True
            NoNuiCheckBox.Visible = True
            Dim gasi As Boolean = False
            ' Looks at every device of the firm, not only the checked ones. Rate 0 is skipped
            ' because of i > 0.
            For Each am In _currentFirm.amefs
                For Each i As Integer In afis_cotas
                    If i > 0 AndAlso am.Value.Quotas.ContainsKey(CStr(i)) Then
                        gasi = True
                    End If
                Next
            Next
            ' If any device has a rate above zero, outgoing documents are forced on and the
            ' checkbox is locked. The firm is saved only when the flag actually changes.
            If gasi Then
                fiesiri.Checked = True
                fiesiri.Enabled = False
                If Not _currentFirm.IncludeOutgoing Then
                    _currentFirm.IncludeOutgoing = True
                    updatemyFm()
                End If
            Else
                fiesiri.Enabled = True
            End If
        End If

        ' When myLuna is empty no month is chosen, so the warehouse grid stays hidden.
        If (_currentFirm.SoftwareName = "Winmentor" Or _currentFirm.SoftwareName = "WME") AndAlso myLuna <> "" Then
            Dim gest As String
            DataGridView2.Visible = True
            resize_dgv()
            Dim updthis As Boolean = False
            Dim ggasite As New List(Of String)
            Dim ggstscos As New List(Of String)
            ' updthis records whether the month entry needs saving. A newly added month always
            ' counts as a change.
            If Not _currentFirm.lunas.ContainsKey(myLuna) Then
                updthis = True
                _currentFirm.lunas.Add(myLuna, New oLuna)
            End If
            For Each am In _currentFirm.amefs
                If am.Value.WarehouseCode <> "" Then
                    ' Dots in the warehouse code are stored as middle dots; the key must keep this
                    ' form so later lookups match, and it is turned back at display.
                    gest = am.Value.WarehouseCode.Replace(".", "·")
                    If Not ggasite.Contains(gest) Then ggasite.Add(gest)
                    If Not _currentFirm.lunas(myLuna).gests.ContainsKey(gest) Then
                        updthis = True
                        _currentFirm.lunas(myLuna).gests.Add(gest, New oGest)
                    End If
                End If
            Next
            ' Warehouses no longer used by any device are dropped from the month. They are gathered
            ' first because removing from a collection while enumerating it throws.
            For Each gst In _currentFirm.lunas(myLuna).gests
                If Not ggasite.Contains(gst.Key) Then ggstscos.Add(gst.Key)
            Next
            If ggstscos.Count > 0 Then
                updthis = True
                For Each mygs In ggstscos
                    _currentFirm.lunas(myLuna).gests.Remove(mygs)
                Next
            End If
            ' Saves only when the month or its warehouse list changed.
            If updthis Then updatemyFm()

            ' cnt is reused here as the row index of DataGridView2. This works because that grid
            ' was cleared near the start of the method.
            cnt = 0
            For Each gst In _currentFirm.lunas(myLuna).gests
                DataGridView2.Rows.Add()
                DataGridView2.Rows(cnt).Cells("wmgest").Value = gst.Key.Replace("·", ".")
                For Each cont In afis_conts
                    ' Only accounts listed in afis_conts are shown, each in its "wm"-prefixed
                    ' column. Accounts with no value leave the cell empty.
                    If gst.Value.conts.ContainsKey(cont) Then DataGridView2.Rows(cnt).Cells("wm" & cont).Value = gst.Value.conts(cont)
                Next
                DataGridView2.Rows(cnt).DefaultCellStyle.BackColor = Color.LightGray
                cnt = cnt + 1
            Next
        End If


    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged, DataGridView2.SelectionChanged
        ' Handles both grids and clears any selection as soon as it is made. sender is used
        ' late-bound, so it must be a grid.
        sender.ClearSelection()
    End Sub
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles HeaderCheckBox.Click
        ' Only Checked goes to Unchecked. Both Unchecked and Indeterminate go to Checked, so a
        ' click on a partly checked header checks every row.
        If HeaderCheckBox.CheckState = CheckState.Checked Then
            HeaderCheckBox.CheckState = CheckState.Unchecked
        Else
            HeaderCheckBox.CheckState = CheckState.Checked
        End If
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            ' The state was set just above to Checked or Unchecked, so sender.Checked gives each
            ' row the new header value.
            DataGridView1.Rows(i).Cells("amsel").Value = sender.Checked
        Next
        For r As Integer = 0 To DataGridView1.Rows.Count - 1
            ' Calls the cell-end-edit handler for column 0 of each row, as if each row had been
            ' edited by hand, and passes EventArgs.Empty as the sender.
            DataGridView1_CellEndEdit(EventArgs.Empty, New DataGridViewCellEventArgs(0, r))
        Next
    End Sub


End Class
