' Builds payment documents for one company. On load it either lists the declarations from the "de"
' collection that have payments and belong to that company or to any active cf record sharing its
' firma value, or, when mySp is set, works from that single record alone. recalcul resets the
' opfvls instance, feeds it the checked rows and calls plcalcul to redraw the payment grid, total
' it and enable the export buttons. genereaza validates the form, has opfvls produce files into
' its fls list, saves the company record and stamps pl_data on the records used. The email and SMS
' buttons upload those files to GridFS on a BackgroundWorker and hand a delivery record to
' Dialog22. Before the form loads, callers must set mySp, or else myCf or myDe.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.IO
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class Dialog9
    ''' <summary>
    ''' Company the dialog works for: either preset by the caller or loaded during Load from
    ''' myDe.cui or mySp.cui.
    ''' </summary>
    Public myCf As proces.oCf = Nothing
    ''' <summary>
    ''' Declaration the dialog was opened from. When mySp is Nothing its row starts checked, and if
    ''' myCf is Nothing its cui is used to find the company.
    ''' </summary>
    Public myDe As proces.oDe = Nothing
    ''' <summary>
    ''' When set, the dialog works on this one record instead of the declaration list: the first
    ''' grid is hidden and recalcul passes the record to opfv.addsp.
    ''' </summary>
    Public mySp As proces.oSp = Nothing
    ''' <summary>
    ''' Listed declarations keyed by their ObjectId string, which is also stored in each row's id
    ''' cell so that recalcul can map checked rows back to records.
    ''' </summary>
    Public des As New Dictionary(Of String, proces.oDe)
    Public opfv As opfvls
    ''' <summary>
    ''' Set by btnemail_Click from the clicked button. When true, emails_bw sends to the phone
    ''' number without attachments and emails_ready opens Dialog22 in the SMS category.
    ''' </summary>
    Public is_sms As Boolean = False
    ''' <summary>
    ''' Payment-grid cell (row, column) the tooltip was last set for, so that moving inside one cell
    ''' does not reset the tooltip; (-1,-1) matches no cell.
    ''' </summary>
    Dim lastcell As New Drawing.Point(-1, -1)
    ''' <summary>
    ''' Mouse-down point on the export button. Nothing means no press is in progress; a point arms
    ''' drag detection in btngenPDF_MouseMove.
    ''' </summary>
    Dim mspt As Drawing.Point = Nothing

    ''' <summary>
    ''' Delivery records built by emails_bw and passed to Dialog22; the list is cleared at the start
    ''' of each background run.
    ''' </summary>
    Dim drs As New List(Of Dialog22.oDr)
    ''' <summary>
    ''' GridFS ids uploaded during the current send. They are deleted when the worker fails or
    ''' Dialog22 is cancelled, and the list is cleared after every completion.
    ''' </summary>
    Dim dls As New List(Of ObjectId)
    Dim bgw As BackgroundWorker

    Private Sub Dialog9_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' All four lists from Form1.pr must be non-empty; otherwise the form shows a message and
        ' closes before touching any other control.
        If Form1.pr.trez_cdb.Count = 0 Or Form1.pr.trez_id.Count = 0 Or Form1.pr.trez_obl.Count = 0 Or Form1.pr.swift_id.Count = 0 Then
            Form1.pr.probleme("Listele cu conturile de la Trezorerie nu au fost încă încărcate. Așteptați finalizarea actualizării!")
            Close()
            Return
        End If

        ' The "?" marker makes fsumo_CheckedChanged ignore the checkbox events raised while Load
        ' restores fsu, fest and ftpd. It is replaced by an empty string once the controls are
        ' filled.
        fsum.Text = "?"
        Dim coll = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
        If IsNothing(mySp) Then
            fdata.Value = Date.Now
            Dim i As Integer = 0

            ' With no preset company, the cf record whose _id equals the declaration's cui is
            ' used. If none is found, the form closes.
            If IsNothing(myCf) Then
                myCf = coll.Find(Builders(Of proces.oCf).Filter.Eq("_id", myDe.cui)).FirstOrDefault()
                If IsNothing(myCf) Then
                    Form1.pr.probleme("Firma nu este definită în tab-ul ""Firme""!")
                    Close()
                    Return
                End If
            End If

            ' The list holds the company id plus every active cf record with the same firma value;
            ' declarations from any of these ids are listed. An active company appears twice,
            ' which only repeats a Contains match.
            Dim cuis As New List(Of Long)
            cuis.Add(myCf._id)
            Dim vcfs As List(Of proces.oCf) = coll.Find(Builders(Of proces.oCf).Filter.And(
                                                    Builders(Of proces.oCf).Filter.Eq("firma", myCf.firma),
                                                    Builders(Of proces.oCf).Filter.Eq("activa", True))).ToList()
            For Each vcf In vcfs
                cuis.Add(vcf._id)
            Next

            fest.Visible = False
            DataGridView1.Rows.Clear()
            ' Reads the newest declarations matching Form1.myFiltersDe, capped at
            ' Form1.pr.myLimit, and keeps those that have at least one payment and a cui in the
            ' list. Each kept row is inserted at index i, the next free position, so rows keep
            ' descending _id order until the sort below.
            For Each j In Form1.pr.db.GetCollection(Of proces.oDe)("de").Find(Form1.myFiltersDe).Sort(Builders(Of proces.oDe).Sort.Descending("_id")).Limit(Form1.pr.myLimit).ToList()
                If j.plati.Count > 0 AndAlso cuis.Contains(j.cui) Then
                    des.Add(j._id.ToString(), j)
                    DataGridView1.Rows.Insert(i)

                    DataGridView1.Rows(i).Cells("id").Value = j._id.ToString()
                    ' Only the row of the declaration the dialog was opened from starts checked.
                    DataGridView1.Rows(i).Cells("sel").Value = Not IsNothing(myDe) AndAlso myDe._id = j._id
                    DataGridView1.Rows(i).Cells("luna").Value = j.luna

                    Dim tip As String = j.tip
                    ' fest is shown only when at least one listed declaration has tip D212. An R
                    ' suffix marks rect declarations.
                    If j.tip = "D212" Then fest.Visible = True
                    If j.rect Then tip &= "R"
                    DataGridView1.Rows(i).Cells("tip").Value = tip

                    ' recip_data is converted to Romanian time and shown as yyyy-MM-dd. A default
                    ' value leaves the cell empty, and under the descending text sort below such
                    ' rows end up last.
                    Dim recdata As String = ""
                    If j.recip_data <> Nothing Then
                        Dim rd As DateTime = DateExtensions.toRomanianTime(j.recip_data)
                        recdata = rd.ToString("yyyy-MM-dd")
                    End If
                    DataGridView1.Rows(i).Cells("data").Value = recdata

                    DataGridView1.Rows(i).Cells("pl").Value = Form1.pr.plsymbol_de(j)

                    DataGridView1.Rows(i).DefaultCellStyle.BackColor = Form1.tabelrowcolor(j.stare_tip, j.hide, False)
                    DataGridView1.Rows(i).DefaultCellStyle.ForeColor = Form1.tabelrowfore(j.hide)
                    i += 1
                End If
            Next
            ' The date cells hold yyyy-MM-dd strings, so a descending text sort puts the newest
            ' date first.
            DataGridView1.Sort(DataGridView1.Columns("data"), System.ComponentModel.ListSortDirection.Descending)
            selluna.Items.Clear()
            ' Fills the month picker newest first, from January of next year back to January 2018.
            ' A load in year Y yields 12·(Y−2018)+13 entries.
            Dim pastmonth As New Date(Today.Year + 1, 1, 1)
            Dim endmonth As New Date(2018, 1, 1)
            Do While pastmonth >= endmonth
                selluna.Items.Add(pastmonth.ToString("yyyy.MM"))
                pastmonth = pastmonth.AddMonths(-1)
            Loop
            selluna.Visible = True
            ' Preselects the current month, which is always in the list. selvector_CheckedChanged
            ' also handles this event but does nothing while selvector is unchecked.
            selluna.Text = Today.ToString("yyyy.MM")
            selvector.Visible = True
        Else
            ' Single-record mode hides the declaration grid and its header checkbox, then moves
            ' and widens the payment grid to take their place.
            DataGridView1.Visible = False
            DataGridView2.Location = New Point(8, 12)
            DataGridView2.Width = 476
            headcb.Visible = False

            myCf = coll.Find(Builders(Of proces.oCf).Filter.Eq("_id", mySp.cui)).FirstOrDefault()
            If IsNothing(myCf) Then
                Form1.pr.probleme("Firma nu este definită în tab-ul ""Firme""!")
                Close()
                Return
            End If
        End If

        ' From here on, company settings are read and changed through opfv.myCf, and genereaza
        ' writes that object back to the cf collection.
        opfv = New opfvls(Form1.pr, myCf)
        Text = "IxveBex - " & myCf.firma
        ' Restores the option checkboxes and document number from the company settings. fsum still
        ' reads "?", so the resulting change events do not recalculate.
        fsu.Checked = myCf.suopfv
        fest.Checked = myCf.estopfv
        ftpd.Checked = myCf.tpdopfv
        fnrdoc.Text = myCf.nropfv

        Form1.pr.trez_items(ftrez)
        Dim tname As String = ""
        ' The treasury label is the name without its "Municipiul " prefix, then a dash, then the
        ' code. genereaza and the bugets check later take the last three characters of this text
        ' as the code.
        If opfv.myCf.trez <> "" AndAlso Form1.pr.trez_id.ContainsKey(opfv.myCf.trez) Then
            tname = Form1.pr.trez_id(opfv.myCf.trez).nume.Replace("Municipiul ", "") & " - " & opfv.myCf.trez
        End If
        ftrez.Text = tname
        ' Adds every company IBAN to the list; SelectedIndex is set back to the first entry on
        ' each pass.
        For Each iban In opfv.myCf.iban
            fiban.Items.Add(iban)
            fiban.SelectedIndex = 0
        Next
        fsum.Text = ""

        ' Output formats. The key is stored in opfv.tipdoc and compared against the company's
        ' tipopfv; the value is what the combo displays.
        Dim vals As New Dictionary(Of String, String)
        vals.Add("FV", "Foaie de vărsământ")
        vals.Add("OP", "Ordin de plată")
        vals.Add("OPME", "Ordin de plată multiplu electronic")
        vals.Add("PDF", "Listă PDF")
        vals.Add("XLSX", "Listă XLSX")
        vals.Add("CSV", "Listă CSV")
        vals.Add("TEXT", "Text")

        With ftip
            .DataSource = New BindingSource(vals, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            ' Selects the company's saved format. When no entry matches, SelectedIndex can be -1,
            ' and Math.Max turns that into the first entry, FV.
            .SelectedValue = opfv.myCf.tipopfv
            .SelectedIndex = Math.Max(0, .SelectedIndex)
        End With

        ' Accounts for adding a payment by hand: an empty first entry, then each trez_cdb account
        ' whose key account:companyId is not already in opfv.plati. Entries read "description ·
        ' account", which btnaddrd_Click splits on " · ".
        bugets.Items.Clear()
        bugets.Items.Add("")
        For Each x In Form1.pr.trez_cdb
            If Not opfv.plati.ContainsKey(x.Key & ":" & myCf._id) Then
                bugets.Items.Add(x.Value & " · " & x.Key)
            End If
        Next
        bugets.SelectedIndex = 0

        ' First calculation, run only after every control holds its loaded value.
        recalcul()
    End Sub
    ''' <summary>
    ''' Rebuilds opfv from the form: resets it, copies the option checkboxes, re-adds each checked
    ''' declaration (or mySp) and redraws the payment grid. Manual edits to amounts and descriptions
    ''' are lost here, which is why plreset simply calls this method.
    ''' </summary>
    Private Sub recalcul()
        If IsNothing(opfv) Then Return

        opfv.reset()
        opfv.fsu = fsu.Checked
        ' fest writes straight into the company settings held by opfv, so genereaza saves it
        ' together with the company record.
        opfv.myCf.estopfv = fest.Checked
        opfv.fnn = fnn.Checked
        opfv.difri = fdifri.Checked

        ' Stays hidden until an edit or a hand-added payment changes the computed list.
        plreset.Visible = False
        DataGridView2.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke

        If IsNothing(mySp) Then
            Dim i As Integer = 0
            ' Counts the checked rows and adds each one's declaration to opfv by looking up its id
            ' cell in des.
            For ri As Integer = 0 To DataGridView1.Rows.Count - 1
                If CBool(DataGridView1.Rows(ri).Cells("sel").Value) Then
                    i += 1
                    opfv.add(des(DataGridView1.Rows(ri).Cells("id").Value))
                End If
            Next

            ' Header checkbox becomes checked when all rows are checked, unchecked when none are,
            ' and indeterminate otherwise. For example, 2 of 5 checked gives indeterminate.
            If DataGridView1.Rows.Count > 0 Then
                If i = DataGridView1.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
                If i = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
                If i > 0 AndAlso i < DataGridView1.Rows.Count Then
                    headcb.CheckState = CheckState.Indeterminate
                End If
            End If
        Else
            opfv.addsp(mySp)
        End If

        plcalcul()
        ' Clears the generated files so the next export rebuilds them for the new selection.
        opfv.fls.Clear()
    End Sub
    ''' <summary>
    ''' Walks opfv.plati in order, optionally refilling DataGridView2, and totals the amounts.
    ''' Passing redraw False keeps the existing rows and their edits and only recomputes the sum, as
    ''' after a cell edit.
    ''' </summary>
    Private Sub plcalcul(Optional redraw As Boolean = True)
        If redraw Then DataGridView2.Rows.Clear()

        ' Export buttons start disabled and are re-enabled only when at least one payment counts
        ' and no description ends in "!".
        btngenPDF.Enabled = False
        btnemail.Enabled = False
        btnsms.Enabled = False
        btncopytxt.Enabled = False
        Panel2.Visible = opfv.hasrec

        fsum.Text = ""
        Dim sum As Double = 0
        Dim sum_eur As Double = 0
        Dim i As Integer = 0
        Dim ni As Integer = 0
        ' Turns False when a description ends in "!", which paints that row tomato and keeps the
        ' export buttons off. It is evaluated only while redrawing.
        Dim otdr As Boolean = True
        For Each p In opfv.plati
            If (redraw) Then
                DataGridView2.Rows.Add()
                ' The ido cell holds the plati key; the edit handler and the tooltip rely on it.
                DataGridView2.Rows(i).Cells("ido").Value = p.Key
                DataGridView2.Rows(i).Cells("obiect").Value = p.Value.xpl
                ' Whole amounts show without decimals and others with two: 150 shows as "150",
                ' 150.5 as "150.50".
                DataGridView2.Rows(i).Cells("sum").Value = If(p.Value.val Mod 1 = 0, p.Value.val.ToString("F0"), p.Value.val.ToString("F2"))
                ' EUR rows are blue and negative rows dark red; when both apply, dark red wins
                ' because it is set second.
                If p.Value.mon = "EUR" Then DataGridView2.Rows(i).DefaultCellStyle.ForeColor = Color.SteelBlue
                If p.Value.val < 0 Then DataGridView2.Rows(i).DefaultCellStyle.ForeColor = Color.DarkRed

                If p.Value.xpl.EndsWith("!") Then
                    DataGridView2.Rows(i).DefaultCellStyle.BackColor = Color.Tomato
                    otdr = False
                End If
            End If
            ' i is the row index for every payment. ni counts the payments reported, skipping zero
            ' amounts only when opfv.fnn is set: amounts 100, 0 and 50 give ni = 3, or 2 with fnn.
            i += 1

            If p.Value.val <> 0 Or Not opfv.fnn Then
                ni += 1
            End If

            ' EUR amounts are totalled separately; every other currency goes into the lei sum.
            If p.Value.mon = "EUR" Then
                sum_eur += p.Value.val
            Else
                sum += p.Value.val
            End If
        Next
        ' Lei 1234.5 plus EUR 20 across 3 payments gives "1,234.50 Lei + 20.00 € ( 3 plăți )",
        ' with group and decimal separators taken from the current culture.
        fsum.Text = If(sum Mod 1 = 0, sum.ToString("N0"), sum.ToString("N2")) & " Lei"
        If sum_eur <> 0 Then fsum.Text &= " + " & sum_eur.ToString("N2") & " €"
        fsum.Text &= " ( " & ni & " plăți )"
        ' Any recalculation or amount edit invalidates previously generated files, so the next
        ' export or drag regenerates them.
        opfv.fls.Clear()
        If ni > 0 AndAlso otdr Then
            btngenPDF.Enabled = True
            btnemail.Enabled = True
            btnsms.Enabled = True
            btncopytxt.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' A left click on a column-1 cell toggles that row's sel value, unchecks vector selection
    ''' because the set no longer matches the vector, and recalculates.
    ''' </summary>
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim ht1 As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso ht1.Type = DataGridViewHitTestType.Cell Then
            If ht1.ColumnIndex = 1 Then
                DataGridView1.Rows(ht1.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(ht1.RowIndex).Cells("sel").Value
                selvector.Checked = False
                recalcul()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the default header painting: header text is drawn vertically centred and, for a
    ''' sorted column, a purple ▲ or ▼ is drawn at the right. Body cells keep the default painting.
    ''' </summary>
    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        Dim dgv As DataGridView = sender, flags As TextFormatFlags = TextFormatFlags.VerticalCenter
        If e.RowIndex = -1 AndAlso e.ColumnIndex > -1 Then
            e.PaintBackground(e.CellBounds, False)
            TextRenderer.DrawText(e.Graphics, String.Format("{0}", e.FormattedValue), e.CellStyle.Font, e.CellBounds, e.CellStyle.ForeColor, flags)
            If dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection <> SortOrder.None Then
                flags = TextFormatFlags.Right Or TextFormatFlags.VerticalCenter
                TextRenderer.DrawText(e.Graphics, If(dgv.Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending, "▲", "▼"), e.CellStyle.Font, e.CellBounds, Color.Purple, flags)
            End If
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Both grids drop any selection immediately, so rows show only their own background colours.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged, DataGridView2.SelectionChanged
        sender.ClearSelection()
    End Sub
    ''' <summary>
    ''' A header click flips between checked and unchecked (indeterminate becomes checked) and
    ''' copies the new state to every row's sel cell. recalcul then derives the header state again
    ''' from the rows.
    ''' </summary>
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If

        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(i).Cells("sel").Value = sender.Checked
        Next
        selvector.Checked = False
        recalcul()
    End Sub
    ''' <summary>
    ''' Over cells in column 1 and beyond, shows the row's payment key as a tooltip, with ":"
    ''' replaced by " - ". The tooltip is set again only when entering a different cell.
    ''' </summary>
    Private Sub DataGridView2_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView2.CellMouseMove
        If (e.RowIndex >= 0 AndAlso e.ColumnIndex >= 1) Then
            DataGridView2.Cursor = Cursors.IBeam
            Dim cell As New Drawing.Point(e.RowIndex, e.ColumnIndex)
            If (cell <> lastcell) Then
                Dim tip As String = DataGridView2.Rows(e.RowIndex).Cells(0).Value.ToString().Replace(":", " - ")
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(DataGridView2, tip)
            End If
            lastcell = cell
        Else
            Cursor = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Applies an edit to the opfv.plati entry found through the row's ido key; nothing happens
    ''' while fsum.Text is empty.
    ''' </summary>
    Private Sub DataGridView2_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellEndEdit
        If fsum.Text <> "" AndAlso e.RowIndex >= 0 Then
            Dim j = DataGridView2.Rows(e.RowIndex).Cells("ido").Value
            ' Amount column: commas become dots, every character other than digits, + - * / % and
            ' . is removed, and the remainder is evaluated by DataTable.Compute. "100+50" gives
            ' 150; "1.200,5" becomes "1.200.5", fails to evaluate and leaves the amount unchanged.
            If e.ColumnIndex = 2 Then
                Dim s = If(Information.IsNothing(DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), "0", DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString())
                Dim d As Double = 0
                If s Is Nothing Then s = 0
                s = New Regex("[^\d\+\-\*\/\%\.]").Replace(s.ToString().Replace(",", "."), "")
                If s.Length > 0 Then
                    Try
                        s = New DataTable().Compute(s, Nothing)
                    Catch ex As Exception
                        s = ""
                    End Try
                End If
                ' Only a parsed value that differs from the stored one is written. The cell then
                ' turns yellow, the row colour follows the sign, plreset appears, and the sum is
                ' recomputed without redrawing so that other edits stay visible.
                If Decimal.TryParse(s, d) AndAlso opfv.plati(j).val <> d Then
                    opfv.plati(j).val = d

                    DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.BackColor = Color.Yellow
                    If d < 0 Then
                        DataGridView2.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.DarkRed
                    Else
                        DataGridView2.Rows(e.RowIndex).DefaultCellStyle.ForeColor = DataGridView2.DefaultCellStyle.ForeColor
                    End If
                    plreset.Visible = True
                    plcalcul(False)
                End If
            ElseIf e.ColumnIndex = 1 Then
                ' Description column: an empty cell becomes "-". In str_dia's result, characters
                ' other than word characters, - ( ) . / and space are replaced by spaces. A single
                ' pass then turns each double space into one (four spaces become two), and the
                ' text is cut to 70 characters. The cleaned text is always written back to the
                ' cell.
                Dim ob As String = If(Information.IsNothing(DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), "-", DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString())
                ob = New Regex("[^\w\-\(\)\.\/ ]").Replace(Form1.pr.str_dia(ob), " ").Replace("  ", " ")
                If ob.Length > 70 Then ob = ob.Substring(0, 70)
                If opfv.plati(j).xpl <> ob Then
                    opfv.plati(j).xpl = ob
                    DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.BackColor = Color.Yellow
                    plreset.Visible = True
                End If
                DataGridView2.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ob
            End If
        End If
    End Sub
    ''' <summary>
    ''' Option checkboxes trigger a recalculation, except while fsum shows "?" during Load.
    ''' </summary>
    Private Sub fsumo_CheckedChanged(sender As Object, e As EventArgs) Handles fsu.CheckedChanged, fnn.CheckedChanged, fest.CheckedChanged, ffinal.CheckedChanged, fdifri.CheckedChanged
        If fsum.Text = "?" Then Return
        recalcul()
    End Sub
    ''' <summary>
    ''' On a format change, stores the key in opfv.tipdoc, sets the export icon and decides which
    ''' date, IBAN and two-copy options apply.
    ''' </summary>
    Private Sub ftip_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ftip.SelectedIndexChanged
        If IsNothing(ftip.SelectedItem) Then Return
        opfv.tipdoc = ftip.SelectedItem.Key
        Select Case opfv.tipdoc
            Case "FV", "OP", "OPME", "PDF"
                btngenPDF.Image = My.Resources.pdf
            Case "XLSX", "CSV"
                btngenPDF.Image = My.Resources.xls
            Case "TEXT"
                btngenPDF.Image = Nothing
        End Select
        ' OPME forces the date on and locks it. cudata stays checked after switching to another
        ' format.
        cudata.Checked = cudata.Checked Or opfv.tipdoc = "OPME"
        cudata.Enabled = opfv.tipdoc <> "OPME"
        fdata.Enabled = opfv.tipdoc <> "OPME"
        ' The IBAN choice applies only to OP, OPME and CSV. cb2pp defaults to checked for OP and
        ' unchecked for FV.
        fiban.Enabled = opfv.tipdoc = "OP" Or opfv.tipdoc = "OPME" Or opfv.tipdoc = "CSV"
        reloadibans.Visible = fiban.Enabled
        cb2pp.Visible = opfv.tipdoc = "FV" Or opfv.tipdoc = "OP"
        ftpd.Visible = cb2pp.Visible
        cb2pp.Checked = opfv.tipdoc = "OP"
        If Not IsNothing(opfv) Then opfv.fls.Clear()

        ' For OPME the date is fixed to today. If the chosen IBAN lacks "TREZ", the first listed
        ' one containing it is selected, because fld_TextChanged rejects a non-TREZ IBAN for OPME.
        If opfv.tipdoc = "OPME" Then
            fdata.Value = Today()
            If Not fiban.Text.Contains("TREZ") Then
                For Each i In fiban.Items
                    If i.ToString().Contains("TREZ") Then
                        fiban.SelectedItem = i
                        Exit For
                    End If
                Next
            End If
        ElseIf cb2pp.Visible Then
            ' For FV and OP, the earliest date is now, pushed to the next day after 16:59 and off
            ' a weekend to Monday. Friday at 18:00 becomes Saturday, then Monday. fdata is only
            ' moved forward, never back.
            Dim ndate As Date = Date.Now
            If ndate.Hour > 16 Then ndate = ndate.AddDays(1)
            If ndate.DayOfWeek = DayOfWeek.Saturday Then ndate = ndate.AddDays(2)
            If ndate.DayOfWeek = DayOfWeek.Sunday Then ndate = ndate.AddDays(1)
            If fdata.Value < ndate Then fdata.Value = ndate
        End If
    End Sub
    ''' <summary>
    ''' Validates one field chosen by control name and shows the warning picture named "v" plus that
    ''' name when the field is invalid. genereaza and btnaddrd_Click also call it directly to get
    ''' the result.
    ''' </summary>
    Private Function fld_TextChanged(sender As Object, e As EventArgs) Handles fnrdoc.TextChanged, ftrez.SelectedIndexChanged, fiban.TextChanged, bugets.TextChanged
        Dim ok As Boolean = True
        Dim s As String = sender.Name
        Dim t As String = sender.Text
        Select Case s
            Case "fnrdoc"
                ' The document number must be 1 to 9 digits.
                ok = New Regex("^\d{1,9}$").IsMatch(t)
            Case "ftrez"
                ok = t <> ""
            Case "fiban"
                ' Removing spaces sets Text, which raises this handler again with the clean value.
                If t.Contains(" ") Then
                    t = t.Replace(" ", "")
                    sender.Text = t
                End If

                ' The IBAN must pass verif_iban and, for OPME only, contain "TREZ".
                ok = Form1.pr.verif_iban(t) AndAlso (t.Contains("TREZ") Or opfv.tipdoc <> "OPME")
            Case "bugets"
                ' A list entry ("description · account", separator after the first character) is
                ' accepted as it is. Typed text has its spaces removed and must be a valid IBAN
                ' containing "TREZ" followed by the last three characters of the ftrez label.
                If t.IndexOf(" · ") <= 0 Then
                    If t.Contains(" ") Then
                        t = t.Replace(" ", "")
                        sender.Text = t
                    End If
                    ok = Form1.pr.verif_iban(t) AndAlso ftrez.Text.Length >= 3 AndAlso t.Contains("TREZ" & ftrez.Text.Substring(ftrez.Text.Length - 3, 3))
                End If
        End Select
        ' The warning picture is toggled only when exactly one control carries that name.
        Dim x() As Control = Controls.Find("v" & s, True)
        If x.Length = 1 Then
            Dim pb As PictureBox = x(0)
            pb.Visible = Not ok
        End If
        Return ok
    End Function
    Private Sub vfcif_MouseHover(sender As Object, e As EventArgs) Handles vfiban.MouseHover, vftrez.MouseHover, vfnrdoc.MouseHover, vbugets.MouseHover
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, sender.Tag)
    End Sub
    ''' <summary>
    ''' On leaving the field, spaces are trimmed and removed; setting Text reruns the validation
    ''' handler.
    ''' </summary>
    Private Sub fld_LostFocus(sender As Object, e As EventArgs) Handles fnrdoc.LostFocus, fiban.LostFocus
        Dim s As String = sender.Text
        Dim t As String = Trim(s).Replace(" ", "")
        If s <> t Then sender.Text = t
    End Sub

    ''' <summary>
    ''' With vector selection on, loads proces.obligsVector for the company and the chosen month. A
    ''' complete vector unchecks every row, checks the rows whose first cell matches one of its
    ''' declarations and recalculates. Declarations missing from the list are reported by tip and
    ''' luna, and vector selection is switched off. An incomplete vector lists each obligation as ok
    ''' or lipsă and switches vector selection off.
    ''' </summary>
    Private Sub selvector_CheckedChanged(sender As Object, e As EventArgs) Handles selvector.CheckedChanged, selluna.SelectedIndexChanged
        If selvector.Checked Then
            ' The selluna text yyyy.MM plus ".01" is parsed with the invariant culture, giving the
            ' first day of that month.
            Dim vectorobligs As New proces.obligsVector(Form1.pr.db, myCf, Date.ParseExact(selluna.Text & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture))
            If vectorobligs.vectorcomplet Then
                For ri As Integer = 0 To DataGridView1.Rows.Count - 1
                    DataGridView1.Rows(ri).Cells("sel").Value = False
                Next
                Dim errors As String = ""
                For Each de In vectorobligs.des
                    Dim xid As String = de._id.ToString()
                    Dim prez As Boolean = False

                    For dri As Integer = 0 To DataGridView1.Rows.Count - 1
                        If xid = DataGridView1.Rows(dri).Cells(0).Value.ToString() Then
                            DataGridView1.Rows(dri).Cells("sel").Value = True
                            prez = True
                            Exit For
                        End If
                    Next
                    If Not prez Then errors = errors & de.tip & " / " & de.luna & Environment.NewLine
                Next
                ' Recalculates before reporting, so the declarations that were found stay checked
                ' even when others are missing.
                recalcul()
                If errors <> "" Then
                    selvector.Checked = False
                    Form1.pr.probleme("Declarații necuprinse în listă:" & Environment.NewLine & errors)
                End If
            Else
                Dim errors As String = "Vector incomplet" & Environment.NewLine
                For Each v In vectorobligs.obls
                    errors = errors & v.Key & " - "
                    If v.Value Then
                        errors = errors & "ok"
                    Else
                        errors = errors & "lipsă"
                    End If
                    errors = errors & Environment.NewLine
                Next
                selvector.Checked = False
                Form1.pr.probleme(errors)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The first click shows the account box. A second click adds the chosen or typed account as a
    ''' zero-amount payment when it validates, or hides the box when it is empty. The icon is a tick
    ''' while the box is visible and an asterisk otherwise.
    ''' </summary>
    Private Sub btnaddrd_Click(sender As Object, e As EventArgs) Handles btnaddrd.Click
        If Not bugets.Visible Then
            bugets.Visible = True
        Else
            If fld_TextChanged(bugets, EventArgs.Empty) Then
                ' The last " · " part is the account: after the description for a list entry, or
                ' the whole text for a typed IBAN.
                Dim vals() As String = bugets.Text.Split(New String() {" · "}, StringSplitOptions.None)

                Dim xpl As String = "Plata taxa"
                Dim bcc As String = vals(vals.Length - 1)
                ' The key account:companyId follows the same pattern Load uses to leave existing
                ' payments out of the bugets list.
                Dim pid As String = bcc & ":" & myCf._id

                If Not opfv.plati.ContainsKey(pid) Then
                    ' The description is the trez_cdb text for a known account, otherwise "Plata
                    ' taxa". An existing key adds nothing.
                    If Form1.pr.trez_cdb.ContainsKey(bcc) Then xpl = Form1.pr.trez_cdb(bcc)
                    opfv.plati.Add(pid, New opfvls.oPl() With {.obiect = xpl, .xpl = xpl})
                    ' The new row is appended with a zero amount on a light yellow background;
                    ' fsum changes only once its amount is edited.
                    Dim ri As Integer = DataGridView2.Rows.Count
                    DataGridView2.Rows.Add()
                    DataGridView2.Rows(ri).Cells("ido").Value = pid
                    DataGridView2.Rows(ri).Cells("obiect").Value = xpl
                    DataGridView2.Rows(ri).Cells("sum").Value = 0
                    DataGridView2.Rows(ri).DefaultCellStyle.BackColor = Color.LightYellow
                End If

                bugets.Visible = False
                plreset.Visible = True
            ElseIf bugets.Text = "" Then
                bugets.Visible = False
            End If
        End If
        btnaddrd.Image = If(bugets.Visible, My.Resources.tick, My.Resources.asterisk)
    End Sub
    ''' <summary>
    ''' Discards every manual edit and hand-added payment by rebuilding from the selection.
    ''' </summary>
    Private Sub plreset_Click(sender As Object, e As EventArgs) Handles plreset.Click
        recalcul()
    End Sub
    Private Sub reloadibans_Click(sender As Object, e As EventArgs) Handles reloadibans.Click
        ' Adds IBANs from getIBANs that are not already listed, selecting the first entry after
        ' each addition.
        For Each i In Form1.pr.getIBANs(myCf._id)
            If Not fiban.Items.Contains(i) Then
                fiban.Items.Add(i)
                fiban.SelectedIndex = 0
            End If
        Next
    End Sub
    Private Sub reloadibans_MouseHover(sender As Object, e As EventArgs) Handles reloadibans.MouseHover
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.SetToolTip(reloadibans, "Preia IBAN-uri din D300 și extrase cont TREZ")
    End Sub
    Private Sub bugets_MouseHover(sender As Object, e As EventArgs) Handles bugets.MouseHover
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.SetToolTip(bugets, "Introduceți direct contul IBAN sau alegeți un element din listă")
    End Sub
    Private Sub cudata_CheckedChanged(sender As Object, e As EventArgs) Handles cudata.CheckedChanged
        fdata.Visible = cudata.Checked
    End Sub

    Private Sub btngenPDF_MouseDown(sender As Object, e As MouseEventArgs) Handles btngenPDF.MouseDown
        mspt = New Drawing.Point(e.X, e.Y)
    End Sub
    Private Sub btngenPDF_MouseUp(sender As Object, e As MouseEventArgs) Handles btngenPDF.MouseUp
        mspt = Nothing
    End Sub
    Private Sub btngenPDF_MouseHover(sender As Object, e As EventArgs) Handles btngenPDF.MouseHover
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, "Export document de plată cu Drag&Drop: click și trageți în afara ferestrei BelriLix.")
    End Sub
    ''' <summary>
    ''' A drag starts once the pointer is more than 10 pixels from the press point: moving from
    ''' (0,0) to (6,8) is exactly 10 and does not start one, while (6,9) does. Files are generated
    ''' once, with btnemail as sender so none are opened, and offered as a copy file-drop list.
    ''' </summary>
    Private Sub btngenPDF_MouseMove(sender As Object, e As MouseEventArgs) Handles btngenPDF.MouseMove
        If mspt <> Nothing AndAlso btngenPDF.Enabled Then
            Dim dist As Double = Math.Sqrt(Math.Pow(Math.Abs(mspt.X - e.X), 2) + Math.Pow(Math.Abs(mspt.Y - e.Y), 2))
            If dist > 10 Then
                Dim fls As New Specialized.StringCollection
                Me.Cursor = Cursors.WaitCursor
                If opfv.fls.Count = 0 Then genereaza(btnemail, EventArgs.Empty)
                If opfv.fls.Count > 0 Then
                    For Each us In opfv.fls
                        fls.Add(us)
                    Next
                    Dim odo As New DataObject()
                    odo.SetFileDropList(fls)
                    Me.Cursor = Cursors.Default
                    DataGridView1.DoDragDrop(odo, DragDropEffects.Copy)
                    Me.Cursor = Cursors.Default
                    ' Clearing the press point keeps further moves from starting a second drag.
                    mspt = Nothing
                Else
                    Me.Cursor = Cursors.Default
                    mspt = Nothing
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' On a valid form, fills opfv, generates files, saves the company record and stamps pl_data
    ''' with the current time on each declaration in opfv.decl, or on mySp.
    ''' </summary>
    Private Sub genereaza(sender As Object, e As EventArgs) Handles btngenPDF.Click
        opfv.opfv2pp = If(cb2pp.Checked, 2, 1)
        opfv.opfvtpd = ftpd.Checked

        ' Plain And evaluates all three checks, so every field's warning picture is updated at
        ' once; the IBAN is checked only when its box is enabled.
        If fld_TextChanged(ftrez, EventArgs.Empty) And fld_TextChanged(fnrdoc, EventArgs.Empty) And (Not fiban.Enabled OrElse fld_TextChanged(fiban, EventArgs.Empty)) Then
            Integer.TryParse(fnrdoc.Text, opfv.nrdoc)
            ' With no date chosen, dataazi is left as Nothing.
            opfv.dataazi = If(cudata.Checked, fdata.Value, Nothing)
            opfv.fnn = fnn.Checked
            opfv.setiban(fiban.Text)
            ' The treasury code is the last three characters of the ftrez label built in Load.
            opfv.myCf.trez = ftrez.Text.Substring(ftrez.Text.Length - 3, 3)

            opfv.genereaza()

            Form1.pr.db.GetCollection(Of proces.oCf)("cf").ReplaceOne(
                    Builders(Of proces.oCf).Filter.Eq("_id", myCf._id),
                    opfv.myCf)

            Dim d As Date = Date.Now

            If IsNothing(mySp) Then
                Dim dids As New List(Of ObjectId)
                For Each de In opfv.decl
                    dids.Add(de._id)
                Next
                Form1.pr.db.GetCollection(Of proces.oDe)("de").UpdateMany(Builders(Of proces.oDe).Filter.In("_id", dids), Builders(Of proces.oDe).Update.Set("pl_data", d))
            Else
                Form1.pr.db.GetCollection(Of proces.oSp)("sp").UpdateOne(Builders(Of proces.oSp).Filter.Eq("_id", mySp._id), Builders(Of proces.oSp).Update.Set("pl_data", d))
            End If

            ' Only a real button click opens the results. CSV selects the first file in Explorer,
            ' or reports the bank as unsupported when no file was produced; other formats open
            ' each file in its default application. Calls that pass btnemail as sender (drag, copy
            ' and send) skip this step.
            If sender.name <> "btnemail" Then
                If opfv.tipdoc = "CSV" Then
                    If opfv.fls.Count > 0 Then
                        System.Diagnostics.Process.Start("explorer.exe", "/select," & opfv.fls(0))
                    Else
                        Form1.pr.probleme("Formatul CSV nu este implementat pentru " & opfv.ba.banca)
                    End If
                Else
                    For Each f In opfv.fls
                        System.Diagnostics.Process.Start(f)
                    Next
                End If
            End If
        Else
            Form1.pr.probleme("Completați corect și complet formularul!")
        End If
    End Sub
    Private Sub btncopytxt_Click(sender As Object, e As EventArgs) Handles btncopytxt.Click
        ' Generates the files first so that opfv.vars is filled for the substitution below.
        genereaza(btnemail, EventArgs.Empty)

        Dim txt As String = ""
        Dim selected As Boolean = False
        ' Takes the subject of the first "SMS plăți" template marked imp, or of the last matching
        ' one when none is marked. Its variables are replaced from opfv.vars before it is copied
        ' to the clipboard.
        For Each ht In Form1.pr.mySet.htmsg
            If ht.Value.cat = "SMS plăți" AndAlso Not selected Then
                txt = ht.Value.subject
                selected = ht.Value.imp
            End If
        Next
        Dim vars2vals As New Dialog22.vars2vals(Form1.pr, myCf)
        vars2vals.addvars(opfv.vars)
        txt = vars2vals.replace(txt, False)

        Try
            Clipboard.SetText(txt)
        Catch ex As Exception
            Form1.pr.probleme(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Records whether this is an SMS, generates the files, disables both send buttons and starts a
    ''' worker with Form1.pr as its argument. emails_bw runs on the worker thread; the progress and
    ''' completion handlers run on the UI thread.
    ''' </summary>
    Private Sub btnemail_Click(sender As Object, e As EventArgs) Handles btnemail.Click, btnsms.Click
        is_sms = sender.Name = "btnsms"

        genereaza(btnemail, EventArgs.Empty)
        btnemail.Enabled = False
        btnsms.Enabled = False
        pgr.Visible = True
        bgw = New System.ComponentModel.BackgroundWorker()
        AddHandler bgw.DoWork, AddressOf emails_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf emails_ready
        AddHandler bgw.ProgressChanged, AddressOf emails_ProgressChanged
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    Sub emails_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
    End Sub
    ''' <summary>
    ''' On error, shows the message and deletes the uploaded GridFS files. Otherwise Dialog22 opens
    ''' with drs, and cancelling it deletes the uploads. In every case dls is cleared and both
    ''' buttons are re-enabled.
    ''' </summary>
    Private Sub emails_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        pgr.Style = ProgressBarStyle.Marquee
        If Not IsNothing(e.Error) Then
            Form1.pr.probleme(e.Error.Message)
            Dim myGridFs = New GridFSBucket(Form1.pr.db)
            For Each i As ObjectId In dls
                myGridFs.DeleteAsync(i)
            Next
        ElseIf Not e.Cancelled Then
            Dim dial As New Dialog22 With {.cat = "Email plăți", .drs = drs}
            If is_sms Then
                dial.cat = "SMS plăți"
            Else
                ' The category becomes "Email somații" only when opfv.spvl is non-empty and every
                ' entry has tip SOMATII: 3 of 3 gives somații, while 2 of 3, or an empty list,
                ' keeps "Email plăți".
                Dim opfca As Integer = 0
                For Each sp In opfv.spvl
                    If sp.tip = "SOMATII" Then opfca += 1
                Next
                If opfca > 0 AndAlso opfv.spvl.Count = opfca Then dial.cat = "Email somații"
            End If
            If dial.ShowDialog() = DialogResult.Cancel Then
                Dim myGridFs = New GridFSBucket(Form1.pr.db)
                For Each i As ObjectId In dls
                    myGridFs.DeleteAsync(i)
                Next
            End If
        End If
        dls.Clear()
        pgr.Style = ProgressBarStyle.Continuous
        btnemail.Enabled = True
        btnsms.Enabled = True
        pgr.Visible = False
    End Sub
    ''' <summary>
    ''' Builds one delivery record for the company. Email goes to the emailfi "PLATA" address when
    ''' present, otherwise to email; SMS goes to tel. Its ids are the declarations in opfv.decl, or
    ''' mySp.
    ''' </summary>
    Private Sub emails_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        drs.Clear()
        Dim d212dest As String = "PLATA"
        Dim dest As String = If(myCf.emailfi.ContainsKey(d212dest), myCf.emailfi(d212dest), myCf.email)
        If is_sms Then dest = myCf.tel
        Dim dr As New Dialog22.oDr() With {.cf = myCf, .dest = dest}
        If Not is_sms Then
            Dim myGridFs = New GridFSBucket(pr.db)
            ' For email, each generated file is uploaded to GridFS as a new id plus "_plati" and
            ' the original extension, attached under its original file name and remembered in dls
            ' for cleanup.
            For Each f In opfv.fls
                Using fStream1 = New FileStream(f, FileMode.Open, FileAccess.Read)
                    Dim fid = myGridFs.UploadFromStream(ObjectId.GenerateNewId.ToString() & "_plati" & Path.GetExtension(f), fStream1)
                    fStream1.Close()
                    dr.ats.Add(New proces.oAtt() With {._id = fid, .file = Path.GetFileName(f)})
                    dls.Add(fid)
                End Using
            Next
        End If
        dr.vars = opfv.vars
        If IsNothing(mySp) Then
            For Each myDe In opfv.decl
                dr.ids.Add(myDe._id)
            Next
        Else
            dr.ids.Add(mySp._id)
        End If

        drs.Add(dr)
        bgw.ReportProgress(100)
    End Sub
End Class
