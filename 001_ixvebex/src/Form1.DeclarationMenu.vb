' Drives Form1's hover tooltips, context-menu actions and form closing for the declarations,
' invoices, transports, SPV messages, companies and activities lists. Most actions work on the
' record last clicked in a grid (myClickDe, myClickFa, myClickTr or myClickSp), call a helper on
' pr, and write the changed record back with ReplaceOne keyed by _id. Bulk export and bulk
' re-analysis re-run the list's current filter, sort and pr.myLimit on a BackgroundWorker; their
' buttons stay disabled until the completion handler re-enables them and passes any exception to
' pr.probleme. Closing the form is held back while pr.bgt exists.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports WK.Libraries.BetterFolderBrowserNS
Imports proces
Imports proces.pr

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves six count labels; the sender's Name picks the grid, search box, active
    ''' filter and collection. The tooltip always shows the collection total, then adds the filtered
    ''' count and the number of visible grid rows where those apply.
    ''' </summary>
    Private Sub defsc_MouseHover(sender As Object, e As EventArgs) Handles defsc.MouseHover, fafsc.MouseHover, spfsc.MouseHover, fifsc.MouseHover, trfsc.MouseHover, acfsc.MouseHover
        Dim icount As Long = 0
        Dim ifound As Long = 0
        Dim idata As Integer = 0
        Dim stext As String = ""
        Dim stext0 As String = ""
        Dim stext1 As String = ""
        Select Case sender.Name
            Case "defsc"
                stext = "declarații"
                idata = DataGridView1.Rows.Count
                stext0 = defsearch.Text
                Dim colde As IMongoCollection(Of oDe) = pr.db.GetCollection(Of oDe)("de")
                ifound = colde.CountDocuments(myFiltersDe)
                icount = colde.CountDocuments(Builders(Of oDe).Filter.Empty)
            Case "fafsc"
                stext = "facturi"
                idata = DataGridView4.Rows.Count
                stext0 = fafsearch.Text
                Dim colfa As IMongoCollection(Of oFa) = pr.db.GetCollection(Of oFa)("fa")
                ifound = colfa.CountDocuments(myFiltersFa)
                icount = colfa.CountDocuments(Builders(Of oFa).Filter.Empty)
            Case "trfsc"
                stext = "transporturi"
                idata = DataGridView5.Rows.Count
                stext0 = trfsearch.Text
                Dim coltr As IMongoCollection(Of oTr) = pr.db.GetCollection(Of oTr)("tr")
                ifound = coltr.CountDocuments(myFiltersTr)
                icount = coltr.CountDocuments(Builders(Of oTr).Filter.Empty)
            Case "fifsc"
                stext = "firme"
                idata = DataGridView3.Rows.Count
                stext0 = fifsearch.Text
                Dim colcf As IMongoCollection(Of oCf) = pr.db.GetCollection(Of oCf)("cf")
                ifound = colcf.CountDocuments(myFiltersCf)
                ' For companies, the total leaves out the document whose _id is -1, while the
                ' found count uses myFiltersCf unchanged.
                icount = colcf.CountDocuments(Builders(Of oCf).Filter.Ne(Of Long)("_id", -1))
            Case "spfsc"
                stext = "mesaje SPV"
                idata = DataGridView2.Rows.Count
                stext0 = spfsearch.Text
                Dim colsp As IMongoCollection(Of oSp) = pr.db.GetCollection(Of oSp)("sp")
                ifound = colsp.CountDocuments(myFiltersSp)
                icount = colsp.CountDocuments(Builders(Of oSp).Filter.Empty)
            Case "acfsc"
                stext = "activități"
                idata = DataGridView6.Rows.Count
                stext0 = acfsearch.Text
                Dim colac As IMongoCollection(Of oAc) = pr.db.GetCollection(Of oAc)("ac")
                ifound = colac.CountDocuments(myFiltersAc)
                icount = colac.CountDocuments(Builders(Of oAc).Filter.Empty)
        End Select
        stext1 = "Există " & icount & " " & stext & " disponibile"
        ' Search text longer than 10 characters is cut before the placeholder test, e.g.
        ' "abcdefghijkl" becomes "abcdefghij…". The 8-character placeholder "Caută..." is never
        ' cut, so the comparison below still matches it.
        If stext0.Length > 10 Then stext0 = stext0.Substring(0, 10) & ChrW(&H2026)
        ' With a real search term, the visible rows are compared with the found count. With the
        ' placeholder, they are compared with the total. Example: total 500, found 120, rows 100
        ' gives three lines with a search and, with the placeholder, two lines (500 available, 100
        ' visible).
        If stext0 <> "Caută..." Then
            stext1 = stext1 & Environment.NewLine & "din care " & ifound & " găsite pentru «" & stext0 & "»"
            If idata < ifound Then stext1 = stext1 & Environment.NewLine & "din care " & idata & " vizibile în listă."
        ElseIf idata < icount Then
            stext1 = stext1 & Environment.NewLine & "din care " & idata & " vizibile în listă."

        End If
        ' 15000 ms keeps the multi-line tooltip up for 15 seconds.
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, stext1)
    End Sub

    ''' <summary>
    ''' The Name picks the list noun and the Tag picks the verb: Tag "play" offers to stop sending,
    ''' "pause" offers to start. Any other Tag leaves the verb empty.
    ''' </summary>
    Private Sub btnpp_MouseHover(sender As Object, e As EventArgs) Handles fvpp.MouseHover, tvpp.MouseHover
        Dim s1 As String = ""
        Dim s2 As String = ""
        Select Case sender.Name
            Case "depp"
                s1 = "declarațiilor"
            Case "fvpp"
                s1 = "facturilor"
            Case "tvpp"
                s1 = "transporturilor"
        End Select
        Select Case sender.Tag
            Case "play"
                s2 = "Oprește"
            Case "pause"
                s2 = "Pornește"
        End Select
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, s2 & " transmiterea " & s1)

    End Sub

    ''' <summary>
    ''' Fixed text for each last-update label; a name not listed gets an empty tooltip.
    ''' </summary>
    Private Sub upd_MouseHover(sender As Object, e As EventArgs) Handles spvupd.MouseHover, upd.MouseHover, fiupd.MouseHover, faupd.MouseHover, trupd.MouseHover
        ToolTip1.AutoPopDelay = 15000
        Dim s1 As String = ""
        Select Case sender.name
            Case "upd"
                s1 = "Data ultimei prelucrări a declarațiilor"
            Case "faupd"
                s1 = "Data ultimei actualizări a listei mesajelor din e-Factura"
            Case "trupd"
                s1 = "Data ultimei actualizări a listei mesajelor din e-Transport"
            Case "spvupd"
                s1 = "Data ultimei actualizări a listei mesajelor din SPV"
            Case "fiupd"
                s1 = "Data ultimei verificări Semnal firme la ONRC"
        End Select

        ToolTip1.SetToolTip(sender, s1)
    End Sub

    ''' <summary>
    ''' pr.closing is set on every close attempt. While a background job pr.bgt exists, the close is
    ''' cancelled and cancellation is requested on pr.bgt and, if present, pr.bgt_pr. User settings
    ''' are saved through pr.set_save_user only when no job is present.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        pr.closing = True
        If Not IsNothing(pr.bgt) Then
            e.Cancel = True
            pr.bgt.CancelAsync()
            If Not IsNothing(pr.bgt_pr) Then pr.bgt_pr.CancelAsync()
        Else
            pr.set_save_user()
        End If
    End Sub

    ''' <summary>
    ''' The clicked item picks which stored file id to open and the suffix for the temporary name.
    ''' iObj starts as pr.Object0, so a record without that file opens nothing.
    ''' </summary>
    Private Sub DeschideDeclaratia_Click(sender As Object, e As EventArgs) Handles DeschideDeclaratia.Click, DeschideRecipisa.Click, DeschideXml.Click, DeschideZip.Click, DeschidePDFEditabil.Click
        Dim iObj As ObjectId = pr.Object0
        Dim fext As String = ""
        If sender.Name = "DeschideDeclaratia" Then
            iObj = myClickDe.file_PDF
            fext = "_decl.pdf"
        End If
        If sender.Name = "DeschidePDFEditabil" Then
            iObj = myClickDe.file_edit
            fext = "_decl.edit.pdf"
        End If
        If sender.Name = "DeschideXml" Then
            iObj = myClickDe.file_XML
            fext = "_decl.xml"
        End If
        If sender.Name = "DeschideZip" Then
            iObj = myClickDe.file_ZIP
            fext = "_decl.zip"
        End If
        If sender.Name = "DeschideRecipisa" Then
            iObj = myClickDe.file_recip
            fext = "_recip.pdf"
        End If
        If iObj <> pr.Object0 Then
            Dim s8 As String = pr.str_firma(myClickDe.firma)
            Dim s9 As String = myClickDe.tip
            ' The name is the company name cut to 30 characters, the CUI, the type, luna and the
            ' record id, with "?" removed. For type A4200 with an amef of at least 10 characters,
            ' the type gains "_" plus its first 10, e.g. amef "1234567890AB" gives
            ' "A4200_1234567890".
            If s8.Length > 30 Then s8 = s8.Substring(0, 30)
            If myClickDe.tip = "A4200" AndAlso myClickDe.amef.Length >= 10 Then s9 = s9 & "_" & myClickDe.amef.Substring(0, 10)
            Dim s20 As String = s8 & " " & myClickDe.cui & " " & s9 & " " & myClickDe.luna & " " & myClickDe._id.ToString
            s20 = s20.Replace("?", "")
            pr.openfileObjectId(iObj, s20 & fext)
        End If

    End Sub

    ''' <summary>
    ''' Dispatches on the menu item's name; "TiparestePerechea" prints the declaration and then its
    ''' receipt.
    ''' </summary>
    Private Sub TiparesteDeclaratia_Click(sender As Object, e As EventArgs) Handles TiparesteRecipisa.Click, TiparesteDeclaratia.Click, TiparesteSPV.Click, TiparestePerechea.Click, FaTipareste.Click, TrTipareste.Click
        Select Case sender.name
            Case "TiparesteDeclaratia"
                pr.print_decl(myClickDe)
            Case "TiparesteRecipisa"
                pr.print_recip(myClickDe)
            Case "TiparestePerechea"
                pr.print_decl(myClickDe)
                pr.print_recip(myClickDe)
            Case "TiparesteSPV"
                pr.print_spv(myClickSp)
            Case "FaTipareste"
                pr.print_factura(myClickFa)
            Case "TrTipareste"
                pr.print_transport(myClickTr)
        End Select
    End Sub

    Private Sub IncearcaDinNou_Click(sender As Object, e As EventArgs) Handles IncearcaDinNou.Click
        decl_retry(myClickDe)
    End Sub

    ''' <summary>
    ''' The first two letters of the item's name select the list. The export runs on the UI thread.
    ''' The last element of the returned array is "ok" on success; otherwise that element is shown
    ''' as the problem text.
    ''' </summary>
    Private Sub ExportFisiere_Click(sender As Object, e As EventArgs) Handles SpExport.Click, DeExport.Click, FaExport.Click, TrExport.Click
        Dim fb As New BetterFolderBrowser
        fb.Title = "Alege folderul unde se face export fișiere"
        If fb.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso pr.isfolderpermission(fb.SelectedFolder) Then
            Dim a0() As String = {""}
            Dim tag0 As String = fb.SelectedFolder
            Select Case sender.Name.ToString.Substring(0, 2)
                Case "De"
                    a0 = pr.export_de(myClickDe, , tag0)
                Case "Fa"
                    a0 = pr.export_fa(myClickFa, , tag0)
                Case "Tr"
                    a0 = pr.export_tr(myClickTr, , tag0)
                Case "Sp"
                    a0 = pr.export_sp(myClickSp, , tag0)
            End Select
            If a0(a0.Length - 1) <> "ok" Then
                pr.probleme(a0(a0.Length - 1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' All four bulk-export buttons are disabled so only one bulk export runs at a time. The worker
    ''' gets a two-element array: list prefix and destination folder.
    ''' </summary>
    Private Sub ExportToate_Click(sender As Object, e As EventArgs) Handles SpExportToate.Click, FaExportToate.Click, TrExportToate.Click, DeExportToate.Click
        Dim fb As New BetterFolderBrowser
        fb.Title = "Alege folderul unde se face export fișiere"
        If fb.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso pr.isfolderpermission(fb.SelectedFolder) Then
            DeExportToate.Enabled = False
            FaExportToate.Enabled = False
            SpExportToate.Enabled = False
            TrExportToate.Enabled = False
            Dim itab As String = sender.Name.ToString.Substring(0, 2)
            Dim bw8 As New System.ComponentModel.BackgroundWorker
            AddHandler bw8.DoWork, AddressOf exporttoate_bw
            AddHandler bw8.RunWorkerCompleted, AddressOf exporttoate_ready
            bw8.RunWorkerAsync({itab, fb.SelectedFolder})
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread and re-queries with the same filter, sort and pr.myLimit as the
    ''' grid, so the exported set matches the listed records. Per-record status arrays are not
    ''' checked here; only an exception reaches the completion handler.
    ''' </summary>
    Private Sub exporttoate_bw(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim s00 = CStr(e.Argument(0))
        Dim s01 = CStr(e.Argument(1))
        Select Case s00
            Case "De"
                Dim mylist = pr.db.GetCollection(Of oDe)("de").Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList
                For Each itemDe In mylist
                    pr.export_de(itemDe,, s01)
                Next
            Case "Fa"
                Dim mylist = pr.db.GetCollection(Of oFa)("fa").Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList
                For Each itemFa In mylist
                    pr.export_fa(itemFa,, s01)
                Next
            Case "Tr"
                Dim mylist = pr.db.GetCollection(Of oTr)("tr").Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList
                For Each itemTr In mylist
                    pr.export_tr(itemTr,, s01)
                Next
            Case "Sp"
                Dim mylist = pr.db.GetCollection(Of oSp)("sp").Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
                For Each itemSp In mylist
                    pr.export_sp(itemSp,, s01)
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Runs after the worker ends, whether it succeeded or failed, and restores the four buttons
    ''' before reporting any exception.
    ''' </summary>
    Private Sub exporttoate_ready(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        DeExportToate.Enabled = True
        FaExportToate.Enabled = True
        SpExportToate.Enabled = True
        TrExportToate.Enabled = True
        If e.Error IsNot Nothing Then pr.probleme(e.Error.Message)
    End Sub

    ''' <summary>
    ''' Clears the payment date, the email and SMS message ids and their states, then overwrites the
    ''' whole stored document.
    ''' </summary>
    Private Sub StergeStatusPlati_Click(sender As Object, e As EventArgs) Handles StergeStatusPlati.Click
        With myClickDe
            .pl_data = Nothing
            .email_pl_id = pr.Object0
            .sms_pl_id = pr.Object0
            .email_pl_stare = 0
            .sms_pl_stare = 0
        End With
        pr.db.GetCollection(Of oDe)("de").ReplaceOne(Builders(Of oDe).Filter.Eq("_id", myClickDe._id), myClickDe)
    End Sub
    ''' <summary>
    ''' Analyses once. If stare_tip is not 19 afterwards, it is set to 5 and analysed a second time.
    ''' The record is saved either way.
    ''' </summary>
    Private Sub Reanalizeaza_Click(sender As Object, e As EventArgs) Handles Reanalizeaza.Click
        Dim colde As IMongoCollection(Of oDe) = pr.db.GetCollection(Of oDe)("de")
        pr.analyse_de(myClickDe)
        If myClickDe.stare_tip <> 19 Then
            myClickDe.stare_tip = 5
            pr.analyse_de(myClickDe)
        End If
        colde.ReplaceOne(Builders(Of oDe).Filter.Eq("_id", myClickDe._id), myClickDe)
    End Sub
    Private Sub ReanalizeazaToate_Click(sender As Object, e As EventArgs) Handles ReanalizeazaToate.Click
        If MessageBox.Show("Reanalizează toate declarațiile/recipisele transmise și care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ReanalizeazaToate.Enabled = False
            Dim bw8 As New System.ComponentModel.BackgroundWorker
            AddHandler bw8.DoWork, AddressOf reanalizeazatoate_bw
            AddHandler bw8.RunWorkerCompleted, AddressOf reanalizeazatoate_ready
            bw8.RunWorkerAsync()
        End If
    End Sub
    ''' <summary>
    ''' Only records with stare_tip 19, 20, 21 or 22 are processed. Each goes through the same
    ''' two-pass analysis as the single-record action and is saved one by one, so an exception stops
    ''' the loop with earlier records already saved.
    ''' </summary>
    Private Sub reanalizeazatoate_bw(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim colde As IMongoCollection(Of oDe) = pr.db.GetCollection(Of oDe)("de")
        Dim mylist = colde.Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList
        For Each itemDe In mylist
            If itemDe.stare_tip = 19 Or itemDe.stare_tip = 21 Or itemDe.stare_tip = 20 Or itemDe.stare_tip = 22 Then
                pr.analyse_de(itemDe)
                If itemDe.stare_tip <> 19 Then
                    itemDe.stare_tip = 5
                    pr.analyse_de(itemDe)
                End If
                colde.ReplaceOne(Builders(Of oDe).Filter.Eq("_id", itemDe._id), itemDe)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Re-enables the menu item and reloads the grid through showtabel(False) so the new states are
    ''' shown.
    ''' </summary>
    Private Sub reanalizeazatoate_ready(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ReanalizeazaToate.Enabled = True
        If e.Error IsNot Nothing Then pr.probleme(e.Error.Message)
        showtabel(False)
    End Sub

    ''' <summary>
    ''' The company is looked up with the declaration's cui as its _id. FirstOrDefault yields
    ''' Nothing when none exists, and that is still passed to the dialog.
    ''' </summary>
    Private Sub ModificaFirmaDe_Click(sender As Object, e As EventArgs) Handles ModificaFirmaDe.Click
        Dim mycf As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", myClickDe.cui)).FirstOrDefault
        Dim dc7 As New Dialog7
        dc7.myCf = mycf
        dc7.ShowDialog()
    End Sub

    ''' <summary>
    ''' pr.decl_pregatire changes the record in memory; the ReplaceOne stores the result.
    ''' </summary>
    Private Sub Ignora_Click(sender As Object, e As EventArgs) Handles IgnoraVerificarea.Click
        pr.decl_pregatire(myClickDe)
        pr.db.GetCollection(Of oDe)("de").ReplaceOne(Builders(Of oDe).Filter.Eq("_id", myClickDe._id), myClickDe)
    End Sub

    ''' <summary>
    ''' Marks the record as taken by the current user with stare_tip 0, then stores it.
    ''' </summary>
    Private Sub DePreia_Click(sender As Object, e As EventArgs) Handles DePreia.Click
        With myClickDe
            .stare_tip = 0
            .stare_text = "Preluată"
            .usn = pr.myUsername
        End With
        pr.db.GetCollection(Of oDe)("de").ReplaceOne(Builders(Of oDe).Filter.Eq("_id", myClickDe._id), myClickDe)
    End Sub
    Private Sub VerificareTVA_Click(sender As Object, e As EventArgs) Handles VerificareTVA.Click
        pr.verificaretva(myClickDe)
    End Sub

    Private Sub CopiazaDatele_Click(sender As Object, e As EventArgs) Handles CopiazaDatele.Click
        pr.decl_copy(myClickDe)
    End Sub

    ''' <summary>
    ''' Deletion is refused only when the record has both a PDF and a receipt, has stare_tip 20 or
    ''' 21, and is the only document with its recip_id. Otherwise the user must confirm, after which
    ''' the record is deleted and the grid reloaded.
    ''' </summary>
    Private Sub StergeDecl_Click(sender As Object, e As EventArgs) Handles StergeDecl.Click
        Dim colde As IMongoCollection(Of oDe) = pr.db.GetCollection(Of oDe)("de")
        If myClickDe.file_PDF <> pr.Object0 AndAlso myClickDe.file_recip <> pr.Object0 Then
            If (myClickDe.stare_tip = 20) Or (myClickDe.stare_tip = 21) Then
                If colde.CountDocuments(Builders(Of oDe).Filter.Eq("recip_id", myClickDe.recip_id)) = 1 Then
                    pr.probleme("Perechea declarație + recipisă nu poate fi ștearsă deoarece este unică și transmisă cu succes.")
                    Exit Sub
                End If
            End If
        End If
        If MessageBox.Show("Șterge definitiv declarația / recipisa?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            pr.decl_sterge(myClickDe)
            showtabel(False)
        End If
    End Sub

End Class
