' Handles the menu and button actions for records of the "sp" MongoDB collection, acting either on
' the single record held in myClickSp or on the visible list. The list is rebuilt each time from
' myFiltersSp, mySortSp and pr.myLimit, so a list action touches the documents that query returns.
' Single-record actions open files stored in GridFS, set the nou and hide flags, reset payment
' status, re-analyse, retry or delete, and each writes straight back to the collection by _id.
' Most list and visibility actions end with showtabel(False) to redraw the grid. Other items only
' open Dialog8, Dialog9, Dialog11, Dialog12 or Dialog13, first setting fields such as tip, mySp or
' myCf.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Private Sub DeschideDoc_Click(sender As Object, e As EventArgs) Handles DeschideDoc.Click
        Dim coll As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        ' The nou flag is cleared only after openfileObjectId returns, so an exception while
        ' opening leaves the stored flag unchanged.
        pr.openfileObjectId(myClickSp.file_PDF, sp_filename() & "_spv.pdf")
        coll.UpdateOne(Builders(Of proces.oSp).Filter.Eq("_id", myClickSp._id), Builders(Of proces.oSp).Update.Set("nou", False))
    End Sub

    Private Sub DeschideAtasament_Click(sender As Object, e As EventArgs) Handles DeschideAtasament.Click
        pr.openfileObjectId(myClickSp.file_att, sp_filename() & "_doc." & myClickSp.att_ext)
    End Sub

    Private Sub SpvMarcheazaCaNou_Click(sender As Object, e As EventArgs) Handles SpvMarcheazaCaNou.Click
        ' Only the stored nou field changes here; the in-memory myClickSp.nou keeps its old value,
        ' unlike spvVizibilitate, which updates both.
        pr.db.GetCollection(Of proces.oSp)("sp").UpdateOne(Builders(Of proces.oSp).Filter.Eq("_id", myClickSp._id), Builders(Of proces.oSp).Update.Set("nou", True))
    End Sub


    Private Sub SpvReanalizeaza_Click(sender As Object, e As EventArgs) Handles SpvReanalizeaza.Click
        Dim coll As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        ' ReplaceOne must follow analyse_sp, because it writes the whole object as it stands
        ' afterwards, so whatever the analysis set on myClickSp is what gets persisted.
        pr.analyse_sp(myClickSp)
        coll.ReplaceOne(Builders(Of proces.oSp).Filter.Eq("_id", myClickSp._id), myClickSp)
    End Sub

    Private Sub SpvStergeStatusPlati_Click(sender As Object, e As EventArgs) Handles SpvStergeStatusPlati.Click
        ' Resets the payment fields in memory, then replaces the whole document, so every other
        ' field is also overwritten with myClickSp's current values.
        With myClickSp
            .pl_data = Nothing
            .email_pl_id = pr.Object0
            .sms_pl_id = pr.Object0
            .email_pl_stare = 0
            .sms_pl_stare = 0
        End With
        pr.db.GetCollection(Of proces.oSp)("sp").ReplaceOne(Builders(Of proces.oSp).Filter.Eq("_id", myClickSp._id), myClickSp)
    End Sub

    ''' <summary>
    ''' Builds the base file name used by both open actions from firma, cui, the date as yyyy-MM-dd
    ''' after toRomanianTime, the first 30 characters of detalii and _id, joined by spaces, with
    ''' every "?" removed; ending with _id keeps names distinct when the other parts repeat.
    ''' </summary>
    Private Function sp_filename()
        Dim f1 As String = pr.str_firma(myClickSp.firma)
        Dim det1 As String = pr.str_firma(myClickSp.detalii)
        ' A 45-character detalii value keeps characters 0 to 29; one of 30 or fewer is used whole.
        If det1.Length > 30 Then det1 = det1.Substring(0, 30)
        Return (f1 & " " & myClickSp.cui & " " & myClickSp.data.toRomanianTime.ToString("yyyy-MM-dd") & " " & det1 & " " & myClickSp._id.ToString).Replace("?", "")
    End Function

    Private Sub TransmiteEmailSPV_Click(sender As Object, e As EventArgs) Handles TransmiteEmailSPV.Click
        Dim d As New Dialog12
        d.mySp = myClickSp
        d.ShowDialog()
    End Sub

    Private Sub spvSolicitareNoua_Click(sender As Object, e As EventArgs) Handles spvSolicitareNoua.Click
        Dim d As New Dialog11
        ' With myCf set to Nothing the dialog opens without a company, unlike spvAdaugaSolicitari,
        ' which passes the looked-up record.
        d.filters = False
        d.myCf = Nothing
        d.ShowDialog()
    End Sub
    ''' <summary>
    ''' These Dialog13 handlers differ only in the tip code they pass before showing the same
    ''' dialog.
    ''' </summary>
    Private Sub spvMesajeXLS_Click(sender As Object, e As EventArgs) Handles spvMesaje.Click
        Dim d As New Dialog13
        d.tip = "SPV"
        d.ShowDialog()
    End Sub

    Private Sub spvDatorii_Click(sender As Object, e As EventArgs) Handles spvDatorii.Click
        Dim d As New Dialog13
        d.tip = "D"
        d.ShowDialog()
    End Sub
    Private Sub spvCompensari_Click(sender As Object, e As EventArgs) Handles spvCompensari.Click
        Dim d As New Dialog13
        d.tip = "CR"
        d.ShowDialog()
    End Sub

    Private Sub spvExtrazeTrez_Click(sender As Object, e As EventArgs) Handles spvExtraseTrez.Click
        Dim d As New Dialog13
        d.tip = "TREZ"
        d.ShowDialog()
    End Sub

    Private Sub spvBilanturi_Click(sender As Object, e As EventArgs) Handles spvBilanturi.Click
        Dim d As New Dialog13
        d.tip = "BIL"
        d.ShowDialog()
    End Sub

    Private Sub spvNeconcordante_Click(sender As Object, e As EventArgs) Handles spvNeconcordante.Click
        Dim d As New Dialog13
        d.tip = "NEC"
        d.ShowDialog()
    End Sub

    Private Sub spvbtninstrumente_Click(sender As Object, e As EventArgs) Handles spvbtninstrumente.Click
        ' The point is relative to the button, so (0, Height) drops the menu from its bottom-left
        ' corner.
        spvMenuInstrumente.Show(spvbtninstrumente, New Point(0, spvbtninstrumente.Height))
    End Sub

    Private Sub spvSterge_Click(sender As Object, e As EventArgs) Handles StergeSPV.Click
        Dim coll As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        Dim fs As New GridFSBucket(pr.db)
        ' Deletion is refused only when all four checks hold: stare_tip is 20, no other record
        ' shares the anafId, file_PDF is not pr.Object0, and GridFS still holds a file with that
        ' id; failing any one falls through to the confirmation.
        If myClickSp.stare_tip = 20 Then
            ' The count includes this record, so 1 means it is the only one; with two records
            ' sharing an anafId the count is 2 and the guard is skipped.
            If coll.CountDocuments(Builders(Of proces.oSp).Filter.Eq("anafId", myClickSp.anafId)) = 1 Then
                If myClickSp.file_PDF <> pr.Object0 Then
                    If Not IsNothing(fs.Find(Builders(Of GridFSFileInfo).Filter.Eq("_id", myClickSp.file_PDF)).FirstOrDefault) Then
                        pr.probleme("Documentul nu poate fi șters deoarece este unic și descărcat cu succes.")
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Nothing is deleted unless the user answers Yes.
        If MessageBox.Show("Șterge definitiv documentul?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            pr.spv_sterge(myClickSp, True)
            showtabel(False)
        End If
    End Sub

    Private Sub IncearcaDinNouSPV_Click(sender As Object, e As EventArgs) Handles IncearcaDinNouSPV.Click
        spv_retry(myClickSp)
    End Sub

    Private Sub SpvIncearcaDinNou_Click(sender As Object, e As EventArgs) Handles spvIncearcaDinNou.Click
        If MessageBox.Show("Încearcă din nou efectuarea procedurilor întrerupte pentru solicitările care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The visible list is re-queried rather than read from the grid, so at most pr.myLimit
            ' records are retried.
            Dim myList As List(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp").Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
            For Each mySp In myList
                spv_retry(mySp)
            Next
            ' The grid is redrawn once after the loop, not per record.
            showtabel(False)
        End If
    End Sub

    Private Sub SpStergeCuErori_Click(sender As Object, e As EventArgs) Handles SpStergeToateCuErori.Click
        If MessageBox.Show("Șterge definitiv toate mesajele cu erori și care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim myList As List(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp").Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
            For Each mySp In myList
                ' Only records with stare_tip 13, 14 or 22 are deleted; all others in the list are
                ' left alone.
                If mySp.stare_tip = 13 Or mySp.stare_tip = 14 Or mySp.stare_tip = 22 Then pr.spv_sterge(mySp, True)
            Next
            showtabel(False)
        End If
    End Sub

    ''' <summary>
    ''' Maps a failed or waiting state back to the state from which processing restarts: 10 becomes
    ''' 0, 3, 13 and 14 become 3, 5 and 32 become 5, each with its matching stare_text. Any other
    ''' value, for example 20, sets myRetry to False and nothing is written. The record passed in is
    ''' changed in place, so from IncearcaDinNouSPV myClickSp itself holds the new state.
    ''' </summary>
    Sub spv_retry(mySp As proces.oSp)
        Dim myRetry As Boolean = True
        Select Case mySp.stare_tip
            Case 10
                mySp.stare_tip = 0
                mySp.stare_text = "Așteaptă analiza"
            Case 3, 13, 14
                mySp.stare_tip = 3
                mySp.stare_text = "Așteaptă transmiterea"
            Case 5, 32
                mySp.stare_tip = 5
                mySp.stare_text = "Așteaptă mesaj PDF"
            Case Else
                myRetry = False
        End Select
        If myRetry Then
            ' On retry, time_start is cleared and time_stop moved one day ahead of now, and the
            ' whole record is replaced.
            mySp.time_start = Nothing
            mySp.time_stop = Date.Now.AddDays(1)
            pr.db.GetCollection(Of proces.oSp)("sp").ReplaceOne(Builders(Of proces.oSp).Filter.Eq("_id", mySp._id), mySp)
        End If
    End Sub

    Public Sub spvAdaugaSolicitari_Click(sender As Object, e As EventArgs) Handles SpvAdaugaSolicitari.Click
        ' The company is looked up in "cf" by an _id equal to the record's cui; when none is
        ' found, the problem is reported by firma name and no dialog opens.
        Dim myCf As proces.oCf = pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", myClickSp.cui)).FirstOrDefault
        If Not IsNothing(myCf) Then
            Dim d As New Dialog11()
            d.filters = False
            d.myCf = myCf
            d.ShowDialog()
        Else
            pr.probleme("Entitatea " & myClickSp.firma & " nu este definită în Firme")
        End If
    End Sub


    Private Sub spvOrdinDePlata_Click(sender As Object, e As EventArgs) Handles spvOP_tsmenu.Click
        Dim d As New Dialog9
        d.mySp = myClickSp
        d.ShowDialog()
    End Sub

    Private Sub SpvCerereDeCompensare_Click(sender As Object, e As EventArgs) Handles SpvCerereDeCompensare.Click
        Dim d As New Dialog13
        d.mySp = myClickSp
        d.tip = "COM"
        d.ShowDialog()
    End Sub

    Private Sub SpvGenereazaF4109_Click(sender As Object, e As EventArgs) Handles SpvGenereazaF4109.Click
        pr.a4109dinspv(myClickSp)
    End Sub

    Private Sub spvTransmitePlati_Click(sender As Object, e As EventArgs) Handles spvTransmitePlati.Click
        Dim d As New Dialog8
        d.tip = "S"
        d.ShowDialog()
    End Sub

    Private Sub SpvMarcheazaLista_Click(sender As Object, e As EventArgs) Handles SpvMarcheazaNouLista.Click, SpvMarcheazaVazutLista.Click
        Dim myColl As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        ' Both menu items share this handler and are told apart by the control's Name, so renaming
        ' either control stops its branch from running.
        Select Case sender.Name
            Case "SpvMarcheazaNouLista"
                Dim myList1 As New List(Of MongoDB.Bson.ObjectId)
                For Each mySp In myColl.Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
                    myList1.Add(mySp._id)
                Next
                ' If the query returns nothing, the In filter gets an empty id list and matches no
                ' documents.
                myColl.UpdateMany(Builders(Of proces.oSp).Filter.In("_id", myList1), Builders(Of proces.oSp).Update.Set("nou", True))
            Case "SpvMarcheazaVazutLista"
                Dim myList1 As New List(Of MongoDB.Bson.ObjectId)
                For Each mySp In myColl.Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
                    myList1.Add(mySp._id)
                Next
                myColl.UpdateMany(Builders(Of proces.oSp).Filter.In("_id", myList1), Builders(Of proces.oSp).Update.Set("nou", False))
        End Select
        showtabel(False)
    End Sub

    Private Sub spvAscundeLista_Click(sender As Object, e As EventArgs) Handles spvAscundeLista.Click, spvAscundeToate.Click, spvArataLista.Click, spvArataToate.Click
        Dim myColl As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        ' The Lista items act on the visible list without asking, while the Toate items confirm
        ' and then use Filter.Empty over the whole collection; the grid is redrawn even when the
        ' user declines.
        Select Case sender.Name
            Case "spvAscundeLista"
                Dim myList1 As New List(Of MongoDB.Bson.ObjectId)
                For Each mySp In myColl.Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
                    myList1.Add(mySp._id)
                Next
                myColl.UpdateMany(Builders(Of proces.oSp).Filter.In("_id", myList1), Builders(Of proces.oSp).Update.Set("hide", True))
            Case "spvAscundeToate"
                If MessageBox.Show("Ascunde toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    myColl.UpdateMany(Builders(Of proces.oSp).Filter.Empty, Builders(Of proces.oSp).Update.Set("hide", True))
                End If
            Case "spvArataLista"
                Dim myList2 As New List(Of MongoDB.Bson.ObjectId)
                For Each mySp In myColl.Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
                    myList2.Add(mySp._id)
                Next
                myColl.UpdateMany(Builders(Of proces.oSp).Filter.In("_id", myList2), Builders(Of proces.oSp).Update.Set("hide", False))
            Case "spvArataToate"
                If MessageBox.Show("Arată toate documentele din baza de date?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    myColl.UpdateMany(Builders(Of proces.oSp).Filter.Empty, Builders(Of proces.oSp).Update.Set("hide", False))
                End If
        End Select
        showtabel(False)
    End Sub


    Private Sub spvVizibilitate_Click(sender As Object, e As EventArgs) Handles spvVizibilitate.Click
        ' Toggles the flag in memory first and writes that same value, so the local record and the
        ' stored one stay in step.
        myClickSp.hide = Not myClickSp.hide
        pr.db.GetCollection(Of proces.oSp)("sp").UpdateOne(Builders(Of proces.oSp).Filter.Eq("_id", myClickSp._id), Builders(Of proces.oSp).Update.Set("hide", myClickSp.hide))
        showtabel(False)
    End Sub


    Private Sub spvTipareste_Click(sender As Object, e As EventArgs) Handles spvTiparesteToate.Click
        If MessageBox.Show("Tipărește toate documentele care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The button stays disabled until print_tsp_ready runs, so a second batch cannot start
            ' while one is printing.
            spvTiparesteToate.Enabled = False
            Dim mylist As New List(Of proces.oSp)
            For Each mySp In pr.db.GetCollection(Of proces.oSp)("sp").Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList
                ' Only records with stare_tip 20 are queued; the query runs on the UI thread
                ' before the worker starts.
                If mySp.stare_tip = 20 Then mylist.Add(mySp)
            Next

            Dim bw As New System.ComponentModel.BackgroundWorker
            AddHandler bw.DoWork, AddressOf print_tsp_bw
            AddHandler bw.RunWorkerCompleted, AddressOf print_tsp_ready
            bw.RunWorkerAsync(mylist)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and skips records whose file_PDF equals pr.Object0; an exception
    ''' from print_spv ends the loop and reaches print_tsp_ready through e.Error.
    ''' </summary>
    Private Sub print_tsp_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim mylist As List(Of proces.oSp) = e.Argument
        For Each mysp In mylist
            If mysp.file_PDF <> pr.Object0 Then
                pr.print_spv(mysp)
            End If
        Next
    End Sub

    Private Sub print_tsp_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Re-enables the button whether printing finished or failed, and reports only the error
        ' message.
        spvTiparesteToate.Enabled = True
        If e.Error IsNot Nothing Then
            pr.probleme("Tipărirea documentelor SPV a fost întreruptă: " & e.Error.Message)
        End If
    End Sub

    Private Sub spvTransmiteEmailToate_Click(sender As Object, e As EventArgs) Handles spvTransmiteEmailToate.Click
        ' Unlike TransmiteEmailSPV, no mySp is set before the dialog opens.
        Dim d As New Dialog12
        d.ShowDialog()
    End Sub

End Class
