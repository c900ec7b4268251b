' Loads an XML notification into this dialog's controls and grids, keeps dependent route fields
' consistent, and validates the form before it can be saved. loadfromXML sets the shared rt root
' and nsmgr namespace manager, then calls map once per target. map chooses what to do from the
' target's Name or runtime type: it fills a grid row by row, the lines list, the sglns dictionary,
' or a single control. recalcul runs on operation-type, route-selector and tab changes and again
' on closing. It clears or disables route fields, starts a background suggestion lookup when the
' declarant code changes, totals the goods grid and builds the list of invalid fields, and
' FormClosing uses its result to allow or block saving.
Imports System.Xml
Imports System.Text.RegularExpressions
Partial Public Class Dialog27
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' rt and nsmgr are shared with map, so they must be assigned before the first map call. Every
    ''' path below is evaluated relative to the document element.
    ''' </summary>
    Private Sub loadfromXML(ByVal xmld As XmlDocument)
        rt = xmld.DocumentElement
        nsmgr = New XmlNamespaceManager(xmld.NameTable)
        ' XPath 1.0 never matches a namespaced element by a bare name, so the root's namespace URI
        ' is bound to the "xsi" prefix and every element step carries it. Attributes stay
        ' unprefixed because unprefixed attributes belong to no namespace.
        nsmgr.AddNamespace("xsi", rt.OwnerDocument.DocumentElement.NamespaceURI)

        ' Paths starting with "@" read attributes of the root element itself.
        map("@codDeclarant", codDeclarant)
        map("@refDeclarant", refDeclarant)
        map("@declPostAvarie", declPostAvarie)

        map("xsi:notificare/@codTipOperatiune", codTipOperatiune)

        map("xsi:notificare/xsi:corectie/@uit", corectieUIT)

        ' A grid target receives every matching element, giving one row per bunuriTransportate
        ' element.
        map("xsi:notificare/xsi:bunuriTransportate", DataGridView3)

        map("xsi:notificare/xsi:partenerComercial/@codTara", partenerComercialcodTara)
        map("xsi:notificare/xsi:partenerComercial/@cod", partenerComercialcod)
        map("xsi:notificare/xsi:partenerComercial/@denumire", partenerComercialdenumire)

        map("xsi:notificare/xsi:dateTransport/@nrVehicul", nrVehicul)
        map("xsi:notificare/xsi:dateTransport/@nrRemorca1", nrRemorca1)
        map("xsi:notificare/xsi:dateTransport/@nrRemorca2", nrRemorca2)
        map("xsi:notificare/xsi:dateTransport/@codTaraOrgTransport", codTaraOrgTransport)
        map("xsi:notificare/xsi:dateTransport/@codOrgTransport", codOrgTransport)
        map("xsi:notificare/xsi:dateTransport/@denumireOrgTransport", denumireOrgTransport)
        map("xsi:notificare/xsi:dateTransport/@dataTransport", dataTransport)

        map("xsi:notificare/xsi:locStartTraseuRutier/@codPtf", StartcodPtf)
        map("xsi:notificare/xsi:locStartTraseuRutier/@codBirouVamal", StartcodBirouVamal)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@codJudet", StartcodJudet)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@denumireLocalitate", StartdenumireLocalitate)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@denumireStrada", StartdenumireStrada)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@codPostal", StartcodPostal)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@numar", Startnumar)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@bloc", Startbloc)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@scara", Startscara)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@etaj", Startetaj)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@apartament", Startapartament)
        map("xsi:notificare/xsi:locStartTraseuRutier/xsi:locatie/@alteInfo", StartalteInfo)

        map("xsi:notificare/xsi:locFinalTraseuRutier/@codPtf", FinalcodPtf)
        map("xsi:notificare/xsi:locFinalTraseuRutier/@codBirouVamal", FinalcodBirouVamal)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@codJudet", FinalcodJudet)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@denumireLocalitate", FinaldenumireLocalitate)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@denumireStrada", FinaldenumireStrada)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@codPostal", FinalcodPostal)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@numar", Finalnumar)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@bloc", Finalbloc)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@scara", Finalscara)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@etaj", Finaletaj)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@apartament", Finalapartament)
        map("xsi:notificare/xsi:locFinalTraseuRutier/xsi:locatie/@alteInfo", FinalalteInfo)

        ' documenteTransport elements fill DataGridView2 and notificareAnterioara elements fill
        ' DataGridView1, each replacing the grid's previous rows.
        map("xsi:notificare/xsi:documenteTransport", DataGridView2)
        map("xsi:notificare/xsi:notificareAnterioara", DataGridView1)
    End Sub
    ''' <summary>
    ''' Cancel keeps the dialog open and No closes it without saving. Yes closes it only when
    ''' recalcul passes; otherwise the dialog moves to tab index 3, passes a message to
    ''' Form1.pr.probleme and cancels the close. On success the form is saved through savexml("")
    ''' and the main form is switched to tab index 2.
    ''' </summary>
    Private Sub Dialog27_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        Dim x As DialogResult = MessageBox.Show("Salvează modificările?", "IxveBex", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        If x <> Windows.Forms.DialogResult.Cancel Then
            If (x = Windows.Forms.DialogResult.Yes) Then
                If (Not recalcul()) Then
                    DotNetBarTabcontrol1.SelectedIndex = 3
                    Form1.pr.probleme("Completați corect și complet formularul!")
                    e.Cancel = True
                Else
                    savexml("")
                    Form1.DotNetBarTabcontrol1.SelectedIndex = 2
                End If
            End If
        Else
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' A missing node gives "". For an attribute node, InnerText is the attribute value, returned
    ''' trimmed.
    ''' </summary>
    Private Function value_str(nd As XmlNode) As String
        If IsNothing(nd) Then
            Return ""
        End If
        Return nd.InnerText.Trim
    End Function
    ''' <summary>
    ''' Starts from the zero field and returns it unchanged when the node is missing. The parse
    ''' styles allow neither surrounding whitespace nor thousands separators, so the text is trimmed
    ''' first. Text that still fails to parse leaves valn at 0, which then formats as 0 with two
    ''' decimals. For example, " -3.456 " parses to -3.456 and formats as -3.46 using nfi's
    ''' separators.
    ''' </summary>
    Private Function value_num(nd As XmlNode) As String
        Dim res As String = zero
        If Not IsNothing(nd) Then
            Dim valn As Decimal = 0
            Decimal.TryParse(nd.InnerText.Trim(), Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowLeadingSign, nfi, valn)
            res = valn.ToString("F2", nfi)
        End If
        Return res
    End Function
    ''' <summary>
    ''' Parses like value_num but returns the number itself. Math.Round on a Decimal uses banker's
    ''' rounding, so 2.345 becomes 2.34 and 2.355 becomes 2.36. A missing or unparsable value gives
    ''' 0.
    ''' </summary>
    Private Function value_dec(nd As XmlNode) As Decimal
        Dim res As Decimal = 0
        If Not IsNothing(nd) Then
            Decimal.TryParse(nd.InnerText.Trim(), Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowLeadingSign, nfi, res)
            res = Math.Round(res, 2)
        End If
        Return res
    End Function
    ''' <summary>
    ''' Dispatches on input.Name for the grids and on the runtime type name for other controls,
    ''' through late-bound member access on Object. Renaming a grid control therefore sends it to
    ''' the generic branch. Each grid branch clears its rows first, so ix always equals the index of
    ''' the row just added.
    ''' </summary>
    Private Sub map(ByVal xpath As String, ByVal input As Object) 'load din XML

        Dim nodes As XmlNodeList = rt.SelectNodes(xpath, nsmgr)
        Dim vals As String = ""
        Dim ix As Integer = 0
        If input.Name = "DataGridView1" Then
            DataGridView1.Rows.Clear()
            For Each node As XmlNode In nodes
                DataGridView1.Rows.Add()
                With DataGridView1.Rows(ix)
                    ' Each cell is filled from an attribute of the current element, and a missing
                    ' attribute yields an empty cell.
                    .Cells("col_notificareAnterioaraUIT").Value = value_str(node.SelectSingleNode("@uit", nsmgr))
                    .Cells("col_notificareAnterioararefDeclarant").Value = value_str(node.SelectSingleNode("@refDeclarant", nsmgr))
                    .Cells("col_notificareAnterioaraobservatii").Value = value_str(node.SelectSingleNode("@observatii", nsmgr))
                End With
                ix += 1
            Next
        ElseIf input.Name = "DataGridView2" Then
            DataGridView2.Rows.Clear()
            For Each node As XmlNode In nodes
                DataGridView2.Rows.Add()
                With DataGridView2.Rows(ix)
                    ' The default code and empty text remain when tipDocument is absent or not
                    ' listed. For example, an unknown code leaves 9999 in the cell.
                    .Cells("col_tipDocument").Value = "9999"
                    .Cells("col_tipDocumentText").Value = ""
                    Dim tiptmp As XmlNode = node.SelectSingleNode("@tipDocument", nsmgr)
                    vals = value_str(tiptmp)
                    ' The match is exact and case-sensitive. The position found in trd_d indexes
                    ' trd_ro, so the two arrays must keep the same order and length.
                    Dim posc As Integer = Array.IndexOf(ex.trd_d, vals)
                    If posc >= 0 Then
                        .Cells("col_tipDocument").Value = vals
                        .Cells("col_tipDocumentText").Value = ex.trd_ro(posc)
                    End If
                    .Cells("col_numarDocument").Value = value_str(node.SelectSingleNode("@numarDocument", nsmgr))
                    .Cells("col_dataDocument").Value = value_str(node.SelectSingleNode("@dataDocument", nsmgr))
                    .Cells("col_observatii").Value = value_str(node.SelectSingleNode("@observatii", nsmgr))
                End With
                ix += 1
            Next

        ElseIf (input.Name = "DataGridView3" Or input.Name = "DataGridView10") Then
            ' Only the DataGridView3 load resets the grid and lines. The DataGridView10 path adds
            ' to sglns without clearing it, and recalcul clears it when the declarant code is
            ' invalid.
            If input.Name = "DataGridView3" Then
                DataGridView3.Rows.Clear()
                lines.Clear()
            End If
            For Each node As XmlNode In nodes
                Dim sglin As New oLine
                With sglin
                    .codTarifar = value_str(node.SelectSingleNode("@codTarifar", nsmgr))
                    .denumireMarfa = value_str(node.SelectSingleNode("@denumireMarfa", nsmgr))
                    .codScopOperatiune = value_str(node.SelectSingleNode("@codScopOperatiune", nsmgr))
                    ' Negative amounts are stored as positive, so a cantitate of "-5" becomes
                    ' 5.00.
                    .cantitate = Math.Abs(value_dec(node.SelectSingleNode("@cantitate", nsmgr)))
                    Dim cum As XmlNode = node.SelectSingleNode("@codUnitateMasura", nsmgr)
                    vals = value_str(cum)
                    ' When the unit code is not found in umt_d, both unit fields keep whatever the
                    ' new oLine holds.
                    Dim posc As Integer = Array.IndexOf(ex.umt_d, vals)
                    If posc >= 0 Then
                        .codUnitateMasura = vals
                        .codUnitateMasuraText = ex.umt_ro(posc)
                    End If
                    .greutateNeta = Math.Abs(value_dec(node.SelectSingleNode("@greutateNeta", nsmgr)))
                    .greutateBruta = Math.Abs(value_dec(node.SelectSingleNode("@greutateBruta", nsmgr)))
                    .valoareLeiFaraTva = Math.Abs(value_dec(node.SelectSingleNode("@valoareLeiFaraTva", nsmgr)))
                    .refDeclarant = value_str(node.SelectSingleNode("@refDeclarant", nsmgr))
                End With
                ' lines and the grid are appended together, so lines(ix) matches row ix.
                If input.Name = "DataGridView3" Then
                    lines.Add(sglin)
                    DataGridView3.Rows.Add()
                    With DataGridView3.Rows(ix)
                        .Cells("col_codTarifar").Value = sglin.codTarifar
                        .Cells("col_denumireMarfa").Value = sglin.denumireMarfa
                        .Cells("col_codScopOperatiune").Value = sglin.codScopOperatiune
                        .Cells("col_cantitate").Value = sglin.cantitate.ToString("F2", nfi)
                        .Cells("col_codUnitateMasura").Value = sglin.codUnitateMasura
                        .Cells("col_codUnitateMasuraText").Value = sglin.codUnitateMasuraText
                        .Cells("col_greutateNeta").Value = sglin.greutateNeta.ToString("F2", nfi)
                        .Cells("col_greutateBruta").Value = sglin.greutateBruta.ToString("F2", nfi)
                        .Cells("col_valoareLeiFaraTva").Value = sglin.valoareLeiFaraTva.ToString("F2", nfi)
                        .Cells("col_refDeclarant").Value = sglin.refDeclarant
                    End With
                Else
                    ' Entries are keyed by the lower-cased goods name, blank names are skipped and
                    ' the first occurrence wins. For example, "Ciment" followed by "ciment" stores
                    ' only the first line.
                    If sglin.denumireMarfa <> "" Then
                        If Not sglns.ContainsKey(sglin.denumireMarfa.ToLower) Then
                            sglns.Add(sglin.denumireMarfa.ToLower, sglin)
                        End If
                    End If
                End If

                ix += 1
            Next
        Else
            ' Multiple matches are joined with newlines, so two nodes "A" and "B" give "A", a
            ' newline, then "B".
            For Each snod As XmlNode In nodes
                vals = vals & If(vals <> "", Environment.NewLine, "") & snod.InnerText.Trim
            Next
            ' An absent or empty value leaves the control's current value untouched.
            If vals <> "" Then
                ' Any parse or assignment error is swallowed, leaving the control unchanged. The
                ' match is on the exact type name, so a control of a derived type falls through
                ' and receives nothing.
                Try
                    Select Case input.GetType().Name
                        Case "CheckBox"
                            ' vals is already non-empty here, so the box is checked whenever the
                            ' attribute is present with any text.
                            input.Checked = vals <> ""
                        Case "TextBox"
                            input.Text = vals
                        Case "ComboBox"
                            input.SelectedValue = vals
                        Case "NumericUpDown"
                            ' Decimal.Parse uses default number styles with nfi, and a value
                            ' outside the control's range throws into the empty Catch.
                            input.Value = Decimal.Parse(vals, nfi)
                        Case "DateTimePicker"
                            ' Only a 10-character yyyy-MM-dd value is applied; a longer value,
                            ' such as one with a time part, is ignored.
                            If vals.Length = 10 Then
                                input.Value = Date.ParseExact(vals, "yyyy-MM-dd", nfi)
                            End If
                    End Select
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when every checked field is valid. Along the way it updates visibility,
    ''' enabled states, the totals, the suggestion cache and VerifyRez.
    ''' </summary>
    Private Function recalcul() As Boolean
        ' Until loaded is set, nothing is changed and False is returned. A Yes answer on closing
        ' therefore keeps the dialog open.
        If Not loaded Then Return False
        ' The previous-notification grid, its label and its add button are shown only for the
        ' listed operation types.
        DataGridView1.Visible = Array.IndexOf(New String() {"10", "12", "14", "20", "22", "24"}, codTipOperatiune.SelectedValue) >= 0
        Label5.Visible = DataGridView1.Visible
        btnAddnotificareAnterioara.Visible = DataGridView1.Visible

        ' The start location's PTF code is cleared unless the operation type is listed.
        If (Array.IndexOf(New String() {"10", "12", "14", "40", "60"}, codTipOperatiune.SelectedValue) = -1) Then
            StartcodPtf.SelectedValue = ""
        End If

        ' The start customs office is kept only for type "40".
        If (Array.IndexOf(New String() {"40"}, codTipOperatiune.SelectedValue) = -1) Then
            StartcodBirouVamal.SelectedValue = ""
        End If

        ' Precedence among the three start selectors is PTF, then customs office, then county. The
        ' first non-empty one wins, and the others are cleared and disabled. For example, with
        ' type "40" and both PTF and office set, the PTF stays and the office is cleared. Setting
        ' SelectedValue here can raise SelectedIndexChanged and re-enter recalcul through
        ' control_CheckedChanged.
        If (StartcodPtf.SelectedValue <> "") Then
            StartcodBirouVamal.SelectedValue = ""
            StartcodBirouVamal.Enabled = False

            StartcodJudet.SelectedValue = ""
            StartcodJudet.Enabled = False
        ElseIf (StartcodBirouVamal.SelectedValue <> "") Then

            StartcodPtf.SelectedValue = ""
            StartcodPtf.Enabled = False

            StartcodJudet.SelectedValue = ""
            StartcodJudet.Enabled = False
        ElseIf (StartcodJudet.SelectedValue <> "") Then
            StartcodPtf.SelectedValue = ""
            StartcodPtf.Enabled = False

            StartcodBirouVamal.SelectedValue = ""
            StartcodBirouVamal.Enabled = False
        Else
            StartcodPtf.Enabled = True
            StartcodBirouVamal.Enabled = True
            StartcodJudet.Enabled = True
        End If

        ' The street-address fields are editable only while the county selector is enabled,
        ' meaning county is chosen or nothing is chosen.
        StartdenumireLocalitate.Enabled = StartcodJudet.Enabled
        StartdenumireStrada.Enabled = StartcodJudet.Enabled
        StartcodPostal.Enabled = StartcodJudet.Enabled
        Startnumar.Enabled = StartcodJudet.Enabled
        Startbloc.Enabled = StartcodJudet.Enabled
        Startscara.Enabled = StartcodJudet.Enabled
        Startetaj.Enabled = StartcodJudet.Enabled
        Startapartament.Enabled = StartcodJudet.Enabled
        StartalteInfo.Enabled = StartcodJudet.Enabled


        ' The final-location rules mirror the start ones, with different operation-type lists and
        ' "50" for the customs office.
        If (Array.IndexOf(New String() {"10", "20", "22", "24", "50", "70"}, codTipOperatiune.SelectedValue) = -1) Then
            FinalcodPtf.SelectedValue = ""
        End If

        If (Array.IndexOf(New String() {"50"}, codTipOperatiune.SelectedValue) = -1) Then
            FinalcodBirouVamal.SelectedValue = ""
        End If

        If (FinalcodPtf.SelectedValue <> "") Then
            FinalcodBirouVamal.SelectedValue = ""
            FinalcodBirouVamal.Enabled = False

            FinalcodJudet.SelectedValue = ""
            FinalcodJudet.Enabled = False
        ElseIf (FinalcodBirouVamal.SelectedValue <> "") Then

            FinalcodPtf.SelectedValue = ""
            FinalcodPtf.Enabled = False

            FinalcodJudet.SelectedValue = ""
            FinalcodJudet.Enabled = False
        ElseIf (FinalcodJudet.SelectedValue <> "") Then
            FinalcodPtf.SelectedValue = ""
            FinalcodPtf.Enabled = False

            FinalcodBirouVamal.SelectedValue = ""
            FinalcodBirouVamal.Enabled = False
        Else
            FinalcodPtf.Enabled = True
            FinalcodBirouVamal.Enabled = True
            FinalcodJudet.Enabled = True
        End If

        FinaldenumireLocalitate.Enabled = FinalcodJudet.Enabled
        FinaldenumireStrada.Enabled = FinalcodJudet.Enabled
        FinalcodPostal.Enabled = FinalcodJudet.Enabled
        Finalnumar.Enabled = FinalcodJudet.Enabled
        Finalbloc.Enabled = FinalcodJudet.Enabled
        Finalscara.Enabled = FinalcodJudet.Enabled
        Finaletaj.Enabled = FinalcodJudet.Enabled
        Finalapartament.Enabled = FinalcodJudet.Enabled
        FinalalteInfo.Enabled = FinalcodJudet.Enabled

        ' mycui is recomputed on every run and is nonzero only when Form1.pr.verif_cif accepts the
        ' text. In that case all non-digits are stripped, so "RO 123" becomes 123.
        mycui = 0
        Dim cui As String = codDeclarant.Text
        If Form1.pr.verif_cif(cui) Then
            mycui = Long.Parse(Regex.Replace(cui, "[^\d]", ""))
        End If


        ' The background lookup starts only when the code differs from sgcui, the code seen on the
        ' previous run. It receives an array holding Form1.pr.
        If (mycui > 0) Then
            If (mycui <> sgcui) Then
                Dim bw As New System.ComponentModel.BackgroundWorker
                AddHandler bw.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf sugestii_bw)
                bw.RunWorkerAsync(New proces() {Form1.pr})
            End If
        Else
            sglns.Clear()
        End If
        ' sgcui is recorded after the comparison, so an unchanged code never restarts the lookup.
        sgcui = mycui

        ' Sums the cell text that map wrote with F2 and nfi, parsing each value as Decimal and
        ' adding it to a Double. For example, rows of 10.50 and 2.25 give a total of 12.75.
        Dim gb As Double = 0 'greutate bruta totala
        Dim vf As Double = 0 'vaoare leu faara tva totala
        For i = 0 To DataGridView3.Rows.Count - 1
            With DataGridView3.Rows(i)
                gb += Decimal.Parse(.Cells("col_greutateBruta").Value, nfi)
                vf += Decimal.Parse(.Cells("col_valoareLeiFaraTva").Value, nfi)
            End With
        Next
        GreutateBrutaTotala.Text = gb.ToString("F2", nfi)
        ValoareLeiTotala.Text = vf.ToString("F2", nfi)


        ' Each checkfield returns either "" or a bullet line. Concatenating them keeps failures in
        ' form order, so invalid stays empty only when every field passes.
        Dim invalid As String = checkfield(codDeclarant, "Identificare > Cod declarant") &
                          checkfield(corectieUIT, "Identificare > Corecție pentru UIT") &
                          checkfield(partenerComercialcodTara, "Identificare > Țară partener") &
                          checkfield(partenerComercialcod, "Identificare > Cod partener") &
                          checkfield(partenerComercialdenumire, "Identificare > Denumire partener") &
                          checkfield(codTaraOrgTransport, "Identificare > Țară transportator") &
                          checkfield(codOrgTransport, "Identificare > Cod transportator") &
                          checkfield(denumireOrgTransport, "Identificare > Denumire transportator") &
                          checkfield(nrVehicul, "Identificare > Nr. vehicul") &
                          checkfield(nrRemorca1, "Identificare > Nr. remorcă 1") &
                          checkfield(nrRemorca2, "Identificare > Nr. remorcă 2") &
                          checkfield(dataTransport, "Identificare > Data începerii") &
                          checkfield(DataGridView2, "Identificare > Documente transport") &
                          checkfield(StartTraseu, "Traseu > Start") &
                          checkfield(FinalTraseu, "Traseu > Final") &
                          checkfield(StartdenumireLocalitate, "Traseu > Start > Localitate") &
                          checkfield(StartdenumireStrada, "Traseu > Start > Stradă") &
                          checkfield(StartcodPostal, "Traseu > Start > Cod poștal") &
                          checkfield(FinaldenumireLocalitate, "Traseu > Final > Localitate") &
                          checkfield(FinaldenumireStrada, "Traseu > Final > Stradă") &
                          checkfield(FinalcodPostal, "Traseu > Final > Cod poștal") &
                          checkfield(DataGridView3, "Articole")

        ' Export is possible only while the form is fully valid.
        btnExportXML.Enabled = invalid = ""

        If invalid = "" Then
            VerifyRez.Text = "Formularul este completat corect."
            VerifyRez.ForeColor = Color.DarkGreen
        Else
            VerifyRez.Text = "Următoarele câmpuri nu au fost completate corect:  " & Environment.NewLine & invalid
            VerifyRez.ForeColor = Color.Red
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Calls fld_TextChanged directly with EventArgs.Empty and treats its Boolean result as field
    ''' validity. The return value is a String typed as Object.
    ''' </summary>
    Private Function checkfield(field As Object, nume As String) As Object
        If fld_TextChanged(field, EventArgs.Empty) Then
            Return ""
        Else
            Return " ● " & nume & Environment.NewLine
        End If
    End Function

    ''' <summary>
    ''' One handler covers the tab change, the operation type and the six route selectors.
    ''' recalcul's result is ignored here; only its side effects matter.
    ''' </summary>
    Private Sub control_CheckedChanged(sender As Object, e As EventArgs) Handles DotNetBarTabcontrol1.SelectedIndexChanged, codTipOperatiune.SelectedIndexChanged, StartcodBirouVamal.SelectedIndexChanged, StartcodPtf.SelectedIndexChanged, StartcodJudet.SelectedIndexChanged, FinalcodJudet.SelectedIndexChanged, FinalcodBirouVamal.SelectedIndexChanged, FinalcodPtf.SelectedIndexChanged
        recalcul()
    End Sub

End Class
