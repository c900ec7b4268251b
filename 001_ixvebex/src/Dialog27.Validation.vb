' Validates the dialog's input fields, shows a per-field error indicator, and manages the grid of
' previous notifications. A shared validator runs on each edit and writes its result to a
' PictureBox whose name is "v" plus the field's name. That indicator's Tag holds the error text,
' which the hover handler shows as a tooltip. The add, edit and delete actions for previous
' notifications share the row index myClickRow1, and saving runs the same validator before it
' writes the row. When the company codes lose focus, the company data is reloaded, and the radiere
' flags that the validator reads are reset.
Imports System.Text.RegularExpressions

Partial Public Class Dialog27
    Inherits System.Windows.Forms.Form

#Region "----------------Validations----------------"
    ''' <summary>
    ''' Handles edits on many controls and is also called directly. It returns whether the sender's
    ''' current value is valid, so callers can use it as a check. The sender arrives as Object, so
    ''' Name, Text, Checked and the other members are resolved by late binding.
    ''' </summary>
    Private Function fld_TextChanged(sender As Object, e As EventArgs) Handles notificareAnterioaraUIT.TextChanged _
        , corectieUIT.TextChanged, codDeclarant.TextChanged, partenerComercialcod.TextChanged, codOrgTransport.TextChanged _
        , dataTransport.ValueChanged, partenerComercialcodTara.SelectedIndexChanged, codTaraOrgTransport.SelectedIndexChanged _
        , partenerComercialdenumire.TextChanged, denumireOrgTransport.TextChanged, nrVehicul.TextChanged, nrRemorca1.TextChanged, nrRemorca2.TextChanged _
        , observatiiDocument.TextChanged _
        , StartcodPostal.TextChanged, StartdenumireStrada.TextChanged, StartdenumireLocalitate.TextChanged _
        , FinalcodPostal.TextChanged, FinaldenumireStrada.TextChanged, FinaldenumireLocalitate.TextChanged _
        , denumireMarfa.TextChanged, codTarifar.TextChanged _
        , valoareLeiFaraTva.ValueChanged, greutateBruta.ValueChanged, greutateNeta.ValueChanged, cantitate.ValueChanged _
        , declPostAvarie.CheckedChanged
        ' Until the form sets loaded, edits fired during setup are ignored. No indicator changes,
        ' and False is returned, which also makes a direct call from Save do nothing.
        If Not loaded Then Return False
        Dim myValid As Boolean = True
        Dim myValue As String = ""
        Dim myKey As String = sender.Name
        Dim myError As String = ""

        ' Turns the control's value into one string whichever control type raised the event. A
        ' sender whose type is not listed keeps the empty string.
        Select Case sender.GetType.Name
            Case "CheckBox"
                myValue = If(sender.Checked, "true", "false")
            Case "TextBox"
                myValue = sender.Text
            Case "ComboBox"
                If Not IsNothing(sender.SelectedValue) Then
                    ' A bound ComboBox reports its SelectedValue. If nothing is selected, the
                    ' typed text is used instead.
                    myValue = sender.SelectedValue
                Else
                    myValue = sender.Text
                End If
            Case "NumericUpDown"
                Dim myValue1 As Decimal = sender.Value
                ' Numeric values are written with two decimals in the nfi format, so they can be
                ' compared as strings with zero.
                myValue = myValue1.ToString("F2", nfi)
        End Select
        myValue = myValue.Trim
        ' Each case sets myValid and myError. A name with no case, or a case left through Exit
        ' Select before it sets myValid, stays valid.
        Select Case myKey
            Case "partenerComercialcodTara", "partenerComercialdenumire", "codTaraOrgTransport", "denumireOrgTransport", "denumireMarfa"
                myValid = myValue <> ""
                myError = "Trebuie să fie completat"
            Case "cantitate"
                myValid = myValue <> zero
                myError = "Trebuie să fie nenulă"
            Case "codDeclarant"
                ' The code must pass verif_cif and must not carry the RO prefix. A deregistered
                ' (radiat) company overrides this as invalid.
                myValid = Form1.pr.verif_cif(myValue) AndAlso Not myValue.StartsWith("RO")
                myError = "Trebuie să fie un cod fiscal românesc, fără prefixul RO"
                If codDeclarantRadiere Then
                    myValid = False
                    myError = "Societatea este radiată"
                End If
                If myValid = False Then Exit Select
                ' This is reached only when the code is well formed. u2access returns an error
                ' message, and an empty result means the user has access.
                myError = Form1.pr.u2access(Form1.pr.myUsername, mycui, "Transporturi", False)
                myValid = (myError = "")
            Case "corectieUIT"
                ' A UIT code has 14 digits or uppercase letters followed by 2 digits, for example
                ' "ABCD1234EFGH5678". It is optional here but required for the
                ' previous-notification UIT below.
                myValid = myValue = "" Or Regex.IsMatch(myValue, "^[\dA-Z]{14}\d{2}$")
                myError = "Trebuie să fie un cod UIT"
            Case "notificareAnterioaraUIT"
                myValid = Regex.IsMatch(myValue, "^[\dA-Z]{14}\d{2}$")
                myError = "Trebuie să fie un cod UIT"
            Case "partenerComercialcod"
                ' The fiscal-code format is checked only for Romanian partners. For other
                ' countries, any value passes unless the company is marked radiat.
                If partenerComercialcodTara.SelectedValue = "RO" Then
                    myValid = Form1.pr.verif_cif(myValue) AndAlso Not myValue.StartsWith("RO")
                    myError = "Trebuie să fie un cod fiscal românesc, fără prefixul RO"
                End If
                If partenerComercialcodRadiere Then
                    myValid = False
                    myError = "Societatea este radiată"
                End If
            Case "codOrgTransport"
                If codTaraOrgTransport.SelectedValue = "RO" Then
                    myValid = Form1.pr.verif_cif(myValue) AndAlso Not myValue.StartsWith("RO")
                    myError = "Trebuie să fie un cod fiscal românesc, fără prefixul RO"
                End If
                If codOrgTransportRadiere Then
                    myValid = False
                    myError = "Societatea este radiată"
                End If
            Case "nrVehicul"
                Dim myReg As New Regex("^[0-9A-Z]{2,20}$")
                myValid = myReg.IsMatch(myValue)
                myError = "Trebuie să fie completat cu 2..20 caractere 0-9 și A-Z"
                ' The vehicle number is compared with the untrimmed trailer texts, so it is
                ' invalid if it equals either trailer number.
                If myValid AndAlso (myValue = nrRemorca1.Text Or myValue = nrRemorca2.Text) Then
                    myValid = False
                    myError = "Trebuie să fie diferit de nr. Remorcilor"
                End If
            Case "nrRemorca1", "nrRemorca2"
                Dim myReg As New Regex("^[0-9A-Z]{2,20}$")
                myValid = myValue = "" Or myReg.IsMatch(myValue)
                myError = "Trebuie să fie completat cu 2..20 caractere 0-9 și A-Z"
                ' A filled trailer number is invalid if the two trailer numbers are equal. Both
                ' fields are compared, whichever one raised the event.
                If myValid AndAlso myValue <> "" AndAlso nrRemorca1.Text = nrRemorca2.Text Then
                    myValid = False
                    myError = "Remorcile trebuie să aibă nr. diferite"
                End If
            Case "dataTransport", "declPostAvarie"
                ' The date must be today or later unless the post-damage declaration is checked.
                ' Both controls map to the dataTransport indicator, so toggling the checkbox
                ' refreshes the date's error.
                myValid = dataTransport.Value >= Today Or declPostAvarie.Checked
                myError = "Trebuie să fie de astăzi înainte"
                myKey = "dataTransport"
            Case "observatiiDocument"
                ' Remarks are required only when the document type is 9999.
                If tipDocument.SelectedValue <> "9999" Then Exit Select
                myValid = (myValue <> "")
                myError = "Trebuie să fie completat dacă tipul documentului = Altele"
            ' The cases for DataGridView2, StartTraseu, FinalTraseu and DataGridView3 validate
            ' whole groups instead of one value. None of those controls is in the Handles list, so
            ' these cases run only when the method is called with such a sender.
            Case "DataGridView2"
                myValid = DataGridView2.Rows.Count > 0
                myError = "Trebuie să existe cel puțin un document"
            Case "StartTraseu"
                myValid = StartcodPtf.SelectedValue <> "" Or StartcodBirouVamal.SelectedValue <> "" Or StartcodJudet.SelectedValue <> ""
                myError = "Trebuie să existe locul de start"
            Case "FinalTraseu"
                myValid = FinalcodPtf.SelectedValue <> "" Or FinalcodBirouVamal.SelectedValue <> "" Or FinalcodJudet.SelectedValue <> ""
                myError = "Trebuie să existe locul de final"
            Case "StartdenumireStrada", "StartdenumireLocalitate"
                If StartcodJudet.SelectedValue = "" Then Exit Select
                myValid = (myValue <> "")
                myError = "Trebuie să fie completat dacă este ales un județ"
            Case "FinaldenumireStrada", "FinaldenumireLocalitate"
                If FinalcodJudet.SelectedValue = "" Then Exit Select
                myValid = (myValue <> "")
                myError = "Trebuie să fie completat dacă este ales un județ"
            Case "StartcodPostal", "FinalcodPostal"
                myValid = myValue = "" Or Regex.IsMatch(myValue, "^\d{6}$")
                myError = "Trebuie să fie format din 6 cifre"
            Case "DataGridView3"
                If DataGridView3.Rows.Count = 0 Then
                    myValid = False
                    myError = "Trebuie să existe cel puțin un articol"
                    Exit Select
                End If
                Dim i As Integer
                ' Every row is checked, and each failure overwrites myError. If row 1 lacks a name
                ' and row 3 lacks a weight, the message names row 3.
                For i = 0 To DataGridView3.Rows.Count - 1
                    With DataGridView3.Rows(i)
                        If .Cells("col_denumireMarfa").Value = "" Then
                            myValid = False
                            myError = "Rd." & (i + 1) & " trebuie să existe denumirea articolului"
                        End If
                        If .Cells("col_cantitate").Value = zero Then
                            myValid = False
                            myError = "Rd." & (i + 1) & " trebuie să existe cantitatea articolului"
                        End If
                        If .Cells("col_greutateBruta").Value = zero Then
                            myValid = False
                            myError = "Rd." & (i + 1) & " trebuie să existe greutatea bută"
                        End If
                        ' For operation types 60 and 70, rows need no tariff code or net weight.
                        If Array.IndexOf({"60", "70"}, codTipOperatiune.SelectedValue) < 0 Then 'verificare cod tarifar si greutate neta
                            If .Cells("col_codTarifar").Value = "" Then
                                myValid = False
                                myError = "Rd." & (i + 1) & " trebuie să existe cod tarifar"
                            End If
                            If .Cells("col_greutateNeta").Value = zero Then
                                myValid = False
                                myError = "Rd." & (i + 1) & " trebuie să existe greutatea netă"
                            End If
                        End If
                    End With
                Next i
            Case "codTarifar"
                If Array.IndexOf({"60", "70"}, codTipOperatiune.SelectedValue) >= 0 Then Exit Select
                ' The tariff code must be exactly 4, 6 or 8 digits. Five or seven digits fail.
                myValid = Regex.IsMatch(myValue, "^(?:\d{4}|\d{6}|\d{8})$")
                myError = "Trebuie să fie cod NC de 4, 6 sau 8 cifre"
            Case "valoareLeiFaraTva", "greutateNeta"
                If Array.IndexOf({"60", "70"}, codTipOperatiune.SelectedValue) >= 0 Then Exit Select
                myValid = myValue <> zero
                myError = "Trebuie să fie nenulă"
            Case "greutateBruta"
                myValid = myValue <> zero
                myError = "Trebuie să fie nenulă"
                ' Gross weight below net weight fails even when gross weight is non-zero, and this
                ' message replaces the non-zero one.
                If greutateBruta.Value < greutateNeta.Value Then 'special
                    myValid = False
                    myError = "Trebuie să fie mai mare sau egală cu Greutate netă"
                End If
        End Select

        ' validate
        Dim c() = Controls.Find("v" & myKey, True)
        If c.Length = 1 Then
            With DirectCast(c(0), PictureBox)
                .Visible = Not myValid
                .Tag = myError
            End With
        End If

        Return myValid
    End Function

    Private Sub vfld_MouseHover(sender As Object, e As EventArgs) Handles vnotificareAnterioaraUIT.MouseHover _
        , vcorectieUIT.MouseHover, vcodDeclarant.MouseHover, vcodOrgTransport.MouseHover _
        , vdenumireOrgTransport.MouseHover _
        , vnrVehicul.MouseHover, vnrRemorca1.MouseHover, vnrRemorca2.MouseHover, vDataGridView2.MouseHover _
        , vStartTraseu.MouseHover, vFinalTraseu.MouseHover, vDataGridView3.MouseHover _
        , vdenumireMarfa.MouseHover _
        , vcantitate.MouseHover, vcodTarifar.MouseHover, vobservatiiDocument.MouseHover _
        , vgreutateBruta.MouseHover, vvaloareLeiFaraTva.MouseHover, vgreutateNeta.MouseHover _
        , vpartenerComercialdenumire.MouseHover, vpartenerComercialcodTara.MouseHover, vpartenerComercialcod.MouseHover _
        , vcodTaraOrgTransport.MouseHover _
        , vdataTransport.MouseHover _
        , vFinalcodPostal.MouseHover _
        , vStartcodPostal.MouseHover _
        , vStartdenumireStrada.MouseHover, vFinaldenumireStrada.MouseHover _
        , vFinaldenumireLocalitate.MouseHover, vStartdenumireLocalitate.MouseHover
        ' Shows the error text stored in the indicator's Tag for 15 seconds. Valid indicators are
        ' hidden, so in practice only invalid fields are hovered.
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(DirectCast(sender, Control), sender.Tag)
    End Sub

#End Region

#Region "------------------ IO operation----------------"

    Private Sub DataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged _
                                        , DataGridView2.SelectionChanged, DataGridView3.SelectionChanged, DataGridView10.SelectionChanged
        ' Clearing on every selection change keeps these grids from ever showing a selected row.
        sender.ClearSelection()
    End Sub

    ' for tooltips
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove _
        , DataGridView2.CellMouseMove _
        , DataGridView3.CellMouseMove
        Dim myText As String = ""
        ' The Point holds the row in X and the column in Y. It identifies the cell, so moving
        ' inside the same cell leaves the tooltip alone.
        Dim myNewCell As New Point(e.RowIndex, e.ColumnIndex)

        If myNewCell = lastcell Then
            Return
        End If

        ' Header rows have a negative RowIndex and get no text.
        If e.RowIndex >= 0 Then
            Dim s As String = Convert.ToString(sender.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
            ' dgvtext derives the tooltip from the cell's text. An empty result means no tooltip.
            myText = Form1.dgvtext(s)
        End If

        If myText = "" Then
            ' RemoveAll clears the tooltips of every control on ToolTip1. Error indicators get
            ' theirs back on their next hover.
            ToolTip1.RemoveAll()
        Else
            ToolTip1.AutoPopDelay = 15000
            ToolTip1.SetToolTip(sender, myText)
        End If
        lastcell = myNewCell
    End Sub

    Private Sub valfield_Enter(sender As Object, e As EventArgs) Handles valoareLeiFaraTva.Enter _
        , greutateBruta.Enter, cantitate.Enter _
        , greutateNeta.Enter
        With sender
            ' Selects the whole number when the field is entered, so typing replaces it instead of
            ' adding to it.
            .Select(0, .Text.Length)
        End With
    End Sub

#End Region

#Region "------------------ notificariAnterioare----------------"

    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim ht As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        ' Only a left click on a data cell opens the menu. myClickRow1 records the row for the
        ' edit and delete items.
        If Not (e.Button = Windows.Forms.MouseButtons.Left AndAlso ht.Type = DataGridViewHitTestType.Cell) Then Return
        myClickRow1 = ht.RowIndex
        MenunotificariAnterioare.Show(DirectCast(sender, Control), New Point(e.X, e.Y))
    End Sub

    Private Sub btnAddnotificareAnterioara_Click(sender As Object, e As EventArgs) Handles btnAddnotificareAnterioara.Click
        notificareAnterioaraUIT.Text = ""
        notificareAnterioararefDeclarant.Text = ""
        notificareAnterioaraobservatii.Text = ""
        ' -1 marks add mode for the Save handler.
        myClickRow1 = -1
        PanelnotificariAnterioare.Visible = True
    End Sub
    Private Sub ModificanotificareAnterioara_Click(sender As Object, e As EventArgs) Handles ModificanotificareAnterioara.Click
        ' Loads the clicked row into the panel. myClickRow1 is kept, so Save overwrites this row.
        With DataGridView1.Rows(myClickRow1)
            notificareAnterioaraUIT.Text = .Cells("col_notificareAnterioaraUIT").Value
            notificareAnterioararefDeclarant.Text = .Cells("col_notificareAnterioararefDeclarant").Value
            notificareAnterioaraobservatii.Text = .Cells("col_notificareAnterioaraobservatii").Value
        End With
        PanelnotificariAnterioare.Visible = True
    End Sub
    Private Sub StergenotificareAnterioara_Click(sender As Object, e As EventArgs) Handles StergenotificareAnterioara.Click
        DataGridView1.Rows.RemoveAt(myClickRow1)
    End Sub

    Private Sub btnSavenotificareAnterioara_Click(sender As Object, e As EventArgs) Handles btnSavenotificareAnterioara.Click
        ' Saving requires a valid UIT, and the same call refreshes the UIT error indicator. If
        ' validation fails, the panel stays open.
        If fld_TextChanged(notificareAnterioaraUIT, EventArgs.Empty) Then
            If myClickRow1 = -1 Then 'adaugare
                ' The row count taken before Add is the index of the row about to be added.
                myClickRow1 = DataGridView1.Rows.Count
                DataGridView1.Rows.Add()
            End If
            ' Values are stored trimmed, which matches how the validator trimmed them.
            With DataGridView1.Rows(myClickRow1)
                .Cells("col_notificareAnterioaraUIT").Value = notificareAnterioaraUIT.Text.Trim
                .Cells("col_notificareAnterioararefDeclarant").Value = notificareAnterioararefDeclarant.Text.Trim
                .Cells("col_notificareAnterioaraobservatii").Value = notificareAnterioaraobservatii.Text.Trim
            End With
            PanelnotificariAnterioare.Visible = False
        End If
    End Sub
    Private Sub btnCancelnotificareAnterioara_Click(sender As Object, e As EventArgs) Handles btnCancelnotificareAnterioara.Click
        ' Closes the panel without touching the grid.
        PanelnotificariAnterioare.Visible = False
    End Sub

#End Region

    Private Sub codDeclarant_LostFocus(sender As Object, e As EventArgs) Handles codDeclarant.LostFocus
        ' Reloads the company only when the code changed since the last focus loss. The radiere
        ' flag is cleared first, so the validator does not keep a stale deregistration.
        If oldcodDeclarant <> sender.Text Then
            codDeclarantRadiere = False
            cuifirma_load(sender, "D")
        End If
        ' Stored even when unchanged, so the next comparison uses the latest text.
        oldcodDeclarant = sender.Text
    End Sub

    Private Sub partenerComercialcod_LostFocus(sender As Object, e As EventArgs) Handles partenerComercialcod.LostFocus
        ' Only Romanian partners are looked up. The old value is still updated for other
        ' countries, so switching the country to RO afterwards does not trigger a reload by
        ' itself.
        If oldpartenerComercialcod <> sender.Text AndAlso partenerComercialcodTara.SelectedValue = "RO" Then
            partenerComercialcodRadiere = False
            cuifirma_load(sender, "P")
        End If
        oldpartenerComercialcod = sender.Text
    End Sub

End Class
