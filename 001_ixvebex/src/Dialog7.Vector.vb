' Cleans up the company form's fields when they lose focus and looks up a company by its fiscal
' code. The lookup tries the local `cf` collection first and otherwise fetches the data on a
' BackgroundWorker. The rest of the code maintains `myCf.vector`, the company's list of `oVect`
' entries, which `DataGridView1` shows with colour coding. A grid click stores the entry in
' `myClickVe` and opens `MenuVector`, whose actions either delete the entry or load it into
' `Panel1` for editing. `btnModifVe` then removes the old entry, rejects overlapping periods, adds
' the new entry and calls `loadvector` to redraw. `loadvars` lists `myCf.vars` in `DataGridView2`.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports MongoDB.Driver
Imports ixvebex.proces

Partial Public Class Dialog7
    Inherits Form

    ''' <summary>
    ''' `sender.Name` picks the normalisation for each field. `femail` is also handled by
    ''' `fldtxt_LostFocus`, so it gets both its space stripping and `recalcul`.
    ''' </summary>
    Private Sub fld_LostFocus(sender As Object, e As EventArgs) Handles fnume.LostFocus, fcui.LostFocus, femail.LostFocus, frep.LostFocus, frepfun.LostFocus, fcaen.LostFocus, fadresa.LostFocus, fali.LostFocus
        Select Case sender.Name
            Case "fcui"
                If Not (sender.ReadOnly) Then
                    ' The "RO" prefix is stripped before validation, and `oldcui` is captured
                    ' after stripping, so `Long.Parse` and the length test see only the remaining
                    ' text.
                    sender.Text = sender.Text.Replace("RO", "")
                    Dim oldcui As String = fcui.Text
                    If fld_TextChanged(fcui, EventArgs.Empty) Then
                        ' incarca firma din db locala daca exista
                        Dim myCf0 = Form1.pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", Long.Parse(oldcui))).FirstOrDefault
                        ' A record found locally is loaded and ends the handler. Otherwise the
                        ' remote lookup runs only for codes shorter than 13 characters.
                        If Not IsNothing(myCf0) Then
                            myCf = myCf0
                            loadfirma()
                            Return
                        ElseIf oldcui.Length < 13 Then ' incarca date de pe mfinante
                            cuifirma()
                        End If
                    End If
                End If
            Case "fnume"
                Dim fnume0 = Form1.pr.str_dia(sender.Text)
                ' The text is assigned only when normalisation changed it, which leaves an already
                ' clean field untouched.
                If sender.Text <> fnume0 Then
                    sender.Text = fnume0
                End If
            Case "fali"
                Dim fali0 = sender.Text.ToString
                ' Removes every character that is invalid in a file name except the backslash, so
                ' "a:b\c" becomes "ab\c".
                For Each c In IO.Path.GetInvalidFileNameChars
                    If c <> "\" Then fali0 = fali0.Replace(c, "")
                Next
                If sender.Text <> fali0 Then
                    sender.Text = fali0
                End If
            Case "frep", "frepfun"
                ' The text is first converted to proper case. Then each token that mixes digits
                ' and letters, such as "12a" in "Str. 12a", is passed to `Form1.pr.upp` as a match
                ' evaluator.
                Dim str As String = Regex.Replace(StrConv(sender.Text, VbStrConv.ProperCase), "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf Form1.pr.upp)
                If sender.Text <> str Then
                    sender.Text = str
                End If
            Case "fcaen"
                ' An empty CAEN code defaults to "0000".
                If sender.text = "" Then
                    sender.text = "0000"
                End If
            Case "fadresa"
                ' The prefixes are removed before `str_dia` and proper casing, and the replacement
                ' is case-sensitive, so only the upper-case forms are stripped.
                Dim str = sender.Text.Replace("MUNICIPIUL ", "")
                str = str.Replace("JUD. ", "")
                str = Form1.pr.str_dia(str)
                str = StrConv(str, VbStrConv.ProperCase)
                str = Regex.Replace(str, "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf Form1.pr.upp)
                If str <> sender.Text Then
                    sender.Text = str
                End If
            Case "femail"
                recalcul()
        End Select
    End Sub

    Private Sub fspv_CheckedChanged(sender As Object, e As EventArgs) Handles fspv.CheckedChanged
        ' The two fields stay enabled when `fspv` is checked or when the fiscal code is "-1".
        ' `Label23` turns bold to mirror the checkbox.
        fefa.Enabled = fspv.Checked Or fcui.Text = "-1"
        fetr.Enabled = fspv.Checked Or fcui.Text = "-1"
        If fspv.Checked Then
            Label23.Font = New Font(Label23.Font, FontStyle.Bold)
        Else
            Label23.Font = New Font(Label23.Font, FontStyle.Regular)
        End If
    End Sub

    Private Sub fldtxt_LostFocus(sender As Object, e As EventArgs) Handles fiban.LostFocus, femail.LostFocus, ftel.LostFocus
        Dim str As String = sender.Text
        ' Removes every space, not only the outer ones, so "ab cd " becomes "abcd".
        Dim taa As String = Trim(str).Replace(" ", "")
        If str <> taa Then
            sender.Text = taa
        End If
    End Sub

    ''' <summary>
    ''' Disables name, address and registry fields while the lookup runs. `Form1.pr` and the code
    ''' are passed as an argument array, so the worker reads no controls.
    ''' </summary>
    Private Sub cuifirma()
        loading.Visible = True
        fnume.Enabled = False
        fadresa.Enabled = False
        fregcom.Enabled = False
        Dim bw As New BackgroundWorker
        AddHandler bw.DoWork, AddressOf cuifirma_bw
        AddHandler bw.RunWorkerCompleted, AddressOf cuifirma_ready
        bw.RunWorkerAsync({Form1.pr, fcui.Text})
    End Sub
    Private Sub cuifirma_bw(sender As Object, e As DoWorkEventArgs)
        ' `e.Argument` is an Object array, so `c2fa` is called late-bound on its first element
        ' with the fiscal code.
        e.Result = e.Argument(0).c2fa(e.Argument(1))
    End Sub
    Private Sub cuifirma_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim myfs As New oCf
        ' On failure the message is reported and filling continues with a fresh `oCf`.
        If e.Error IsNot Nothing Then Form1.pr.probleme(e.Error.Message) Else myfs = e.Result
        fnume.Text = myfs.firma
        ftiptva.SelectedIndex = myfs.tiptva

        ' Only non-empty or positive values overwrite the fields, while name and VAT type are
        ' always assigned.
        If myfs.adresa <> "" Then fadresa.Text = myfs.adresa
        If myfs.cp <> "" Then fcp.Text = myfs.cp
        If myfs.regcom <> "" Then fregcom.Text = myfs.regcom
        If myfs.tel <> "" Then ftel.Text = myfs.tel
        If myfs.caen > 0 Then fcaen.Text = myfs.caen
        If myfs.grupa <> "" Then fgrupa.Text = myfs.grupa
        If myfs.trez <> "" Then
            ' Selects the first treasury item whose text ends with the returned value.
            For Each trz As String In ftrez.Items
                If trz.EndsWith(myfs.trez) Then
                    ftrez.Text = trz
                    Exit For
                End If
            Next
        End If

        ' The UI is restored whether or not the lookup failed.
        loading.Visible = False
        fnume.Enabled = True
        fadresa.Enabled = True
        fregcom.Enabled = True
    End Sub

    Public Sub loadvector()
        DataGridView1.Rows.Clear()
        Dim count As Integer = 0
        ' Periods are "yyyy.MM" strings. Because the format is fixed-width and zero-padded, string
        ' comparison follows month order: ".09" sorts before ".10" within a year.
        Dim vat_start = DateTime.Now.ToString("yyyy.MM")
        Dim monam As Boolean = False

        ' `monam` is true when there are no `abos` at all or when any of them covers the current
        ' month. An empty `luna_stop` counts as open-ended. `Labelvab` appears when `monam` is
        ' false.
        If myCf.abos.Count = 0 Then
            monam = True
        Else
            For Each ab In myCf.abos
                If ab.Value.luna_start <= vat_start AndAlso (ab.Value.luna_stop >= vat_start Or ab.Value.luna_stop = "") Then
                    monam = True
                    Exit For
                End If
            Next
        End If
        Labelvab.Visible = Not monam

        ' `veIdx` is the entry's position in `myCf.vector` and is stored in column 0, so a click
        ' still finds the right entry after sorting or filtering.
        Dim veIdx As Integer = 0
        For Each ve In myCf.vector
            Dim ve_per As String = ""
            ' The defaults are shown when no term applies. "9999.12" serves as the sort end for
            ' entries without a stop month.
            Dim ve_ter As String = "+1L"
            Dim ve_tes As String = "9999.12"
            Select Case ve.per
                Case 1
                    ve_per = "L"
                Case 3
                    ve_per = "T"
                    ' A quarterly term is shown only for the listed codes and a term of 1 to 12.
                    If ve.ter > 0 AndAlso ve.ter < 13 AndAlso Array.IndexOf({"100", "102", "103", "104", "105", "107"}, ve.obe) >= 0 Then
                        ve_ter = luns(ve.ter)
                    End If
                Case 6
                    ve_per = "S"
                    If ve.ter > 0 AndAlso ve.ter < 13 AndAlso ve.tes > 0 AndAlso ve.tes < 13 Then
                        ' The second term is raised to at least 6: `ter` 1 with `tes` 3 gives
                        ' `luns(1)` and `luns(6)` joined by "/".
                        ve_ter = luns(Math.Max(0, ve.ter)) & "/" & luns(Math.Max(6, ve.tes))
                    End If
                Case 12
                    ve_per = "A"
                    If ve.ter > 0 AndAlso ve.ter < 13 Then
                        ve_ter = luns(Math.Max(0, ve.ter))
                    End If
            End Select
            ' The name comes from `nue` if set. Otherwise it is taken from `decl_cdb` for category
            ' 1 or from the `trez_obl` description for category 2.
            Dim ve_obe = ve.nue
            Dim ve_act = False
            Dim ve_rgb = Color.OrangeRed
            If ve_obe = "" Then
                If ve.cat = 1 AndAlso Form1.pr.decl_cdb.ContainsKey(ve.obe) Then
                    ve_obe = Form1.pr.decl_cdb(ve.obe)
                End If
                If ve.cat = 2 AndAlso Form1.pr.trez_obl.ContainsKey(ve.obe) Then
                    ve_obe = Form1.pr.trez_obl(ve.obe).des
                End If
            End If
            If ve.luna_stop <> "" Then
                ve_tes = ve.luna_stop
            End If
            ' Colour rules: OrangeRed means outside the current month, and Tomato means current
            ' but with no active subscription. PaleGreen means active, YellowGreen is category 0
            ' with `nec` set, and PaleTurquoise is another category without `nec`. A `nue` of "*"
            ' forces Yellow over all of these.
            If ve.luna_start <= vat_start AndAlso (ve.luna_stop >= vat_start Or ve.luna_stop = "") Then
                ve_rgb = Color.Tomato
                If monam Then
                    ve_act = True
                    ve_rgb = Color.PaleGreen
                    If ve.cat = 0 AndAlso ve.nec = True Then ve_rgb = Color.YellowGreen
                    If ve.cat <> 0 AndAlso ve.nec = False Then ve_rgb = Color.PaleTurquoise
                End If
            End If
            If ve.nue = "*" Then
                ve_rgb = Color.Yellow
            End If
            ' When `veval` is checked, only active entries are listed.
            If ve_act = True Or veval.Checked = False Then
                DataGridView1.Rows.Add()
                ' `count` is the grid row, kept separate from `veIdx` because entries can be
                ' skipped.
                DataGridView1.Rows(count).Cells(0).Value = veIdx
                DataGridView1.Rows(count).Cells("obe").Value = ve.obe
                DataGridView1.Rows(count).Cells("nue").Value = ve_obe
                DataGridView1.Rows(count).Cells("per").Value = ve_per
                DataGridView1.Rows(count).Cells("ter").Value = ve_ter
                DataGridView1.Rows(count).Cells("vestart").Value = ve.luna_start
                DataGridView1.Rows(count).Cells("vestop").Value = ve.luna_stop
                ' The hidden sort key is category, code and end month. For example, category 2,
                ' code "100" with no stop gives "2_100_9999.12", so rows group by category and
                ' then by code.
                DataGridView1.Rows(count).Cells("od").Value = ve.cat & "_" & ve.obe & "_" & ve_tes
                DataGridView1.Rows(count).DefaultCellStyle.BackColor = ve_rgb
                count += 1
            End If
            veIdx += 1
        Next

        DataGridView1.Sort(DataGridView1.Columns("od"), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim HTI As DataGridView.HitTestInfo = sender.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso HTI.Type = DataGridViewHitTestType.Cell Then
            ' Column 0 holds the list index written by `loadvector`, so the grid's sort order does
            ' not matter here.
            myClickVe = myCf.vector.Item(sender.Rows(HTI.RowIndex).Cells(0).Value)
            MenuVector.Show(sender, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub vtip_SelectedIndexChanged(sender As Object, e As EventArgs) Handles vtip.SelectedIndexChanged
        ' The `vtip` index equals the entry category (0 to 2) and refills `vobe` with that
        ' category's codes.
        Select Case vtip.SelectedIndex
            Case 0
                vobe.Items.Clear()
                ' Category 0 offers the `ams` items and forces the first period with `vper`
                ' disabled.
                If ams.Count > 0 Then
                    For Each am In ams
                        vobe.Items.Add(am)
                    Next
                    vobe.SelectedIndex = 0
                End If
                vper.SelectedIndex = 0
                vper.Enabled = False
                vnec.Text = "Conectat online la serverul ANAF"
            Case 1
                vobe.Items.Clear()
                vobe.Items.Add("")
                For Each deca In Form1.pr.decl_cdb
                    ' Excludes the `opfv_tipuri` codes, the fixed list, and codes starting with
                    ' "S" other than "S" and "SFI". An empty item is kept first.
                    If (Array.IndexOf(Form1.pr.opfv_tipuri, deca.Key) = -1) AndAlso (Array.IndexOf({"D205", "D207", "D394", "A4200", "F1129", "F4109"}, deca.Key) = -1) AndAlso (Not (deca.Key.StartsWith("S")) Or deca.Key = "S" Or deca.Key = "SFI") Then
                        vobe.Items.Add(deca.Key)
                    End If
                Next
                vobe.SelectedIndex = 0
                vper.Enabled = True
                vnec.Text = "Permanent"
            Case 2
                vobe.Items.Clear()
                For Each trez In Form1.pr.trez_obl
                    vobe.Items.Add(trez.Key)
                Next
                vobe.SelectedIndex = 0
                vper.Enabled = True
                vnec.Text = "Permanent"
        End Select
        ' The selected code is revalidated after the list changes.
        fld_TextChanged(vobe, EventArgs.Empty)
    End Sub

    Private Sub vper_SelectedIndexChanged(sender As Object, e As EventArgs) Handles vper.SelectedIndexChanged
        ' `vter` is enabled for semester and annual periods (index 2 and up) and for quarterly
        ' with the listed codes. `vtes` is enabled only for semester.
        vter.Enabled = vper.SelectedIndex >= 2 Or (vper.SelectedIndex = 1 AndAlso Array.IndexOf({"100", "102", "103", "104", "105", "107"}, vobe.Text) >= 0)
        vtes.Enabled = vper.SelectedIndex = 2
    End Sub

    Private Sub VeModifica_Click(sender As Object, e As EventArgs) Handles VeModifica.Click
        DataGridView1.Enabled = False
        ' The category is set first because a change in `vtip` repopulates `vobe` before its text
        ' is assigned below.
        vtip.SelectedIndex = myClickVe.cat
        vnec.Checked = myClickVe.nec
        ' A category 0 code missing from `ams` is added so that it can still be displayed.
        If myClickVe.cat = 0 AndAlso ams.Contains(myClickVe.obe) = False Then
            vobe.Items.Add(myClickVe.obe)
        End If
        vobe.Text = myClickVe.obe
        ' A "*" in `nue` is cleared on the stored entry itself, before saving.
        If myClickVe.nue = "*" Then myClickVe.nue = ""
        vnue.Text = myClickVe.nue

        vter.SelectedIndex = 0
        ' Maps the stored period to the combo index (1→0, 3→1, 6→2, 12→3). The second semester
        ' month 6..12 maps to index `tes`−6, so `tes` 9 selects index 3.
        Select Case myClickVe.per
            Case 1
                vper.SelectedIndex = 0
                vter.SelectedIndex = 0
                vtes.SelectedIndex = 0
            Case 3
                vper.SelectedIndex = 1
                vter.SelectedIndex = myClickVe.ter
                vtes.SelectedIndex = 0
            Case 6
                vper.SelectedIndex = 2
                vter.SelectedIndex = myClickVe.ter
                vtes.SelectedIndex = Math.Max(0, myClickVe.tes - 6)
            Case 12
                vper.SelectedIndex = 3
                vter.SelectedIndex = myClickVe.ter
                vtes.SelectedIndex = 0
        End Select
        vstart.Text = myClickVe.luna_start
        vstop.Text = myClickVe.luna_stop
        btnModifVe.Text = "Modifică"
        Panel1.Visible = True
        btnAddVe.Enabled = False
    End Sub

    Private Sub VeSterge_Click(sender As Object, e As EventArgs) Handles VeSterge.Click
        ' Deletes the clicked entry from the list and redraws the grid.
        myCf.vector.Remove(myClickVe)
        loadvector()
    End Sub

    Private Sub btnModifVe_Click(sender As Object, e As EventArgs) Handles btnModifVe.Click
        ' `And` does not short-circuit, so both fields are always validated.
        If fld_TextChanged(vobe, EventArgs.Empty) And fld_TextChanged(vstart, EventArgs.Empty) Then
            Dim neve As New oVect
            neve.cat = vtip.SelectedIndex
            neve.nec = vnec.Checked
            neve.obe = vobe.Text
            neve.nue = vnue.Text
            neve.ter = 0
            ' This is the inverse of the mapping in `VeModifica_Click`. The quarterly term is kept
            ' only for the listed codes, and `tes` is stored as index+6.
            Select Case vper.SelectedIndex
                Case 0
                    neve.per = 1
                Case 1
                    neve.per = 3
                    If Array.IndexOf({"100", "102", "103", "104", "105", "107"}, neve.obe) >= 0 Then
                        neve.ter = vter.SelectedIndex
                    End If
                Case 2
                    neve.per = 6
                    neve.ter = vter.SelectedIndex
                    neve.tes = vtes.SelectedIndex + 6
                Case 3
                    neve.per = 12
                    neve.ter = vter.SelectedIndex
            End Select
            neve.luna_start = vstart.Text
            neve.luna_stop = vstop.Text

            ' The edited original is removed first so it cannot overlap itself. On conflict it is
            ' added back, at the end of the list.
            If Not IsNothing(myClickVe) Then myCf.vector.Remove(myClickVe)

            For Each ve In myCf.vector
                ' An empty start is treated as "0000.00" and an empty stop as "9999.12" in the
                ' overlap test.
                Dim myvstart = If(ve.luna_start = "", "0000.00", ve.luna_start)
                Dim myvstop = If(ve.luna_stop = "", "9999.12", ve.luna_stop)
                Dim vestart = If(neve.luna_start = "", "0000.00", neve.luna_start)
                Dim vestop = If(neve.luna_stop = "", "9999.12", neve.luna_stop)
                If neve.cat = ve.cat AndAlso neve.obe = ve.obe Then
                    ' Entries with the same category and code overlap if either end of the new
                    ' range falls inside the old one or the new range encloses it. For example, an
                    ' old range from January to June and a new one starting in April with no stop
                    ' conflict because the new start lies inside the old range.
                    If (vestart >= myvstart AndAlso vestart <= myvstop) Or (vestop >= myvstart AndAlso vestop <= myvstop) Or (vestart < myvstart AndAlso vestop > myvstop) Then
                        Dim myvper = ""
                        Dim myvter = "+1L"
                        Select Case ve.per
                            Case 1
                                myvper = "L"
                            Case 3
                                myvper = "T"
                            Case 6
                                myvper = "S"
                                ' For semester and annual entries the conflict message shows the
                                ' term, raised to at least 1.
                                myvter = luns(Math.Max(1, ve.ter))
                            Case 12
                                myvper = "A"
                                myvter = luns(Math.Max(1, ve.ter))
                        End Select
                        Form1.pr.probleme("Suprapunere interval cu" & Environment.NewLine & ve.obe & " | " & myvper & " | " & myvter & " | " & ve.luna_start & " - " & ve.luna_stop)
                        If Not IsNothing(myClickVe) Then myCf.vector.Add(myClickVe)
                        Exit Sub
                    End If
                End If
            Next

            ' `loadvector` redraws the grid after saving. In edit mode the panel closes and
            ' `myClickVe` is reset, while in add mode the panel stays open for another entry.
            myCf.vector.Add(neve)
            loadvector()

            If Not IsNothing(myClickVe) Then
                Panel1.Visible = False
                DataGridView1.Enabled = True
                btnAddVe.Enabled = True
                myClickVe = Nothing
            End If
        Else
            Form1.pr.probleme("Completați corect și complet formularul!")
        End If
    End Sub

    Private Sub btnRenuntaVe_Click(sender As Object, e As EventArgs) Handles btnRenuntaVe.Click
        ' Closes the panel without saving anything.
        Panel1.Visible = False
        DataGridView1.Enabled = True
        btnAddVe.Enabled = True
    End Sub

    Private Sub btnAddVe_Click(sender As Object, e As EventArgs) Handles btnAddVe.Click
        ' A `Nothing` value in `myClickVe` marks add mode for `btnModifVe_Click`.
        myClickVe = Nothing
        Panel1.Visible = True
        DataGridView1.Enabled = False
        btnAddVe.Enabled = False
        btnModifVe.Text = "Adaugă"
    End Sub

    Private Sub veval_CheckedChanged(sender As Object, e As EventArgs) Handles veval.CheckedChanged
        ' Redraws so the active-only filter takes effect.
        loadvector()
    End Sub

    Public Sub loadvars()
        ' Lists each key/value pair of `myCf.vars` and sorts them by key.
        DataGridView2.Rows.Clear()
        Dim count As Integer = 0
        For Each v In myCf.vars
            DataGridView2.Rows.Add()
            DataGridView2.Rows(count).Cells("varid").Value = v.Key
            DataGridView2.Rows(count).Cells("varval").Value = v.Value
            count += 1
        Next
        DataGridView2.Sort(DataGridView2.Columns("varid"), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

End Class
