' Handles clicks and menu commands for two grids on this form: DataGridView6, whose rows are
' documents of the MongoDB "ac" collection, and DataGridView3, whose rows are documents of "cf". A
' left click on a cell reads the id in column 0, loads that document into myClickAc or myClickCf,
' sets up the context menu items from that record's fields and shows the menu. The menu handlers
' then act on that stored record, so they rely on a cell click having set it first. A left click
' on a sortable header goes to tbsort_Change and then showtabel(False) redraws the grid. The bulk
' hide and show commands reuse myFiltersAc, mySortAc and pr.myLimit, so they touch the documents
' those values select.
Imports MongoDB.Bson
Imports MongoDB.Driver

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column 0 of the clicked row must hold a 24-hex-digit ObjectId string, or New ObjectId
    ''' throws. If no document matches, no menu is shown and myClickAc stays Nothing.
    ''' </summary>
    Private Sub DataGridView6_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView6.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView6.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                ' The Point stores the row index as X and the column index as Y, not screen
                ' coordinates.
                mycell = New System.Drawing.Point(hti.RowIndex, hti.ColumnIndex)
                Dim cl_oAc As IMongoCollection(Of oAc) = pr.db.GetCollection(Of oAc)("ac")
                myClickAc = cl_oAc.Find(Builders(Of oAc).Filter.Eq("_id", New ObjectId(DataGridView6.Rows(hti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                If Not IsNothing(myClickAc) Then
                    ' The button starts hidden and disabled, so a stare_tip outside 0, 1 and 2
                    ' leaves it off. For state 2 it is shown but only enabled when res equals the
                    ' current user.
                    AcPreia.Enabled = False
                    AcPreia.Visible = False
                    If myClickAc.stare_tip = 0 Then
                        AcPreia.Visible = True
                        AcPreia.Enabled = True
                        AcPreia.Text = "Preia"
                        AcPreia.Image = My.Resources.ok
                    End If
                    If myClickAc.stare_tip = 1 Then
                        AcPreia.Visible = True
                        AcPreia.Enabled = True
                        AcPreia.Text = "Finalizată"
                        AcPreia.Image = My.Resources.tick
                    End If
                    If myClickAc.stare_tip = 2 Then
                        AcPreia.Visible = True
                        If myClickAc.res = pr.myUsername Then
                            AcPreia.Enabled = True
                            AcPreia.Text = "Renunță"
                            AcPreia.Image = My.Resources.er
                        End If
                    End If
                    If myClickAc.hide Then
                        AcVizibilitate.Image = My.Resources.eye
                        AcVizibilitate.Text = "Arată în listă"
                    Else
                        AcVizibilitate.Image = My.Resources.eyebar
                        AcVizibilitate.Text = "Ascunde din listă"
                    End If
                    ' Delete is enabled when modpasiv is 0, or for any state other than 20. For
                    ' example, modpasiv 1 with stare_tip 20 disables it, while modpasiv 1 with
                    ' stare_tip 21 enables it.
                    AcSterge.Enabled = (pr.modpasiv = 0) Or (Not myClickAc.stare_tip = 20)
                    ' Both search items are reset on every click so they stay hidden unless the
                    ' clicked column qualifies. The colour is reset because the email-state case
                    ' paints it magenta.
                    AcCauta.Visible = False
                    AcCautaLu.Visible = False
                    AcCauta.ForeColor = DefaultForeColor
                    Dim val As String = DataGridView6.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value.ToString
                    ' Values of 80 or more characters, or values with a line break, get no search
                    ' items at all.
                    If val.Length < 80 AndAlso (val.IndexOf(Environment.NewLine) = -1) Then
                        Select Case DataGridView6.Columns(hti.ColumnIndex).Name
                            Case "acfirma", "accui", "accontract", "acactivitate", "acres", "acstare_text", "acfurnizor", "acusn"
                                ' Only the menu caption is shortened, to 10 characters plus an
                                ' ellipsis. For example, a 12-character value shows its first 10
                                ' characters followed by "…".
                                If val.Length > 10 Then
                                    val = val.Substring(0, 10) & "…"
                                End If
                                AcCauta.Text = "Caută " & val
                                AcCauta.Visible = True
                            Case "acdata_init", "acdata_final"
                                AcCauta.Text = "Caută " & val
                                AcCauta.Visible = True
                                If val.Length > 0 Then
                                    ' The code expects the year in characters 0–3 and a two-digit
                                    ' month in characters 5–6 of the date text. For a yyyy-MM-dd
                                    ' value, Substring(5, 2) is MM, which is passed to numeluni as
                                    ' an integer, and Substring(0, 4) is the year. A non-empty
                                    ' value shorter than 7 characters would throw here.
                                    AcCautaLu.Text = "Caută " & numeluni(CInt(val.Substring(5, 2))) & " " & val.Substring(0, 4)
                                    AcCautaLu.Visible = True
                                End If
                            ' The first suffix depends only on whether the cell shows "●". A
                            ' second suffix is added for email_ac_stare 1 or 2, and any other
                            ' value adds nothing.
                            Case "acemail_ac_stare"
                                AcCauta.ForeColor = Color.Magenta
                                AcCauta.Text = "Caută"
                                AcCauta.Visible = True
                                If val.Contains("●") Then
                                    AcCauta.Text &= " trimis email"
                                Else
                                    AcCauta.Text &= " fără email"
                                End If
                                If myClickAc.email_ac_stare = 1 Then
                                    AcCauta.Text &= " eroare"
                                End If
                                If myClickAc.email_ac_stare = 2 Then
                                    AcCauta.Text &= " fără eroare"
                                End If
                        End Select
                    End If
                    MenuAc.Show(DataGridView6, New Point(e.X, e.Y))
                End If
            End If
        End If
        ' Header clicks only act on columns with Programmatic sort mode. The column name goes to
        ' tbsort_Change with SortOrder.None, and the table is then reloaded.
        If e.Button = windows.Forms.MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.ColumnHeader Then
                If DataGridView6.Columns(hti.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
                    With DataGridView6.Columns(hti.ColumnIndex)
                        tbsort_Change(.Name, SortOrder.None)
                    End With
                    showtabel(False)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies each optional column's current Visible flag into its check item before the menu
    ''' opens, so the menu matches the grid. The default-order item is checked only when the saved
    ''' sort for "ac" is ac_id descending, which is the sort AcOrdonareImplicita_Click sets.
    ''' </summary>
    Private Sub AcAfisareColoane_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcAfisareColoane.Click
        v_accui.Checked = DataGridView6.Columns("accui").Visible
        v_accontract.Checked = DataGridView6.Columns("accontract").Visible
        v_acactivitate.Checked = DataGridView6.Columns("acactivitate").Visible
        v_acdata_init.Checked = DataGridView6.Columns("acdata_init").Visible
        v_acdata_final.Checked = DataGridView6.Columns("acdata_final").Visible
        v_acres.Checked = DataGridView6.Columns("acres").Visible
        v_acfurnizor.Checked = DataGridView6.Columns("acfurnizor").Visible
        v_acemail_ac_stare.Checked = DataGridView6.Columns("acemail_ac_stare").Visible
        v_acusn.Checked = DataGridView6.Columns("acusn").Visible

        AcOrdonareImplicita.Checked = myfsort.ContainsKey("ac") AndAlso (myfsort("ac").col = "ac_id") AndAlso (myfsort("ac").ord = SortOrder.Descending)
        AcMenuTbl.Show(AcInstrumente, New Point(0, 22), ToolStripDropDownDirection.BelowRight)

    End Sub

    ''' <summary>
    ''' One handler serves all nine check items and rewrites every listed column from every item,
    ''' not just from the sender. acfirma and acstare_text have no item, so they can't be hidden
    ''' from this menu.
    ''' </summary>
    Private Sub AcTbl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles v_accui.Click, v_acactivitate.Click, v_acdata_init.Click, v_acdata_final.Click, v_acres.Click, v_acfurnizor.Click, v_acusn.Click, v_acemail_ac_stare.Click, v_accontract.Click
        DataGridView6.Columns("accui").Visible = v_accui.Checked
        DataGridView6.Columns("accontract").Visible = v_accontract.Checked
        DataGridView6.Columns("acactivitate").Visible = v_acactivitate.Checked
        DataGridView6.Columns("acdata_init").Visible = v_acdata_init.Checked
        DataGridView6.Columns("acdata_final").Visible = v_acdata_final.Checked
        DataGridView6.Columns("acres").Visible = v_acres.Checked
        DataGridView6.Columns("acfurnizor").Visible = v_acfurnizor.Checked
        DataGridView6.Columns("acemail_ac_stare").Visible = v_acemail_ac_stare.Checked
        DataGridView6.Columns("acusn").Visible = v_acusn.Checked
    End Sub

    ''' <summary>
    ''' Passes each column name with a width and a flag. The flag is True for exactly five columns:
    ''' acfirma, acactivitate, acdata_init, acres and acstare_text.
    ''' </summary>
    Private Sub AcReseteazaColoane_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcReseteazaColoane.Click
        pr.tbl_col("acfirma", 120, True)
        pr.tbl_col("accui", 56, False)
        pr.tbl_col("accontract", 90, False)
        pr.tbl_col("acactivitate", 140, True)
        pr.tbl_col("acdata_init", 63, True)
        pr.tbl_col("acdata_final", 63, False)
        pr.tbl_col("acres", 70, True)
        pr.tbl_col("acstare_text", 165, True)
        pr.tbl_col("acfurnizor", 56, False)
        pr.tbl_col("acemail_ac_stare", 50, False)
        pr.tbl_col("acusn", 100, False)
        AcMenuTbl.Close()

    End Sub

    ''' <summary>
    ''' Sets ac_id descending, the sort that AcAfisareColoane_Click treats as the default. It then
    ''' clears the search box and calls its LostFocus handler directly so the emptied search is
    ''' handled straight away.
    ''' </summary>
    Private Sub AcOrdonareImplicita_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcOrdonareImplicita.Click
        tbsort_Change("ac_id", SortOrder.Descending)
        AcMenuTbl.Close()
        acfsearch.Text = ""
        fsearch_LostFocus(acfsearch, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The dialog receives the whole clicked activity. AcAdaugaSolicitari_Click passes only its
    ''' cui, and AcAdaugaSolicitare_Click passes nothing.
    ''' </summary>
    Private Sub AcDetalii_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcDetalii.Click
        Dim d23 As New Dialog23 With {.myAc = myClickAc}
        d23.ShowDialog()
    End Sub

    ''' <summary>
    ''' Moves the clicked activity between states: 0 goes to 2 and is assigned to the current user;
    ''' 1 goes to 20 or 21; 2 goes back to 0. Any other state leaves the fields as they are but
    ''' still writes the document back.
    ''' </summary>
    Private Sub AcPreia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcPreia.Click
        With myClickAc
            Select Case .stare_tip
                Case 0 'Nouă
                    .res = pr.myUsername
                    .stare_tip = 2
                    .stare_text = "Preluată"

                Case 1 'Procesată
                    ' Cancel returns before any field is changed or anything is written. Only Yes
                    ' or No sets notif.
                    Select Case MessageBox.Show("Trimite o notificare clientului?", "IxveBex", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        Case DialogResult.Cancel : Exit Sub
                        Case DialogResult.Yes : .notif = True
                        Case DialogResult.No : .notif = False
                    End Select
                    .prioritate = 3
                    .data_final = Date.Now
                    .time_start = Date.MinValue
                    .res = pr.myUsername
                    ' A positive cant × tarif means the work is billable. For example, cant 2 and
                    ' tarif 50 give 100, so the state becomes 21; a zero or negative product gives
                    ' 20.
                    If .cant * .tarif > 0 Then
                        .stare_tip = 21
                        .stare_text = "Finalizată, de facturat"
                    Else
                        .stare_tip = 20
                        .stare_text = "Finalizată"
                    End If
                    ' Resets the email link and email state, so the finished activity starts with
                    ' email_ac_stare 0.
                    .email_ac_id = pr.Object0
                    .email_ac_stare = 0

                Case 2 'În lucru
                    ' The activity's cui is used as the Int64 _id of a "cf" document. When no such
                    ' document exists, res is left empty.
                    Dim tmpcf As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", .cui)).FirstOrDefault
                    If Not IsNothing(tmpcf) Then
                        .res = tmpcf.res
                    Else
                        .res = ""
                    End If
                    myClickAc.stare_tip = 0 'înapoi la nou
                    myClickAc.stare_text = "Nouă" 'în litere
            End Select
        End With
        ' ReplaceOne writes the whole in-memory document. Any field another client changed since
        ' the click is overwritten with the values loaded at click time.
        pr.db.GetCollection(Of oAc)("ac").ReplaceOne(Builders(Of oAc).Filter.Eq("_id", myClickAc._id), myClickAc)
    End Sub

    Public Sub AcAdaugaSolicitari_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcAdaugaSolicitari.Click
        Dim d23 As New Dialog23 With {.cui = myClickAc.cui}
        d23.ShowDialog()
    End Sub

    Private Sub AcInstrumente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcInstrumente.Click
        AcMenuInstrumente.Show(AcInstrumente, New System.Drawing.Point(0, AcInstrumente.Height))
    End Sub

    Private Sub AcAdaugaSolicitare_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcAdaugaSolicitare.Click
        Dim d23 as new Dialog23
        d23.ShowDialog()
    End Sub

    Private Sub AcRaportActivitati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcRaportActivitati.Click
        Dim d13 As New Dialog13 With {.tip = "ACS"}
        d13.ShowDialog()
    End Sub

    ''' <summary>
    ''' The delete goes through pr.ac_sterge, and the grid is reloaded only after the user confirms.
    ''' </summary>
    Private Sub AcSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcSterge.Click
        If MessageBox.Show("Șterge definitiv activitatea?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            pr.ac_sterge(myClickAc)
            showtabel(False)
        End If
    End Sub

    Private Sub AcActualizeazaLista_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcActualizeaza.Click
        ' Sets stare_tip to 2 on the "up" document whose _id is "gf". This handler does not reload
        ' the grid itself.
        pr.db.GetCollection(Of oUp)("up").UpdateOne(Builders(Of oUp).Filter.Eq("_id", "gf"), Builders(Of oUp).Update.Set("stare_tip", 2))
    End Sub

    ''' <summary>
    ''' Dispatches on the control name through late binding, because sender is typed Object. The
    ''' "Lista" variants run the current query again (filters, sort, limit), collect the _id values
    ''' and update only those. The "Toate" variants ask first and then use an empty filter, which
    ''' updates every document. The grid is reloaded even when the user declines.
    ''' </summary>
    Private Sub AcAscundeLista_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcAscundeLista.Click, AcAscundeToate.Click, AcArataLista.Click, AcArataToate.Click
        Dim records As IMongoCollection(Of oAc) = pr.db.GetCollection(Of oAc)("ac")
        Select Case sender.Name
            Case "AcAscundeLista"
                Dim ass As New List(Of ObjectId)
                Dim myList = records.Find(myFiltersAc).Sort(mySortAc).Limit(pr.myLimit).ToList()
                For Each d In myList
                    ass.Add(d._id)
                Next
                ' With an empty id list, the In filter matches nothing, so no document changes.
                records.UpdateMany(Builders(Of oAc).Filter.In("_id", ass), Builders(Of oAc).Update.Set("hide", True))
            Case "AcAscundeToate"
                If MessageBox.Show("Ascunde toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    records.UpdateMany(Builders(Of oAc).Filter.Empty, Builders(Of oAc).Update.Set("hide", True))
                End If
            Case "AcArataLista"
                Dim ars As New List(Of ObjectId)
                Dim myList = records.Find(myFiltersAc).Sort(mySortAc).Limit(pr.myLimit).ToList()
                For Each d In myList
                    ars.Add(d._id)
                Next
                records.UpdateMany(Builders(Of oAc).Filter.In("_id", ars), Builders(Of oAc).Update.Set("hide", False))
            Case "AcArataToate"
                If MessageBox.Show("Arată toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    records.UpdateMany(Builders(Of oAc).Filter.Empty, Builders(Of oAc).Update.Set("hide", False))
                End If
        End Select
        showtabel(False)
    End Sub

    Private Sub AcVizibilitate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcVizibilitate.Click
        ' Toggles the flag in memory, then updates only the hide field, unlike AcPreia_Click,
        ' which replaces the whole document.
        myClickAc.hide = Not myClickAc.hide
        pr.db.GetCollection(Of oAc)("ac").UpdateOne(Builders(Of oAc).Filter.Eq("_id", myClickAc._id), Builders(Of oAc).Update.Set("hide", myClickAc.hide))
        showtabel(False)
    End Sub

    Private Sub AcTransmiteEmailSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AcTransmiteEmailSMS.Click
        ' Gathers the distinct cui values of the filtered activities, with no sort applied. For
        ' example, cui values 5, 7 and 5 give the list 5, 7, which is passed to Dialog14.
        Dim myList As List(Of oAc) = pr.db.GetCollection(Of oAc)("ac").Find(myFiltersAc).Limit(pr.myLimit).ToList
        Dim cuis As New List(Of Int64)
        For Each d In myList
            If cuis.Contains(d.cui) = False Then cuis.Add(d.cui)
        Next
        Dim d14 As New Dialog14 With {.cuis = cuis}
        d14.ShowDialog()
    End Sub

    Private Sub DataGridView3_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView3.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView3.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                mycell = New System.Drawing.Point(hti.RowIndex, hti.ColumnIndex)
                Dim cl_oCf As IMongoCollection(Of oCf) = pr.db.GetCollection(Of oCf)("cf")
                ' The firm id in column 0 is parsed as Int64, and a non-numeric value throws. If
                ' no firm matches, no menu is shown.
                myClickCf = cl_oCf.Find(Builders(Of oCf).Filter.Eq("_id", Int64.Parse(DataGridView3.Rows(hti.RowIndex).Cells(0).Value))).FirstOrDefault
                If Not IsNothing(myClickCf) Then
                    StergeFirma.Enabled = ActualizareDateFirme.Enabled
                    fiOPCP.DropDownItems.Clear()
                    Dim cf_trez As Boolean = False
                    Dim is_ibanok As Boolean = False
                    ' Adds one submenu item per IBAN that does not contain "TREZ". Each item is
                    ' named "IBAN_" plus the IBAN and is handled by opcp_Click.
                    For Each iban In myClickCf.iban
                        If Not iban.Contains("TREZ") Then
                            Dim myBtn As New ToolStripMenuItem(iban, My.Resources.fastforward, AddressOf opcp_Click, "IBAN_" & iban)
                            fiOPCP.DropDownItems.Add(myBtn)
                            is_ibanok = True
                        Else
                            cf_trez = True
                        End If
                    Next
                    ' The submenu is enabled only when the firm has at least one TREZ IBAN and at
                    ' least one other IBAN. A firm with only non-TREZ IBANs gets items but a
                    ' disabled submenu.
                    fiOPCP.Enabled = If(cf_trez, is_ibanok, False)
                    fiOP.Enabled = tabde.Enabled
                    Dim val As String = DataGridView3.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value.ToString
                    If val.Length < 80 AndAlso (val.IndexOf(Environment.NewLine) = -1) Then
                        ' The search item is shown only for these columns; clicks in any other
                        ' column hide it.
                        If Array.IndexOf(New String() {"fifirma", "fiali", "fi_id", "firegcom", "fiadresa", "ficert", "fiobs", "fires", "firep", "figrupa", "fitrez", "fiemail", "fitel", "ficaen", "fispv", "fiefa", "fietr", "fiepl", "fistp", "fiusn"}, DataGridView3.Columns(hti.ColumnIndex).Name) >= 0 Then
                            If val.Length > 10 Then val = val.Substring(0, 10) & "…"
                            FirmeCauta.Text = "Caută " & val
                            FirmeCauta.Visible = True
                        Else
                            FirmeCauta.Visible = False
                        End If
                    End If
                    MenuFirme.Show(DataGridView3, New Point(e.X, e.Y))
                End If
            End If
        End If
        ' Sorting happens only when mspt, a point kept by the form, is set and lies less than 2
        ' pixels from this click. A mspt of (0,0) equals Nothing for a Point, so it never sorts.
        ' For example, mspt (10,10) and a click at (11,11) give a distance of about 1.41 and sort,
        ' while (12,10) gives 2 and does not.
        If e.Button = windows.Forms.MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.ColumnHeader Then
                If DataGridView3.Columns(hti.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
                    If mspt = Nothing Then
                    Else
                        If Math.Sqrt(Math.Abs(mspt.X - e.X) ^ 2 + Math.Abs(mspt.Y - e.Y) ^ 2) < 2 Then
                            With DataGridView3.Columns(hti.ColumnIndex)
                                tbsort_Change(.Name, SortOrder.None)
                            End With
                            showtabel(False)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same syncing as AcAfisareColoane_Click, here for the firm grid's optional columns. The
    ''' default-order item is checked when the saved sort for "fi" is fifirma ascending.
    ''' </summary>
    Private Sub FiAfisareColoane_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FiAfisareColoane.Click
        v_fiali.Checked = DataGridView3.Columns("fiali").Visible
        v_fi_id.Checked = DataGridView3.Columns("fi_id").Visible
        v_firegcom.Checked = DataGridView3.Columns("firegcom").Visible
        v_ficert.Checked = DataGridView3.Columns("ficert").Visible
        v_fiadresa.Checked = DataGridView3.Columns("fiadresa").Visible
        v_fiobs.Checked = DataGridView3.Columns("fiobs").Visible
        v_fires.Checked = DataGridView3.Columns("fires").Visible
        v_fivector.Checked = DataGridView3.Columns("fivector").Visible
        v_fitrez.Checked = DataGridView3.Columns("fitrez").Visible
        v_fiemail.Checked = DataGridView3.Columns("fiemail").Visible
        v_fitel.Checked = DataGridView3.Columns("fitel").Visible
        v_firep.Checked = DataGridView3.Columns("firep").Visible
        v_figrupa.Checked = DataGridView3.Columns("figrupa").Visible
        v_ficaen.Checked = DataGridView3.Columns("ficaen").Visible
        v_fiprts.Checked = DataGridView3.Columns("fiprts").Visible
        v_fiemls.Checked = DataGridView3.Columns("fiemls").Visible
        v_fiab.Checked = DataGridView3.Columns("fiab").Visible
        v_fiac.Checked = DataGridView3.Columns("fiac").Visible

        v_fispv.Checked = DataGridView3.Columns("fispv").Visible
        v_fiefa.Checked = DataGridView3.Columns("fiefa").Visible
        v_fietr.Checked = DataGridView3.Columns("fietr").Visible
        v_fiepl.Checked = DataGridView3.Columns("fiepl").Visible
        v_fistp.Checked = DataGridView3.Columns("fistp").Visible

        v_fiusn.Checked = DataGridView3.Columns("fiusn").Visible

        FiOrdonareImplicita.Checked = myfsort.ContainsKey("fi") AndAlso (myfsort("fi").col = "fifirma") AndAlso (myfsort("fi").ord = SortOrder.Ascending)

        fiMenuTbl.Show(fibtninstrumente, New Point(0, 22), ToolStripDropDownDirection.BelowRight)
    End Sub

End Class
