' Handles the company dialog's subscription and action editing, and its initial load. Two preview
' handlers compute a next due date from a period, a last handled month in "yyyy.MM" form, start
' and stop months and a day of month, and write it to burm or curm. The date shows green when it
' lies in the future, orange when it has already passed (shown as today), and as red "Oprit" when
' stopped. Actions are edited through the shared myClickAb and myClickAc fields: a grid click sets
' them, the menu handlers fill Panel5 from them, and btnSavAc removes the old action and adds the
' rebuilt one before loadabos redraws. loadfirma reads every company from the "cf" collection to
' fill the combo suggestion lists, then copies myCf into the controls and reloads the grids.
Imports System.Globalization
Imports MongoDB.Driver
Imports ixvebex.proces

Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recomputes the subscription's next due date whenever any of its inputs changes. Months are
    ''' parsed as the first of that month. An empty last month or start falls back to 2011.01 and an
    ''' empty stop to 2099.01, so a blank stop never stops the preview.
    ''' </summary>
    Private Sub bzi_ValueChanged(sender As Object, e As EventArgs) Handles bstop.SelectedIndexChanged, bstart.SelectedIndexChanged, bavans.CheckedChanged, bzi.ValueChanged, bult_luna.SelectedIndexChanged, bper.SelectedIndexChanged
        Dim prev As Date = New Date(Date.Today.Year, Date.Today.Month, 1)
        Dim adv As Boolean = bavans.Checked
        Dim exDay As Integer = Integer.Parse(bzi.Value)
        Dim freq As Integer = 0
        ' Maps the period list to a month step; with no selection freq stays 0 and the preview
        ' shows "Oprit".
        Select Case bper.SelectedIndex
            Case 0 : freq = 1
            Case 1 : freq = 2
            Case 2 : freq = 3
            Case 3 : freq = 4
            Case 4 : freq = 6
            Case 5 : freq = 12
        End Select
        Dim luna_ult As Date = If(bult_luna.Text = "", New Date(2011, 1, 1), Date.ParseExact(bult_luna.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
        Dim luna_activ As Date = If(bstart.Text = "", New Date(2011, 1, 1), Date.ParseExact(bstart.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
        Dim luna_inactiv As Date = If(bstop.Text = "", New Date(2099, 1, 1), Date.ParseExact(bstop.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))

        ' A start later than the last handled month moves the last month to the month before
        ' start, so the first due month can be the start month itself.
        If luna_activ > luna_ult Then luna_ult = luna_activ.AddMonths(-1)

        If freq > 0 AndAlso luna_ult < luna_inactiv Then
            burm.ForeColor = Color.DarkGreen
            ' Mod binds tighter than the minus, so this steps back to the last month divisible by
            ' freq. Example: last 2024.05 with freq 3 gives -2, i.e. 2024.03 when billed in
            ' advance; otherwise freq + 1 is added, giving 2024.07. For 2024.06 the remainder is
            ' 0, so advance gives 2024.06 and non-advance 2024.10.
            Dim difer As Integer = (0 - luna_ult.Month Mod freq) 'diferenta de luni 
            If Not adv Then                                             'pentru apl. care nu e in avans
                difer += freq + 1
            End If
            Dim exMonth As Date = luna_ult.AddMonths(difer)             'luna viitoare
            Dim nrd As Integer = Date.DaysInMonth(exMonth.Year, exMonth.Month)  'alegem ziua mai mica dintre nr scr. si cate sunt in luna
            If exDay > nrd Then
                exDay = nrd
            End If
            ' luna_ult is always the first of a month here, so adding exDay - 1 days lands on the
            ' chosen day; for example, day 31 in 2024.02 is first clamped to 29.
            exMonth = exMonth.AddDays(exDay - 1)
            ' A due date that is today or already past is shown as today in orange rather than as
            ' a past date.
            If exMonth <= Date.Today Then
                burm.ForeColor = Color.Orange
                exMonth = Date.Today
            End If
            burm.Text = "Urmează în " & exMonth.ToString("dd.MM.yyyy")
        Else
            burm.Text = "Oprit"
            burm.ForeColor = Color.DarkRed
        End If
    End Sub

    ''' <summary>
    ''' Only a left click on a data cell does anything. Column 1 holds the subscription key looked
    ''' up in myCf.abos, and column 0 the value used to look up the action in that subscription's
    ''' acts. Both fields stay set for AcModifica, AcSterge and btnSavAc.
    ''' </summary>
    Private Sub DataGridView5_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView5.MouseClick
        Dim hti As DataGridView.HitTestInfo = sender.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                myClickAb = New KeyValuePair(Of String, oAbo)(
                    sender.Rows(hti.RowIndex).Cells(1).Value,
                    myCf.abos(sender.Rows(hti.RowIndex).Cells(1).Value)
                )
                myClickAc = myClickAb.Value.acts(sender.Rows(hti.RowIndex).Cells(0).Value)
                MenuAc.Show(sender, New Point(e.X, e.Y))
                hlabos(True)
            End If
        End If
    End Sub

