' Fills and edits the declaration form's company, goods and transport-document fields. Each
' company code box triggers a background lookup (cuifirma_load → cuifirma_bw → cuifirma_ready):
' the ANAF VAT register is tried first, then the local "cf" collection, and the result is copied
' into the fields chosen by the lookup's tip letter and the operation type. sugestii_bw rebuilds
' the shared sglns dictionary from up to 100 stored XML declarations, and the denumireMarfa
' handlers search it to show at most five suggestions in DataGridView10. Both background code and
' the UI thread take SyncLock sglns around access to that dictionary. The document and goods
' panels share a row-index convention where -1 means "add a new row" on save.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Partial Public Class Dialog27
    Inherits Form

    Private Sub codOrgTransport_LostFocus(sender As Object, e As EventArgs) Handles codOrgTransport.LostFocus
        ' The lookup runs only when the text differs from the value saved on the previous focus
        ' loss and the country is RO. The saved value is updated on every focus loss, so leaving
        ' the box again without edits does nothing.
        If oldcodOrgTransport <> sender.Text Then
            If codTaraOrgTransport.SelectedValue = "RO" Then
                ' The flag is cleared before the lookup, so it stays False if the lookup fails and
                ' cuifirma_ready never sets it.
                codOrgTransportRadiere = False
                cuifirma_load(sender, "T")
            End If
        End If
        oldcodOrgTransport = sender.Text
    End Sub

    Private Sub cuifirma_load(sender As Object, tip As String)
        Dim d As String = sender.Text
        ' Only codes shorter than 13 characters that pass verif_cif are looked up; other input
        ' leaves the box unchanged and starts no worker.
        If d.Length < 13 AndAlso Form1.pr.verif_cif(d) Then
            ' The gray background marks a pending lookup. cuifirma_ready restores the color on
            ' success, but it returns early on error, so the extra handler below restores it in
            ' that case.
            sender.BackColor = Color.LightGray
            Dim data As New oFi With {.cui = d, .tip = tip}
            Dim bw_cuifirma As New BackgroundWorker
            AddHandler bw_cuifirma.DoWork, AddressOf cuifirma_bw
            AddHandler bw_cuifirma.RunWorkerCompleted, AddressOf cuifirma_ready
            AddHandler bw_cuifirma.RunWorkerCompleted, Sub(o As Object, a As RunWorkerCompletedEventArgs) If a.Error IsNot Nothing Then sender.BackColor = Nothing
            ' The worker gets an array holding pr and the request, and cuifirma_bw reads them back
            ' by index 0 and 1.
            bw_cuifirma.RunWorkerAsync(New Object() {Form1.pr, data})
        End If
    End Sub


    Private Sub adresajl(ByRef pr As proces, ByRef fi As oFi)
        ' Groups 1 to 8 of reo_adres are read as county, locality, street, number, block,
        ' entrance, floor and apartment. If the match fails, none of the address fields are
        ' changed.
        Dim m As Match = pr.reo_adres.Match(fi.adresa)
        If m.Success Then
            ' The county name is normalized by str_dia and searched in jud_en, and the code is
            ' taken from jud_t at the same index. If the name is not found, codJudet keeps its
            ' previous value.
            Dim i As Integer = Array.IndexOf(ex.jud_en, pr.str_dia(m.Groups.Item(1).Value))
            If i >= 0 Then
                fi.codJudet = ex.jud_t(i)
            End If
            If fi.codJudet = "40" Then 'Bucuresti
                fi.denumireLocalitate = "Sector "
            End If
            ' The locality is appended rather than assigned, so for county code "40" group 2
            ' follows the "Sector " prefix; for example a group 2 value of "3" gives "Sector 3".
            fi.denumireLocalitate += m.Groups.Item(2).Value
            fi.denumireStrada = m.Groups.Item(3).Value.Replace("Str. ", "")
            fi.numar = m.Groups.Item(4).Value
            fi.bloc = m.Groups.Item(5).Value
            fi.scara = m.Groups.Item(6).Value
            fi.etaj = m.Groups.Item(7).Value
            fi.apartament = m.Groups.Item(8).Value
        End If
    End Sub

    Private Sub cuifirma_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim pr As proces = e.Argument(0)
        Dim fi As oFi = e.Argument(1)
        ' rez starts as the failure text and is cleared below only when the register returns a
        ' record dated today. Any other outcome leaves a message for the tooltip.
        fi.rez = " Serverul ANAF registru TVA nu funcționează"
        ' All non-digits are stripped, so "RO 123" becomes 123. A code with no digits makes
        ' Long.Parse throw, and that error reaches the completion handlers through e.Error.
        Dim cui As Long = Long.Parse(Regex.Replace(fi.cui, "[^\d]", ""))
        Dim dat As String = Date.Today.ToString("yyyy-MM-dd")
        ' The request body has the form {"cui":123,"data":"yyyy-MM-dd"} with today's date.
        Dim rez As String = pr.get_tva("{""cui"":" & cui & ",""data"":""" & dat & """}", True, True)
        ' A reply that does not look like a JSON object is ignored, and the code goes straight to
        ' the local collection fallback.
        If rez.StartsWith("{") AndAlso rez.EndsWith("}") Then
            Dim JSSerializer As New Web.Script.Serialization.JavaScriptSerializer
            Dim obj As Object = JSSerializer.Deserialize(Of Object)(rez)
            If obj.containskey("found") AndAlso DirectCast(obj("found"), Collections.ICollection).Count > 0 Then
                ' Only the first entry in "found" is used. The company counts as struck off when
                ' its registration state text contains "RADIERE".
                fi.radiere = obj("found")(0)("date_generale")("stare_inregistrare").ToString.Contains("RADIERE")
                Dim db As Object = obj("found")(0)("date_generale")
                If db("data") = dat Then
                    fi.rez = ""
                End If
                ' The name is normalized: "S.R.L." becomes "SRL", "S.A." becomes "SA", ?, * and
                ' double quotes are dropped, double spaces are reduced, and the result is
                ' upper-cased.
                fi.firma = pr.str_diaro(db("denumire").ToString).Replace("S.R.L.", "SRL").Replace("S.A.", "SA").Replace("?", "").Replace("*", "").Replace("""", "").Replace("  ", " ").ToUpper
                fi.adresa = pr.str_diaro(db("adresa").ToString).Replace("MUNICIPIUL ", "").Replace("JUD. ", "")
                ' Proper case is applied first, then every token that mixes digits and letters,
                ' such as "12a" or "B2", is rewritten through pr.upp.
                fi.adresa = StrConv(fi.adresa, vbProperCase)
                fi.adresa = Regex.Replace(fi.adresa, "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf pr.upp)
                adresajl(pr, fi)
                fi.codPostal = db("codPostal").ToString
                ' Postal codes that are not exactly six characters are discarded, so the local
                ' record's value can fill them below.
                If fi.codPostal.Length <> 6 Then fi.codPostal = ""
            End If
        End If
        Dim dbfirme = pr.db.GetCollection(Of proces.oCf)("cf")
        ' The local "cf" collection is keyed by the numeric code and fills only the fields that
        ' the register left empty.
        Dim firma As proces.oCf = dbfirme.Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", cui)).FirstOrDefault
        If Not IsNothing(firma) Then
            If fi.firma = "" Then fi.firma = firma.firma
            If fi.adresa = "" Then
                fi.adresa = firma.adresa
                ' The address is parsed only when it comes from the local record; an address
                ' already parsed from the register is not parsed twice.
                adresajl(pr, fi)
            End If
            If fi.codPostal = "" Then fi.codPostal = firma.cp
            If fi.rez <> "" Then fi.rez += ", datele au fost preluate din BelriLix > Firme"
        ElseIf fi.rez <> "" Then
            fi.rez += " și nu a fost găsită în BelriLix > Firme"
        End If
        ' The code is stored back as digits only, so the box shows for example "123" instead of
        ' "RO 123".
        fi.cui = cui

        e.Result = fi
    End Sub


    Private Sub cuifirma_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then Return
        Dim fi As oFi = e.Result
        Dim s As Object = Nothing
        With fi
            ' tip names the box that started the lookup: "D" for the declarant, "P" for the
            ' trading partner, "T" for the transport organization.
            Select Case .tip
                Case "D"
                    s = codDeclarant
                    codDeclarantRadiere = .radiere
                    codDeclarant.Text = .cui
                    codDeclarant.BackColor = Nothing
                    ' For the listed operation types the declarant's address goes to the Start
                    ' fields; for all other types it goes to the Final fields.
                    Select Case codTipOperatiune.SelectedValue
                        Case "20", "22", "24", "30", "50", "70"
                            StartcodJudet.SelectedValue = .codJudet
                            StartdenumireLocalitate.Text = .denumireLocalitate
                            StartdenumireStrada.Text = .denumireStrada
                            Startnumar.Text = .numar
                            Startbloc.Text = .bloc
                            Startscara.Text = .scara
                            Startetaj.Text = .etaj
                            Startapartament.Text = .apartament
                            StartalteInfo.Text = ""
                            StartcodPostal.Text = .codPostal
                        Case Else
                            FinalcodJudet.SelectedValue = .codJudet
                            FinaldenumireLocalitate.Text = .denumireLocalitate
                            FinaldenumireStrada.Text = .denumireStrada
                            Finalnumar.Text = .numar
                            Finalbloc.Text = .bloc
                            Finalscara.Text = .scara
                            Finaletaj.Text = .etaj
                            Finalapartament.Text = .apartament
                            FinalalteInfo.Text = ""
                            FinalcodPostal.Text = .codPostal
                    End Select
                Case "P"
                    s = partenerComercialcod
                    partenerComercialcodRadiere = .radiere
                    partenerComercialcod.Text = .cui
                    partenerComercialcod.BackColor = Nothing
                    partenerComercialdenumire.Text = .firma
                    ' The partner's address goes to the side opposite the declarant's: Final for
                    ' the listed operation types, Start for the others.
                    Select Case codTipOperatiune.SelectedValue
                        Case "20", "22", "24", "30", "50", "70"
                            FinalcodJudet.SelectedValue = .codJudet
                            FinaldenumireLocalitate.Text = .denumireLocalitate
                            FinaldenumireStrada.Text = .denumireStrada
                            Finalnumar.Text = .numar
                            Finalbloc.Text = .bloc
                            Finalscara.Text = .scara
                            Finaletaj.Text = .etaj
                            Finalapartament.Text = .apartament
                            FinalalteInfo.Text = ""
                            FinalcodPostal.Text = .codPostal
                        Case Else
                            StartcodJudet.SelectedValue = .codJudet
                            StartdenumireLocalitate.Text = .denumireLocalitate
                            StartdenumireStrada.Text = .denumireStrada
                            Startnumar.Text = .numar
                            Startbloc.Text = .bloc
                            Startscara.Text = .scara
                            Startetaj.Text = .etaj
                            Startapartament.Text = .apartament
                            StartalteInfo.Text = ""
                            StartcodPostal.Text = .codPostal
                    End Select
                Case "T"
                    s = codOrgTransport
                    codOrgTransportRadiere = .radiere
                    codOrgTransport.Text = .cui
                    codOrgTransport.BackColor = Nothing
                    denumireOrgTransport.Text = .firma
            End Select
            ' s is the control that started the lookup, so the warning appears beside it for 5000
            ' ms.
            If .rez <> "" Then
                ToolTip1.Show(.rez, s, 5000)
            End If
        End With
        ' recalcul runs after every successful lookup, even when the register failed and the data
        ' came only from the local collection.
        recalcul()
    End Sub


    Private Sub sugestii_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim pr As proces = e.Argument(0)
        Dim bucket As New GridFSBucket(pr.db)
        ' Selects this company's version-2 records whose file_XML id is above minFileXML, newest
        ' first by _id, limited to 100.
        Dim trs As List(Of proces.oTr) = pr.db.GetCollection(Of proces.oTr)("tr").Find(
            Builders(Of proces.oTr).Filter.And(
                Builders(Of proces.oTr).Filter.Eq(Of Long)("cui", mycui),
                    Builders(Of proces.oTr).Filter.Eq(Of Integer)("ver", 2),
                    Builders(Of proces.oTr).Filter.Gt(Of MongoDB.Bson.ObjectId)("file_XML", pr.minFileXML)
                    )).Sort(Builders(Of proces.oTr).Sort.Descending("_id")).Limit(100).ToList
        SyncLock sglns
            ' The dictionary is emptied under the lock, so the suggestion search never reads it
            ' half-cleared.
            sglns.Clear()
        End SyncLock
        For Each trImp As proces.oTr In trs
            Using str As New IO.MemoryStream
                bucket.DownloadToStream(trImp.file_XML, str)
                ' The stream is rewound after the download so the XML can be loaded from its
                ' start.
                str.Position = 0
                Dim xdoc As New Xml.XmlDocument
                xdoc.Load(str)
                rt = xdoc.DocumentElement
                nsmgr = New Xml.XmlNamespaceManager(xdoc.NameTable)
                ' The root element's namespace is bound to the "xsi" prefix, so the XPath given to
                ' map matches elements in the default namespace.
                nsmgr.AddNamespace("xsi", rt.OwnerDocument.DocumentElement.NamespaceURI)
                ' map is called under the same lock that denumireMarfa_TextChanged takes while it
                ' reads sglns.
                SyncLock sglns
                    map("xsi:notificare/xsi:bunuriTransportate", DataGridView10)
                End SyncLock
            End Using
        Next
    End Sub


    Private Sub denumireMarfa_TextChanged(sender As Object, e As EventArgs) Handles denumireMarfa.TextChanged
        ' Changes are ignored unless the box has focus, so text set by code while focus is
        ' elsewhere does not reopen the list.
        If sender.Focused Then
            Dim countFind As Integer = 0
            Dim txt As String = sender.Text.ToString.ToLower
            Dim foundIn As New List(Of String)
            ' Runs of spaces are collapsed to one, so each gap becomes exactly one ".+" in the
            ' regex pass.
            While txt.Contains("  ")
                txt = txt.Replace("  ", " ")
            End While
            DataGridView10.Rows.Clear()
            SyncLock sglns
            For Each pair As KeyValuePair(Of String, oLine) In sglns
                ' First pass is a plain substring match against the key, and it is case-sensitive.
                If pair.Key.Contains(txt) Then
                    foundIn.Add(pair.Key)
                    DataGridView10.Rows.Add()
                    Dim row = DataGridView10.Rows(countFind)
                    row.Cells("col_sgKey").Value = pair.Key
                    row.Cells("col_sgName").Value = pair.Value.denumireMarfa
                    row.Cells("col_sgCodTarifar").Value = pair.Value.codTarifar
                    countFind += 1
                End If
                If countFind = 5 Then GoTo gataCaut
            Next
gataCaut:
            ' The second pass runs only when fewer than five rows were found. Each space becomes
            ' ".+", so "ulei mot" matches "ulei de motor": the words must appear in order and case
            ' is ignored. Keys already listed in foundIn are skipped.
            If countFind < 5 Then
                txt = System.Text.RegularExpressions.Regex.Escape(txt).Replace("\ ", ".+")
                Dim regex As New Regex(txt, RegexOptions.IgnoreCase)
                For Each pair As KeyValuePair(Of String, oLine) In sglns
                    If Not foundIn.Contains(pair.Key) Then
                        If regex.IsMatch(pair.Key) Then
                            DataGridView10.Rows.Add()
                            Dim row = DataGridView10.Rows(countFind)
                            row.Cells("col_sgKey").Value = pair.Key
                            row.Cells("col_sgName").Value = pair.Value.denumireMarfa
                            row.Cells("col_sgCodTarifar").Value = pair.Value.codTarifar
                            countFind += 1
                        End If
                    End If
                    If countFind = 5 Then GoTo finalcautare
                Next
            End If
finalcautare:
            End SyncLock
            DataGridView10.Visible = countFind > 0
            ' Each row is taken as 22 pixels plus 1, so three matches give a height of 67.
            DataGridView10.Size = New Size(DataGridView10.Width, countFind * 22 + 1)
        End If
    End Sub

    Private Sub denumireMarfa_KeyPress(sender As Object, e As KeyEventArgs) Handles denumireMarfa.KeyDown
        If e.KeyCode = (Keys.Enter) Or (e.KeyCode = (Keys.Down)) Then
            If DataGridView10.Rows.Count > 0 Then
                ' Enter or Down picks the first suggestion. Setting Handled stops the key from
                ' reaching the box.
                sugestie_set(0)
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub denumireMarfa_LostFocus(sender As Object, e As EventArgs) Handles denumireMarfa.LostFocus
        If tt IsNot Nothing Then tt.Dispose()
        ' The list is hidden after a 100 ms delay rather than at once, so a click on the grid can
        ' take focus before lftick checks it. Any earlier timer is disposed first.
        tt = New Timer()
        AddHandler tt.Tick, Sub() lftick()
        tt.Enabled = True
        tt.Interval = 100
    End Sub
    Sub lftick()
        ' The timer is disabled on its first tick, so it acts as a one-shot delay.
        tt.Enabled = False
        If Not DataGridView10.Focused Then
            DataGridView10.Visible = False
        End If
    End Sub

    Private Sub DataGridView10_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView10.MouseClick
        Dim ht As DataGridView.HitTestInfo = DataGridView10.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso ht.Type = DataGridViewHitTestType.Cell Then
            sugestie_set(ht.RowIndex)
        End If
    End Sub

    Private Sub sugestie_set(row As Integer)
        ' The key is read from the first cell, and the full line is then taken from sglns rather
        ' than from the grid.
        Dim key As String = DataGridView10.Rows(row).Cells(0).Value
        With sglns(key)
            denumireMarfa.Text = .denumireMarfa
            codTarifar.Text = .codTarifar
            codScopOperatiune.SelectedValue = .codScopOperatiune
            ' If the stored purpose code is not in the list, SelectedValue ends up empty and the
            ' first entry is selected instead.
            If codScopOperatiune.SelectedValue = "" Then codScopOperatiune.SelectedIndex = 0
            cantitate.Value = .cantitate
            codUnitateMasura.SelectedValue = .codUnitateMasura
            greutateNeta.Value = .greutateNeta
            greutateBruta.Value = .greutateBruta
            valoareLeiFaraTva.Value = .valoareLeiFaraTva
            refDeclarantMarfa.Text = .refDeclarant
            ' oldline receives the amounts just loaded; btnAddbunTransportat_Click resets the same
            ' fields to zero.
            oldline.cantitate = .cantitate
            oldline.greutateNeta = .greutateNeta
            oldline.greutateBruta = .greutateBruta
            oldline.valoareLeiFaraTva = .valoareLeiFaraTva
        End With
        DataGridView10.Visible = False
    End Sub

    Private Sub DataGridView2_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView2.MouseClick
        Dim ht As DataGridView.HitTestInfo = DataGridView2.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso ht.Type = DataGridViewHitTestType.Cell Then
            ' The clicked row is kept for the menu's modify and delete actions.
            myClickRow2 = ht.RowIndex
            MenudocumenteTransport.Show(sender, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub btnAdddocumentTransport_Click(sender As Object, e As EventArgs) Handles btnAdddocumentTransport.Click
        tipDocument.SelectedIndex = 0
        observatiiDocument.Text = ""
        numarDocument.Text = ""
        dataDocument.Value = Today
        ' -1 tells the save handler to append a new row instead of overwriting one.
        myClickRow2 = -1
        PaneldocumenteTransport.Visible = True
    End Sub

    Private Sub ModificadocumentTransport_Click(sender As Object, e As EventArgs) Handles ModificadocumentTransport.Click
        With DataGridView2.Rows(myClickRow2)
            tipDocument.SelectedValue = .Cells("col_tipDocument").Value
            observatiiDocument.Text = .Cells("col_observatii").Value
            numarDocument.Text = .Cells("col_numarDocument").Value
            ' The date is parsed with the same "yyyy-MM-dd" format that the save handler writes.
            dataDocument.Value = Date.ParseExact(.Cells("col_dataDocument").Value, "yyyy-MM-dd", nfi)
        End With
        PaneldocumenteTransport.Visible = True
    End Sub

    Private Sub StergedocumentTransport_Click(sender As Object, e As EventArgs) Handles StergedocumentTransport.Click
        DataGridView2.Rows.RemoveAt(myClickRow2)
        ' The return value of fld_TextChanged is ignored here.
        fld_TextChanged(DataGridView2, EventArgs.Empty)
    End Sub

    Private Sub btnSavedocumentTransport_Click(sender As Object, e As EventArgs) Handles btnSavedocumentTransport.Click
        ' Nothing is saved and the panel stays open unless fld_TextChanged returns True.
        If fld_TextChanged(observatiiDocument, EventArgs.Empty) Then
            If myClickRow2 = -1 Then
                ' The new row's index equals the row count taken before Add, so the code below
                ' fills the row just added.
                myClickRow2 = DataGridView2.Rows.Count
                DataGridView2.Rows.Add()
            End If
            With DataGridView2.Rows(myClickRow2)
                .Cells("col_tipDocument").Value = tipDocument.SelectedValue
                ' The display text is read from trd_ro at the index where the selected code
                ' appears in trd_d.
                .Cells("col_tipDocumentText").Value = ex.trd_ro(Array.IndexOf(ex.trd_d, tipDocument.SelectedValue))
                .Cells("col_observatii").Value = observatiiDocument.Text.Trim
                .Cells("col_numarDocument").Value = numarDocument.Text.Trim
                .Cells("col_dataDocument").Value = dataDocument.Value.ToString("yyyy-MM-dd")
            End With
            PaneldocumenteTransport.Visible = False
            fld_TextChanged(DataGridView2, EventArgs.Empty)
        End If
    End Sub

    Private Sub btnCanceldocumentTransport_Click(sender As Object, e As EventArgs) Handles btnCanceldocumentTransport.Click
        ' The panel is hidden without touching the grid or myClickRow2.
        PaneldocumenteTransport.Visible = False
    End Sub

    Private Sub DataGridView3_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView3.MouseClick
        Dim ht As DataGridView.HitTestInfo = DataGridView3.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso ht.Type = DataGridViewHitTestType.Cell Then
            ' The clicked goods row is kept for the goods menu actions.
            myClickRow3 = ht.RowIndex
            MenubunuriTransportate.Show(sender, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub btnAddbunTransportat_Click(sender As Object, e As EventArgs) Handles btnAddbunTransportat.Click
        denumireMarfa.Text = ""
        codTarifar.Text = ""
        cantitate.Value = 0D
        ' A new goods line starts with "H87" as its unit and with every amount at zero.
        codUnitateMasura.SelectedValue = "H87"
        greutateNeta.Value = 0D
        greutateBruta.Value = 0D
        valoareLeiFaraTva.Value = 0D
        refDeclarantMarfa.Text = ""
        With oldline
            .cantitate = 0
            .greutateBruta = 0
            .greutateNeta = 0
            .valoareLeiFaraTva = 0
        End With
        ' -1 marks the goods panel as adding a new line, the same rule used for transport
        ' documents.
        myClickRow3 = -1
        PanelbunuriTransportate.Visible = True
    End Sub
End Class
