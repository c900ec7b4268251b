' Handles the invoice menus of the main form. Each handler works either on the invoice that was
' clicked (myClickFa) or on the current list, reading and writing the "fa" MongoDB collection
' through pr.db. Most handlers then call showtabel(False) to redraw. Bulk actions query the
' collection again with myFiltersFa, mySortFa and pr.myLimit, which their confirmation messages
' describe as the files visible in the list. Status changes replace the whole stored document,
' while the nou and hide flags are changed with single-field updates. Importing files and printing
' run on BackgroundWorker threads.
Imports IO = System.IO
Imports System.IO
Imports System.Drawing.Printing
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports System.Linq
Imports System.ComponentModel
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "Facturi acceptate"
    ''' <summary>
    ''' Shows a drag-and-drop hint first, then lets the user pick one or more XML files. The paths
    ''' go to pr.bg_drag on a worker thread with the argument array {list, False, "fa"}, and
    ''' bg_drag_ready runs on completion.
    ''' </summary>
    Private Sub FaAdaugaFisiere_Click(sender As System.Object, e As System.EventArgs) Handles FaAdaugaFisiere.Click
        MessageBox.Show("Puteți adăuga fișiere mai simplu, prin drag & drop peste fereastra BelriLix", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Dim my As New OpenFileDialog()
        my.CheckFileExists = True
        my.CheckPathExists = True
        my.Multiselect = True
        my.Filter = "Fișiere XML|*.xml"
        my.Title = "Adaugă fișiere facturi"
        ' If the dialog is cancelled, nothing is started.
        If my.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim mylist As New List(Of String)
            mylist.AddRange(my.FileNames)

            Dim bg As New BackgroundWorker
            AddHandler bg.DoWork, AddressOf pr.bg_drag
            AddHandler bg.RunWorkerCompleted, AddressOf bg_drag_ready
            bg.RunWorkerAsync(New Object() {mylist, False, "fa"})
        End If
    End Sub

    ''' <summary>
    ''' One handler serves three menu items, chosen by the sender's Name. Whichever item is used,
    ''' the stored invoice is then marked with nou = False.
    ''' </summary>
    Private Sub FaDeschideZIP_Click(sender As System.Object, e As System.EventArgs) Handles FaDeschideZIP.Click, FaDeschidePDF.Click, FaDeschideXML.Click
        Dim cl As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
        Select Case sender.Name
            Case "FaDeschidePDF"
                Dim ex As New exml(myClickFa.file_XML, pr.db)
                ex.myFa = myClickFa
                ' The PDF is built in pr.outfolder(False) using the fa_filename() base name plus
                ' "_factura.pdf". It is opened with the default program only if the file exists,
                ' so a failed build simply opens nothing.
                Dim filename = pr.outfolder(False) & fa_filename() & "_factura.pdf"
                ex.buildFacturaPDF(filename)
                If IO.File.Exists(filename) Then
                    Process.Start(filename)
                End If
                'build factura
            Case "FaDeschideXML"
                ' The XML and ZIP are passed to pr.openfileObjectId by their stored ObjectIds,
                ' together with a file name built from the same base name.
                pr.openfileObjectId(myClickFa.file_XML, fa_filename() & ".xml")
            Case "FaDeschideZIP"
                pr.openfileObjectId(myClickFa.file_ZIP, fa_filename() & ".zip")

        End Select

        ' Only the database field changes here. myClickFa.nou keeps its old value in memory and
        ' the grid is not redrawn.
        cl.UpdateOne(Builders(Of proces.oFa).Filter.Eq("_id", myClickFa._id),
                     Builders(Of proces.oFa).Update.Set("nou", False))
    End Sub

    ''' <summary>
    ''' Status 12 is moved straight to 3 with the "Așteaptă transmiterea" text, and the whole
    ''' document is replaced. Any other status opens Dialog24 for this invoice instead.
    ''' </summary>
    Private Sub FaIgnoraVerificarea_Click(sender As System.Object, e As System.EventArgs) Handles FaIgnoraVerificarea.Click
        If myClickFa.stare_tip = 12 Then
            myClickFa.stare_tip = 3
            myClickFa.stare_text = "Așteaptă transmiterea"
            pr.db.GetCollection(Of proces.oFa)("fa").ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", myClickFa._id), myClickFa)
        Else
            Dim d As New Dialog24
            d.myFa = myClickFa
            d.ShowDialog()
        End If
    End Sub

    Private Sub faMarcheazaCaNou_Click(sender As System.Object, e As System.EventArgs) Handles FaMarcheazaCaNou.Click
        ' The in-memory object is updated first, so it matches what is stored.
        myClickFa.nou = Not myClickFa.nou
        ' A single-field Set writes only the toggled flag, so the other stored fields are left as
        ' they are.
        pr.db.GetCollection(Of proces.oFa)("fa").UpdateOne(Builders(Of proces.oFa).Filter.Eq("_id", myClickFa._id),
                                                           Builders(Of proces.oFa).Update.Set("nou", myClickFa.nou))
        showtabel(False)
    End Sub

    Private Sub faModifica_Click(sender As System.Object, e As System.EventArgs) Handles FaModifica.Click
        Dim d As New Dialog26
        d.myFa = myClickFa
        d.ShowDialog()
    End Sub

    ''' <summary>
    ''' Differs from faModifica_Click only in setting iscopy to True before the dialog opens.
    ''' </summary>
    Private Sub faCopiazaDatele_Click(sender As System.Object, e As System.EventArgs) Handles FaCopiazaDatele.Click
        Dim d As New Dialog26
        d.myFa = myClickFa
        d.iscopy = True
        d.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens Dialog26 without assigning myFa, unlike the edit and copy handlers.
    ''' </summary>
    Private Sub faCompuneFactura_Click(sender As System.Object, e As System.EventArgs) Handles FaCompuneFactura.Click
        Dim d As New Dialog26
        d.ShowDialog()
    End Sub

    Private Sub faCompuneTr_Click(sender As System.Object, e As System.EventArgs) Handles FaCompuneTr.Click
        Dim d As New Dialog27
        d.myFa = myClickFa
        d.ShowDialog()
    End Sub

    ''' <summary>
    ''' Builds the base name shared by the PDF, XML and ZIP outputs. It joins, with single spaces:
    ''' the firm and the invoice id (both passed through pr.str_firma), the CUI, the invoice date
    ''' converted with toRomanianTime as yyyy-MM-dd, and the ObjectId text. For example, the parts
    ''' "A", "123", "F1", the date and the id give "A 123 F1 &lt;yyyy-MM-dd&gt; &lt;id&gt;".
    ''' </summary>
    Private Function fa_filename()
        Return pr.str_firma(myClickFa.firma) & " " & myClickFa.cui & " " & pr.str_firma(myClickFa.fact_id) & " " & myClickFa.fact_data.toRomanianTime.ToString("yyyy-MM-dd") & " " & myClickFa._id.ToString.Replace("?", "")
    End Function

    Private Sub fabtninstrumente_Click(sender As System.Object, e As System.EventArgs) Handles fabtninstrumente.Click
        ' Point(0, Height) is in the button's own coordinates, so the tools menu opens just below
        ' its bottom-left corner.
        faMenuInstrumente.Show(fabtninstrumente, New Point(0, fabtninstrumente.Height))
    End Sub

    ''' <summary>
    ''' Blocks deletion only when all of these hold: the invoice has both XML and ZIP objects
    ''' (neither equal to pr.Object0), its status is 20 or 21, and it is the only document with its
    ''' cui and recip_id pair. Otherwise the user is asked to confirm and the invoice goes to
    ''' pr.fa_sterge.
    ''' </summary>
    Private Sub faSterge_Click(sender As System.Object, e As System.EventArgs) Handles FaSterge.Click
        Dim cl As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")

        If myClickFa.file_XML <> pr.Object0 AndAlso myClickFa.file_ZIP <> pr.Object0 AndAlso (myClickFa.stare_tip = 20 Or myClickFa.stare_tip = 21) Then
            'sa verifica daca e ultima factura
            If cl.CountDocuments(Builders(Of proces.oFa).Filter.And(Builders(Of proces.oFa).Filter.Eq("cui", myClickFa.cui), Builders(Of proces.oFa).Filter.Eq("recip_id", myClickFa.recip_id))) = 1 Then
                pr.probleme("Factura nu poate fi ștearsă deoarece este unică și transmisă cu succes.")
                Exit Sub
            End If
        End If

        If MessageBox.Show("Șterge definitiv fișierul Factură?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            pr.fa_sterge(myClickFa)
            showtabel(False)
        End If
    End Sub

    ''' <summary>
    ''' Puts the invoice back to status 0 with the text "Preluată" and records pr.myUsername in usn,
    ''' then replaces the stored document. The grid is not redrawn.
    ''' </summary>
    Private Sub FaPreia_Click(sender As System.Object, e As System.EventArgs) Handles FaPreia.Click
        With myClickFa
            .stare_tip = 0
            .stare_text = "Preluată"
            .usn = pr.myUsername
        End With
        pr.db.GetCollection(Of proces.oFa)("fa").ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", myClickFa._id), myClickFa)

    End Sub

    Private Sub FaReanalizeaza_Click(sender As System.Object, e As System.EventArgs) Handles FaReanalizeaza.Click
        Dim cl As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
        ' pr.analyse_fa changes myClickFa in place. The replace that follows stores its result, so
        ' the two calls must stay in this order.
        pr.analyse_fa(myClickFa)
        cl.ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", myClickFa._id), myClickFa)
    End Sub
#End Region

#Region "Facturi emise"

    Private Sub faIncearcaDinNou_Click(sender As System.Object, e As System.EventArgs) Handles FaIncearcaDinNou.Click
        fa_retry(myClickFa)
    End Sub

    Private Sub faIncearcaDinNouToate_Click(sender As System.Object, e As System.EventArgs) Handles FaIncearcaDinNouToate.Click
        If MessageBox.Show("Încearcă din nou efectuarea procedurilor întrerupte pentru fișierele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim clfa As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
            Dim myList = clfa.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
            For Each myFa In myList
                ' Only statuses 10, 12, 13, 31 and 32 are retried in bulk. fa_retry also accepts
                ' 2, 3, 4, 5 and 14, but invoices in those states are skipped here.
                If {10, 12, 13, 31, 32}.Contains(myFa.stare_tip) Then
                    fa_retry(myFa)
                End If
            Next

            showtabel(False)
        End If
    End Sub

    ''' <summary>
    ''' Bulk form of the first branch of FaIgnoraVerificarea_Click. Invoices in other statuses are
    ''' left alone and no dialog is shown.
    ''' </summary>
    Private Sub FaContinuaTransmitereaToate_Click(sender As System.Object, e As System.EventArgs) Handles FaContinuaTransmitereaToate.Click
        If MessageBox.Show("Ignoră verificarea și continuă transmiterea pentru fișierele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim clfa As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
            Dim myList = clfa.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
            For Each myFa In myList
                If myFa.stare_tip = 12 Then
                    myFa.stare_tip = 3
                    myFa.stare_text = "Așteaptă transmiterea"
                    clfa.ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", myFa._id), myFa)
                End If
            Next
            showtabel(False)
        End If
    End Sub

    Private Sub faStergeCuErori_Click(sender As System.Object, e As System.EventArgs) Handles FaStergeToateCuErori.Click
        If MessageBox.Show("Șterge definitiv toate facturile cu erori și care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim myList = pr.db.GetCollection(Of proces.oFa)("fa").Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()

            For Each myFa In myList
                ' Deletes statuses 10, 12, 13 and 32. It also deletes status 22 once recip_data
                ' plus 61 days lies in the past in UTC. Example: recip_data 70 days ago plus 61
                ' days is 9 days ago, so the invoice is deleted. Recip_data 30 days ago plus 61
                ' days is 31 days ahead, so it is kept.
                If myFa.stare_tip = 10 Or myFa.stare_tip = 12 Or myFa.stare_tip = 13 Or myFa.stare_tip = 32 _
                    Or (myFa.stare_tip = 22 AndAlso myFa.recip_data.AddDays(61) < Date.UtcNow) Then
                    pr.fa_sterge(myFa)
                End If
            Next
            showtabel(False)
        End If
    End Sub

    Private Sub FaTransmiteEmail_Click(sender As System.Object, e As System.EventArgs) Handles FaTransmiteEmail.Click
        Dim d As New Dialog18
        d.myFa = myClickFa
        d.ShowDialog()
    End Sub

    Private Sub FaTransmiteEmailToate_Click(sender As System.Object, e As System.EventArgs) Handles FaTransmiteEmailToate.Click
        ' Uses the default Dialog18 instance with no invoice assigned, unlike the single-invoice
        ' handler above.
        Dialog18.ShowDialog()
    End Sub

    ''' <summary>
    ''' Maps a status to the state to restart from: 10 to 0, 2 and 12 to 2, 3, 13 and 14 to 3, 4 and
    ''' 31 to 4, and 5 and 32 to 5. The groups that go to 2 and 3 also reset email_fa_id to
    ''' pr.Object0 and email_fa_stare to 0. Any other status sets apel to False, so the object is
    ''' not changed and nothing is written.
    ''' </summary>
    Public Sub fa_retry(myFa As proces.oFa)
        Dim apel As Boolean = True
        Select Case myFa.stare_tip
            Case 10
                myFa.stare_tip = 0
                myFa.stare_text = "Analiză fișier"
            Case 2, 12
                myFa.stare_tip = 2
                myFa.stare_text = "Așteaptă verificarea"
                myFa.email_fa_id = pr.Object0
                myFa.email_fa_stare = 0
            Case 3, 13, 14
                myFa.stare_tip = 3
                myFa.stare_text = "Așteaptă transmiterea"
                myFa.email_fa_id = pr.Object0
                myFa.email_fa_stare = 0
            Case 4, 31
                myFa.stare_tip = 4
                myFa.stare_text = "Așteaptă starea"
            Case 5, 32
                myFa.stare_tip = 5
                myFa.stare_text = "Așteaptă răspuns"
            Case Else
                apel = False
        End Select
        If apel Then
            ' The processing window runs from now to one day later, in local time, and the whole
            ' document is then replaced.
            myFa.time_start = Date.Now
            myFa.time_stop = Date.Now.AddDays(1)
            pr.db.GetCollection(Of proces.oFa)("fa").ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", myFa._id), myFa)
        End If
    End Sub
#End Region

#Region "Comun"
    ''' <summary>
    ''' Both items collect the ids of the listed documents and set nou with one UpdateMany. They
    ''' differ only in writing True or False.
    ''' </summary>
    Private Sub faMarcheazaLista_Click(sender As System.Object, e As System.EventArgs) Handles FaMarcheazaNouLista.Click, FaMarcheazaVazutLista.Click
        Dim clfa As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
        Select Case sender.Name
            Case "FaMarcheazaNouLista"
                Dim myIdList As New List(Of ObjectId)
                Dim myList = clfa.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
                For Each myFa In myList
                    myIdList.Add(myFa._id)
                Next
                ' If the query returns no documents, the In filter gets an empty id list and
                ' matches nothing.
                clfa.UpdateMany(Builders(Of proces.oFa).Filter.In("_id", myIdList),
                         Builders(Of proces.oFa).Update.Set("nou", True))
            Case "FaMarcheazaVazutLista"
                Dim myIdList As New List(Of ObjectId)
                Dim myList = clfa.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
                For Each myFa In myList
                    myIdList.Add(myFa._id)
                Next
                clfa.UpdateMany(Builders(Of proces.oFa).Filter.In("_id", myIdList),
                         Builders(Of proces.oFa).Update.Set("nou", False))
        End Select

        showtabel(False)
    End Sub

    ''' <summary>
    ''' The "Lista" items change only the documents returned by the current filter. The "Toate"
    ''' items ask first, then set hide on every document in the collection through Filter.Empty.
    ''' </summary>
    Private Sub faAscundeLista_Click(sender As System.Object, e As System.EventArgs) Handles FaAscundeLista.Click, FaAscundeToate.Click, FaArataLista.Click, FaArataToate.Click
        Dim clfa As IMongoCollection(Of proces.oFa) = pr.db.GetCollection(Of proces.oFa)("fa")
        Select Case sender.Name
            Case "FaAscundeLista"
                Dim myIdList As New List(Of ObjectId)
                Dim myList = clfa.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
                For Each myFa In myList
                    myIdList.Add(myFa._id)
                Next
                clfa.UpdateMany(Builders(Of proces.oFa).Filter.In("_id", myIdList),
                         Builders(Of proces.oFa).Update.Set("hide", True))

            Case "FaAscundeToate"
                If MessageBox.Show("Ascunde toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    clfa.UpdateMany(Builders(Of proces.oFa).Filter.Empty,
                         Builders(Of proces.oFa).Update.Set("hide", True))
                End If
            Case "FaArataLista"
                Dim myIdList As New List(Of ObjectId)
                Dim myList = clfa.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
                For Each myFa In myList
                    myIdList.Add(myFa._id)
                Next
                clfa.UpdateMany(Builders(Of proces.oFa).Filter.In("_id", myIdList),
                         Builders(Of proces.oFa).Update.Set("hide", False))
            Case "FaArataToate"
                If MessageBox.Show("Arată toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    clfa.UpdateMany(Builders(Of proces.oFa).Filter.Empty,
                         Builders(Of proces.oFa).Update.Set("hide", False))
                End If
        End Select

        showtabel(False)
    End Sub

    Private Sub FaTiparesteToate_Click(sender As System.Object, e As System.EventArgs) Handles FaTiparesteToate.Click
        If MessageBox.Show("Tipărește toate facturile care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' The button stays disabled until FaTiparesteToate_ready runs, so a second print run
            ' cannot be started while one is in progress.
            FaTiparesteToate.Enabled = False
            Dim bw As New BackgroundWorker
            AddHandler bw.DoWork, AddressOf FaTiparesteToate_bw
            AddHandler bw.RunWorkerCompleted, AddressOf FaTiparesteToate_ready
            bw.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It queries the list itself and calls pr.print_factura for each
    ''' invoice in sort order. An exception stops the loop and reaches the completion handler as
    ''' e.Error.
    ''' </summary>
    Private Sub FaTiparesteToate_bw(sender As Object, e As DoWorkEventArgs)
        Dim myList = pr.db.GetCollection(Of proces.oFa)("fa").Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()

        For Each myFa In myList
            pr.print_factura(myFa)
        Next
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted is raised on the UI thread, so the button can be re-enabled here. A
    ''' failure is reported through pr.probleme with the exception message.
    ''' </summary>
    Private Sub FaTiparesteToate_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        FaTiparesteToate.Enabled = True
        If e.Error IsNot Nothing Then
            pr.probleme("Tipărirea facturilor a fost întreruptă: " & e.Error.Message)
        End If
    End Sub

    Private Sub faVizibilitate_Click(sender As System.Object, e As System.EventArgs) Handles FaVizibilitate.Click
        ' Same pattern as faMarcheazaCaNou_Click: the in-memory flag is toggled first and then
        ' written as a single field.
        myClickFa.hide = Not myClickFa.hide
        pr.db.GetCollection(Of proces.oFa)("fa").UpdateOne(Builders(Of proces.oFa).Filter.Eq("_id", myClickFa._id),
                                                           Builders(Of proces.oFa).Update.Set("hide", myClickFa.hide))
        showtabel(False)
    End Sub

    Private Sub RaportFacturi_Click(sender As System.Object, e As System.EventArgs) Handles FaRaportFacturi.Click
        Dim d As New Dialog13
        d.tip = "EFA"
        d.ShowDialog()
    End Sub

    Private Sub faContract_Click(sender As Object, e As EventArgs) Handles FaContract.Click
        ' Like the other single-invoice dialogs, Dialog20 is shown modally, so the handler returns
        ' only after it closes.
        Dim d As New Dialog20
        d.myFa = myClickFa
        d.ShowDialog()
    End Sub

    Private Sub FaTransmiteObiectie_Click(sender As Object, e As EventArgs) Handles FaTransmiteObiectie.Click
        Dim d As New Dialog19
        d.myfa = myClickFa
        d.ShowDialog()
    End Sub
#End Region

End Class