#Region "abonamente si actiuni"

    ''' <summary>
    ''' Clearing myClickAc marks the panel as adding, so btnSavAc removes nothing before it adds the
    ''' new action.
    ''' </summary>
    Private Sub btnAddAc_Click(sender As Object, e As EventArgs) Handles btnAddAc.Click
        myClickAc = Nothing
        Panel5.Visible = True
        btnSavAc.Text = "Adaugă"
        abcable(False)
    End Sub

    Private Sub AcModifica_Click(sender As Object, e As EventArgs) Handles AcModifica.Click
        ' ccontract shows "name · key"; btnSavAc and czi_ValueChanged split on " · " and take the
        ' second part as the subscription key, so this format must be kept.
        ccontract.Text = myClickAb.Value.nume & " · " & myClickAb.Key
        cnume.Text = myClickAc.nume
        cval.Value = myClickAc.val
        cmon.Text = myClickAc.mon
        cum.Text = myClickAc.um
        ' Inverse of the mapping in btnSavAc: per -1 is the one-time entry at index 1, while 0
        ' sits at index 0; a per value not listed leaves cper on its previous selection.
        Select Case myClickAc.per
            Case 0 : cper.SelectedIndex = 0
            Case -1 : cper.SelectedIndex = 1
            Case 1 : cper.SelectedIndex = 2
            Case 3 : cper.SelectedIndex = 3
            Case 6 : cper.SelectedIndex = 4
            Case 12 : cper.SelectedIndex = 5
        End Select
        cdata.Value = myClickAc.data.toRomanianTime
        czi.Value = myClickAc.zi
        csarcl.Checked = myClickAc.sarcl
        cnotif.Checked = myClickAc.notif
        cult_luna.Text = myClickAc.ult_luna
        Panel5.Visible = True
        btnSavAc.Text = "Modifică"
        abcable(False)
    End Sub

    Private Sub AcSterge_Click(sender As Object, e As EventArgs) Handles AcSterge.Click
        ' Removes the chosen action from the subscription it was clicked in, then loadabos redraws
        ' the grid from myCf.
        myCf.abos(myClickAb.Key).acts.Remove(myClickAc)
        loadabos()
    End Sub

    Private Sub btnSavAc_Click(sender As Object, e As EventArgs) Handles btnSavAc.Click
        ' fld_TextChanged is called directly as the check on the action name; its result,
        ' converted to Boolean, decides between saving and showing the error message.
        If CBool(fld_TextChanged(cnume, EventArgs.Empty)) Then
            Dim ac As New oAct With {
                .nume = cnume.Text,
                .val = cval.Value,
                .mon = cmon.Text,
                .um = cum.Text,
                .zi = CInt(czi.Value)
            }
            With ac
                ' Only the date part of the picker is kept, dropping any time of day.
                .data = New Date(cdata.Value.Year, cdata.Value.Month, cdata.Value.Day)
                .sarcl = csarcl.Checked
                .notif = cnotif.Checked
                .ult_luna = cult_luna.Text
                Select Case cper.SelectedIndex
                    Case 0 : .per = 0
                    ' A one-time action keeps no last handled month, whatever cult_luna showed.
                    Case 1 : .per = -1 : .ult_luna = ""
                    Case 2 : .per = 1
                    Case 3 : .per = 3
                    Case 4 : .per = 6
                    Case 5 : .per = 12
                End Select
            End With
            'sterge actiunea daca era deja modif
            If Not IsNothing(myClickAc) Then myCf.abos(myClickAb.Key).acts.Remove(myClickAc)
            'adauga actiunea noua
            Dim nums As String() = ccontract.Text.Split(New String() {" · "}, StringSplitOptions.None)
            ' The old action was removed from the subscription it was clicked in, while the new
            ' one goes to the subscription now named in ccontract, so an edit can move an action
            ' to another subscription. ccontract.Text must contain " · " before the key, or
            ' nums(1) is out of range.
            myCf.abos(nums(1)).acts.Add(ac)
            ' The panel closes and abcable(True) runs only after a valid save; a failed check
            ' leaves the panel open.
            Panel5.Visible = False
            loadabos()
            abcable(True)
        Else
            Form1.pr.probleme("Completați corect formularul!")
        End If
    End Sub

    ''' <summary>
    ''' Closes the panel without touching myCf, so the action list keeps its previous state.
    ''' </summary>
    Private Sub btnRenuntaAc_Click(sender As Object, e As EventArgs) Handles btnRenuntaAc.Click
        Panel5.Visible = False
        abcable(True)
    End Sub

    ''' <summary>
    ''' Index 0 is step 0, index 1 the one-time action, and indexes 2 to 5 steps of 1, 3, 6 and 12
    ''' months. The day applies only to repeating steps, the last month to all but index 0, and the
    ''' date picker only to the one-time action. czi_ValueChanged handles the same event to refresh
    ''' the preview.
    ''' </summary>
    Private Sub cper_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cper.SelectedIndexChanged
        czi.Enabled = (cper.SelectedIndex > 1)                  'permite setarea zilei pt per > trimestru 
        cult_luna.Enabled = (cper.SelectedIndex > 0)            'permite sterg. ult. lunii pt toate dif. fata de initial
        cdata.Enabled = (cper.SelectedIndex = 1)                'permite setarea datii pt cel initial
    End Sub

    ''' <summary>
    ''' Previews the action's next date in curm, using the subscription's stored start and stop
    ''' months. Nothing changes while ccontract lacks a "name · key" text. Unlike bzi_ValueChanged,
    ''' a later start replaces the last month directly, and the result is always a period after it.
    ''' </summary>
    Private Sub czi_ValueChanged(sender As Object, e As EventArgs) Handles czi.ValueChanged, ccontract.SelectedIndexChanged, cper.SelectedIndexChanged, cult_luna.SelectedIndexChanged, cdata.ValueChanged
        Dim actNums As String() = ccontract.Text.Split(New String() {" · "}, StringSplitOptions.None)
        If actNums.Length = 2 Then
            ' This reads the contract now chosen in ccontract into a local copy, so the shared
            ' myClickAb stays on the contract that btnSavAc uses to remove the edited action.
            Dim myClickAb As New KeyValuePair(Of String, oAbo)(actNums(1), myCf.abos(actNums(1)))
            Dim exDay As Integer = Integer.Parse(czi.Value)
            Dim freq As Integer = 0
            Select Case cper.SelectedIndex
                Case 0 : freq = 0
                Case 1 : freq = -1
                Case 2 : freq = 1
                Case 3 : freq = 3
                Case 4 : freq = 6
                Case 5 : freq = 12
            End Select
            Dim luna_activ As String = ""
            Dim luna_inactiv As String = ""
            ' With no subscription value the start and stop stay empty and fall back to 2011.01
            ' and 2099.01 below.
            If Not IsNothing(myClickAb.Value) Then
                luna_activ = myClickAb.Value.luna_start
                luna_inactiv = myClickAb.Value.luna_stop
            End If
            Dim luna_ult As Date = If(cult_luna.Text = "", New Date(2011, 1, 1), Date.ParseExact(cult_luna.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
            Dim start As Date = If(luna_activ = "", New Date(2011, 1, 1), Date.ParseExact(luna_activ & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))
            Dim [stop] As Date = If(luna_inactiv = "", New Date(2099, 1, 1), Date.ParseExact(luna_inactiv & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture))

            If start > luna_ult Then luna_ult = start

            If luna_ult < [stop] Then
                ' 2011-01-01 marks "no date": step 0 leaves it unchanged, so the check below fails
                ' and "Oprit" is shown.
                Dim exMonth As New Date(2011, 1, 1)
                If freq = -1 Then 'daca e one time
                    exMonth = cdata.Value
                ElseIf freq > 0 Then
                    ' Steps back to the last month divisible by freq, or a full period when the
                    ' month already divides, then forward freq + 1 months. Example: freq 3 from
                    ' 2024.05 gives -2 then +4, i.e. 2024.07; from 2024.06, -3 then +4, also
                    ' 2024.07; monthly always lands on the next month.
                    Dim difer As Integer = (0 - luna_ult.Month Mod freq) 'diferenta de luni 
                    If difer = 0 Then difer = 0 - freq
                    exMonth = luna_ult.AddMonths(difer + freq + 1)             'luna viitoare
                    Dim nrd As Integer = Date.DaysInMonth(exMonth.Year, exMonth.Month)  'alegem ziua mai mica dintre nr scr. si cate sunt in luna
                    If exDay > nrd Then
                        exDay = nrd
                    End If
                    exMonth = exMonth.AddDays(exDay - 1)
                End If
                If exMonth > New Date(2011, 1, 1) Then
                    curm.ForeColor = Color.DarkGreen
                    ' Comparing with tomorrow also catches a one-time date later today, since
                    ' cdata.Value can carry a time of day; such dates show as today in orange.
                    If exMonth < Date.Today.AddDays(1) Then
                        curm.ForeColor = Color.Orange
                        exMonth = Date.Today
                    End If
                    curm.Text = "Urmează în " & exMonth.ToString("dd.MM.yyyy")
                    Return
                End If
            End If
            ' Reached when the last month is not before stop, or when no date was produced.
            curm.Text = "Oprit"
            curm.ForeColor = Color.DarkRed
        End If
    End Sub

#End Region

    Private Sub DataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged, DataGridView2.SelectionChanged, DataGridView3.SelectionChanged, DataGridView4.SelectionChanged, DataGridView5.SelectionChanged
        ' Selection is cleared on all five grids so no row stays highlighted; clicks are resolved
        ' by hit-testing in the mouse handlers instead.
        sender.ClearSelection()
    End Sub

    Private Sub DataGridView_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles _
        DataGridView1.CellMouseMove, DataGridView2.CellMouseMove, DataGridView3.CellMouseMove,
        DataGridView4.CellMouseMove, DataGridView5.CellMouseMove
        Dim vv As String = ""
        ' lastcell keeps the (row, column) last hovered, so the tooltip is only reset when the
        ' pointer enters a different cell.
        Dim currcell As New Point(e.RowIndex, e.ColumnIndex) 'to avoid tooltip flicker
        If currcell <> lastcell Then
            ' A header row (index below 0) leaves vv empty, which removes the tooltips.
            If e.RowIndex >= 0 Then
                ' A null cell value counts as empty text before Form1.dgvtext turns it into
                ' tooltip text.
                Dim st As String = If(sender.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, "").ToString
                vv = Form1.dgvtext(st)
            End If
            If vv = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, vv)
            End If
            lastcell = currcell
        End If
    End Sub

#Region "load"

    ''' <summary>
    ''' Suggestion lists are gathered from every stored company, so each combo offers values used
    ''' anywhere, each only once.
    ''' </summary>
    Private Sub loadfirma()
        Dim lres As New List(Of String)
        Dim lcert As New List(Of String)
        Dim lvar As New List(Of String)
        Dim lspv As New List(Of String)
        Dim ldestab As New List(Of String)
        Dim lacte As New List(Of String)
        Dim firme As List(Of oCf) = Form1.pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Empty).ToList
        For Each fi In firme
            If fi.res <> "" AndAlso Not lres.Contains(fi.res) Then
                lres.Add(fi.res)
            End If
            If fi.cert <> "" AndAlso Not lcert.Contains(fi.cert) Then
                lcert.Add(fi.cert)
            End If
            For Each de In fi.vars
                If Not lvar.Contains(de.Key) Then lvar.Add(de.Key)
            Next
            ' Only other companies enter the bfurnizor list, as "firma · id", and only when the id
            ' is neither -1 nor 1000000000000 or above, tiptva is not 2, and activa and spv are
            ' both set.
            If fi._id <> -1 AndAlso fi._id <> myCf._id AndAlso fi._id < 1000000000000 AndAlso fi.tiptva <> 2 AndAlso fi.activa AndAlso fi.spv Then
                lspv.Add(fi.firma & " · " & fi._id.ToString)
            End If

            For Each ab In fi.abos
                If Not ldestab.Contains(ab.Value.nume) Then
                    ldestab.Add(ab.Value.nume)
                End If
                For Each ac In ab.Value.acts
                    If Not lacte.Contains(ac.nume) Then
                        lacte.Add(ac.nume)
                    End If
                Next
            Next
        Next

        ' Message templates in the two email categories that are not marked imp are also offered
        ' as action names.
        For Each z In Form1.pr.mySet.htmsg
            If (z.Value.cat = "Email reamintiri" Or z.Value.cat = "Email solicitări") AndAlso (Not z.Value.imp) Then
                If Not lacte.Contains(z.Value.nume) Then
                    lacte.Add(z.Value.nume)
                End If
            End If
        Next

        For Each u In Form1.pr.mySet.users
            If Not lres.Contains(u.Key) Then
                lres.Add(u.Key)
            End If
        Next
        For Each c In Form1.pr.ces
            If Not lcert.Contains(c.Key) Then
                lcert.Add(c.Key)
            End If
        Next

        ' Each list except bfurnizor gets a leading empty entry so the field can be cleared,
        ' followed by the sorted values.
        fres.Items.Clear()
        fres.Items.Add("")
        lres.Sort()
        For Each t In lres
            fres.Items.Add(t)
        Next
        fcert.Items.Clear()
        fcert.Items.Add("")
        lcert.Sort()
        For Each t In lcert
            fcert.Items.Add(t)
        Next

        vaid.Items.Clear()
        vaid.Items.Add("")
        lvar.Sort()
        For Each k In lvar
            vaid.Items.Add(k)
        Next
        bfurnizor.Items.Clear()
        lspv.Sort()
        For Each k In lspv
            bfurnizor.Items.Add(k)
        Next
        bnume.Items.Clear()
        bnume.Items.Add("")
        ldestab.Sort()
        For Each k In ldestab
            bnume.Items.Add(k)
        Next
        cnume.Items.Clear()
        cnume.Items.Add("")
        lacte.Sort()
        For Each k In lacte
            cnume.Items.Add(k)
        Next

        fcui.Text = myCf._id.ToString
        fnume.Text = myCf.firma
        fadresa.Text = myCf.adresa
        fcp.Text = myCf.cp
        fali.Text = myCf.ali
        fregcom.Text = myCf.regcom
        ' _id decides editing: the id can be typed only while it is 0, and -1 locks the identity
        ' fields and disables the buttons and tabs below.
        fcui.ReadOnly = (myCf._id <> 0)
        fnume.ReadOnly = (myCf._id = -1)
        fadresa.ReadOnly = (myCf._id = -1)
        fali.ReadOnly = (myCf._id = -1)
        fregcom.ReadOnly = (myCf._id = -1)

        fspv.Enabled = Not (myCf._id = -1)
        ftiptva.Enabled = Not (myCf._id = -1)
        btnCtrExport.Enabled = Not (myCf._id = -1)
        btnCtrImport.Enabled = Not (myCf._id = -1)
        TabVector.Enabled = Not (myCf._id = -1)
        TabActivitati.Enabled = Not (myCf._id = -1)

        ftiptva.SelectedIndex = myCf.tiptva
        fobs.Text = myCf.obs
        femail.Text = myCf.email
        femaildecl.Text = myCf.emaildecl
        ftel.Text = myCf.tel

        Dim certNume As String = myCf.cert
        ' The text before "(" (dropping the character just before it) is compared with its
        ' uppercase; an all-uppercase name clears myCf.cert itself, not only the field. Example:
        ' "ABC (x)" gives "ABC" and is cleared, while "Abc (x)" is kept.
        Dim ind As Integer = certNume.IndexOf("(")
        If ind > 0 Then certNume = certNume.Substring(0, ind - 1)
        If certNume = certNume.ToUpper Then
            myCf.cert = ""
        End If
        fcert.Text = myCf.cert
        frep.Text = myCf.rep

        frepfun.Text = myCf.repfun
        fgrupa.Text = myCf.grupa
        fres.Text = myCf.res
        fnropfv.Text = myCf.nropfv
        fsuopfv.Checked = myCf.suopfv
        festopfv.Checked = myCf.estopfv
        ftpdopfv.Checked = myCf.tpdopfv
        tipopfv.SelectedValue = myCf.tipopfv
        ' A tipopfv value not found in the list leaves index -1, which is raised to the first
        ' entry.
        tipopfv.SelectedIndex = Math.Max(0, tipopfv.SelectedIndex)
        fctr.Text = myCf.ctrs.Count
        factiva.Checked = myCf.activa
        fspv.Checked = myCf.spv
        fefa.Checked = myCf.efa
        fetr.Checked = myCf.etr
        fepl.Checked = myCf.epl
        fstp.Checked = myCf.stp
        ' caen is padded to four digits, e.g. 62 becomes "0062".
        fcaen.Text = myCf.caen.ToString("D4")
        Dim ttt As String = ""
        ' A known trez code is shown as "name - code" with "Municipiul " removed from the name; an
        ' empty or unknown code leaves the field empty.
        If myCf.trez <> "" AndAlso Form1.pr.trez_id.ContainsKey(myCf.trez) Then
            ttt = Form1.pr.trez_id(myCf.trez).nume.Replace("Municipiul ", "") & " - " & myCf.trez
        End If
        ftrez.Text = ttt
        fiban.Text = String.Join(Environment.NewLine, myCf.iban)

        'ams = ... orders 12 liste
        ams = New amefsUsed(Form1.pr.db, myCf, New Date(Now.Year, Now.Month, 1)).getAmefsIn12L()

        ' Each value in ams without a cat 0 vector entry of the same obe gets one with nue "*", so
        ' the vector grid loaded below lists it too; this changes myCf.vector itself.
        For Each i In ams
            Dim gasit As Boolean = False
            For Each cr In myCf.vector
                If cr.cat = 0 AndAlso cr.obe = i Then
                    gasit = True
                    Exit For
                End If
            Next
            If gasit = False Then
                myCf.vector.Add(New oVect With {.cat = 0, .obe = i.ToString, .nue = "*"})
            End If
        Next
        DataGridView3.Rows.Clear()
        Dim i_g As Integer = 0
        ' One DataGridView3 row per spvtips entry: the two check columns come from membership in
        ' prts and emls, the email from emailfi, empty when absent.
        For Each ptip As String In spvtips 'Ptipurile
            DataGridView3.Rows.Add()
            DataGridView3.Rows(i_g).Cells("ptip").Value = ptip
            DataGridView3.Rows(i_g).Cells("psel").Value = myCf.prts.Contains(ptip) 'bifat
            DataGridView3.Rows(i_g).Cells("esel").Value = myCf.emls.Contains(ptip) 'bifat
            DataGridView3.Rows(i_g).Cells("cemailfi").Value = If(myCf.emailfi.ContainsKey(ptip), myCf.emailfi(ptip), "")
            i_g += 1
        Next

        ' The fspv handler is run once here so the controls depending on fspv match the loaded
        ' value.
        fspv_CheckedChanged(fspv, EventArgs.Empty)

        recalcul()

        ' The grids are redrawn only after myCf.vector was extended above.
        loadvector()
        loadvars()
        loadabos()
        'reset campuri
        vtip.SelectedIndex = 1
        vnec.Checked = True
        vnue.Text = ""
        vper.SelectedIndex = 0
        vstart.SelectedIndex = 0
        vstop.SelectedIndex = 0
        DataGridView1.Enabled = True
    End Sub

#End Region

End Class
