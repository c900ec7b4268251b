' Event handlers on the main form that act on the declaration records in the MongoDB collection
' "de", plus status-bar icons and menu entries that open dialogs. Most bulk actions re-run the
' grid's own query (myFiltersDe, mySortDe, pr.myLimit), so they affect only the records currently
' listed, and then call showtabel(False) to redraw. Retry moves interrupted states back to their
' waiting step, and printing runs on a BackgroundWorker with its menu items disabled until it
' completes. Hide and show set a "hide" flag. The status icons read the "pr" and "up" collections
' to build tooltips, cancel print jobs, or pause and resume a queue.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms.DataGridView

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Toggles a whole-month date term in the search box of whichever tab raised the click. The
    ''' clicked cell in mycell (X as row, Y as column) supplies the date, and the column header
    ''' supplies the field name.
    ''' </summary>
    Private Sub CautaLu_Click(sender As Object, e As EventArgs) Handles DeclCautaLu.Click, SpvCautaLu.Click, FaCautaLu.Click, TrCautaLu.Click, AcCautaLu.Click
        ' Defaults to the declarations tab's search box and grid; the other button names override
        ' both.
        Dim myfiltersearch = defsearch
        Dim mygrid = DataGridView1
        Select Case sender.Name
            Case "FaCautaLu"
                myfiltersearch = fafsearch
                mygrid = DataGridView4
            Case "TrCautaLu"
                myfiltersearch = trfsearch
                mygrid = DataGridView5
            Case "SpvCautaLu"
                myfiltersearch = spfsearch
                mygrid = DataGridView2
            Case "AcCautaLu"
                myfiltersearch = acfsearch
                mygrid = DataGridView6
        End Select

        ' Only the first 10 characters are parsed, so the cell text must begin with a yyyy-MM-dd
        ' date or ParseExact throws.
        Dim dtc = Date.ParseExact(mygrid.Rows(mycell.X).Cells(mycell.Y).Value.ToString.Substring(0, 10),
                                        "yyyy-MM-dd", CultureInfo.InvariantCulture)
        Dim dtp = New Date(dtc.Year, dtc.Month, 1)
        ' Adding one month to the first day and subtracting one day lands on the month's last day.
        ' For example, February in a non-leap year gives days 01 and 28.
        Dim dtu = dtp.AddMonths(1).AddDays(-1)
        ' The term has the form Header="start - end". The identical string is rebuilt on every
        ' click, so a second click on the same month can find it and remove it.
        Dim df As String = mygrid.Columns(mycell.Y).HeaderText + "=""" + dtp.ToString("yyyy-MM-dd") + " - " + dtu.ToString("yyyy-MM-dd") + """"

        ' The placeholder text is cleared first so it is not kept as part of the filter.
        If myfiltersearch.Text = "Caută..." Then myfiltersearch.Text = ""
        ' A term that is already present is removed, which makes the button a toggle. Removal
        ' leaves the spaces around the term in place.
        If myfiltersearch.Text.Contains(df) Then
            myfiltersearch.Text = (myfiltersearch.Text).Replace(df, "")
        Else
            If myfiltersearch.Text <> "" Then myfiltersearch.Text += " "
            myfiltersearch.Text += df
        End If
        ' Calling the LostFocus handler directly applies the edited text as the filter before the
        ' table is refreshed.
        fsearch_LostFocus(myfiltersearch, EventArgs.Empty)
        showtabel(False)
    End Sub

    Private Sub btninstrumente_Click(sender As Object, e As EventArgs) Handles btninstrumente.Click
        ' Opens the tools menu directly below the button.
        MenuInstrumente.Show(btninstrumente, New Point(0, btninstrumente.Height))
    End Sub

    Private Sub FormularePDF_Click(sender As Object, e As EventArgs) Handles FormularePDF.Click
        Dim newpdf = New Dialog16
        newpdf.ShowDialog()
    End Sub

    Private Sub RaportDeclaratiiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RaportDeclartiiToolStripMenuItem.Click
        Dim newDialog13 = New Dialog13 With {.tip = "DEC"}
        newDialog13.ShowDialog()
    End Sub

    Private Sub IncearcaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IncearcaToolStripMenuItem.Click
        If MessageBox.Show("Încearcă din nou efectuarea procedurilor întrerupte sau amânate pentru toate declarațiile care sunt vizibile în listă?",
                           "IxveBex",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' Uses the same filter, sort and limit as the grid, so only the listed declarations
            ' are retried.
            Dim myldeNoDef = pr.db.GetCollection(Of proces.oDe)("de").Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList()
            For Each myDe In myldeNoDef
                decl_retry(myDe)
            Next
            showtabel(False)
        End If

    End Sub

    ''' <summary>
    ''' Maps an interrupted or postponed state code to the waiting state it resumes from and
    ''' reschedules it. Codes that are not listed are left untouched and cause no database write.
    ''' </summary>
    Public Sub decl_retry(ByVal myDe As proces.oDe)
        ' x records whether the state code was recognized.
        Dim x As Boolean = True
        Select Case myDe.stare_tip
            Case 10
                myDe.stare_tip = 0
                myDe.stare_text = "Analiză fișier"
            Case 11
                myDe.stare_tip = 1
                myDe.stare_text = "Așteaptă semnarea"
            ' Codes 2 to 5 map to themselves, so a record that is already waiting only gets its
            ' time window refreshed. For example, 13 or 14 become 3 with its matching wait text.
            Case 2, 12
                myDe.stare_tip = 2
                myDe.stare_text = "Așteaptă verificarea"
            Case 3, 13, 14
                myDe.stare_tip = 3
                myDe.stare_text = "Așteaptă transmiterea"
            Case 4, 31
                myDe.stare_tip = 4
                myDe.stare_text = "Așteaptă starea"
            Case 5, 32
                myDe.stare_tip = 5
                myDe.stare_text = "Așteaptă recipisa"
            Case Else
                x = False
        End Select
        If x Then
            ' Writes only the state fields and the time window, with time_start set to now and
            ' time_stop set one day later, rather than replacing the whole document.
            pr.db.GetCollection(Of proces.oDe)("de").UpdateOne(Builders(Of proces.oDe).Filter.Eq("_id", myDe._id),
                                                               Builders(Of proces.oDe).Update.Set("time_start", Date.Now).Set("time_stop", Date.Now.AddDays(1)).Set("stare_tip", myDe.stare_tip).Set("stare_text", myDe.stare_text))
        End If
    End Sub

    Private Sub TrimitePlatiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListaPlatiToolStripMenuItem.Click
        Dim newplati = New Dialog8 With {.tip = "D"}
        newplati.ShowDialog()
    End Sub


    ''' <summary>
    ''' One handler serves three menu items. The sender's name selects declarations, receipts or
    ''' both, and any item other than the two named ones prints both.
    ''' </summary>
    Private Sub TiparesteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TiparesteToate.Click, TiparesteDeclaratiiToate.Click, TiparesteRecipiseToate.Click
        Dim mys As String = "", decl As Boolean = False, recip As Boolean = False
        Select Case sender.name
            Case "TiparesteDeclaratiiToate"
                decl = True : mys = "declarațiile"
            Case "TiparesteRecipiseToate"
                recip = True : mys = "recipisele"
            Case Else
                mys = "declarațiile și recipisele" : decl = True : recip = True
        End Select

        If MessageBox.Show("Tipărește toate " + mys + " transmise cu succes și care sunt vizibile în listă?",
                           "IxveBex",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' All three print items stay disabled until print_tbl_ready runs, so a second batch
            ' cannot start while one is running.
            TiparesteDeclaratiiToate.Enabled = False
            TiparesteRecipiseToate.Enabled = False
            TiparesteToate.Enabled = False

            Dim ldep As New List(Of proces.oDe)
            Dim myldeNoDef = pr.db.GetCollection(Of proces.oDe)("de").Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList()
            For Each myDe In myldeNoDef
                ' Only records in state 20 or 21 are queued; the confirmation prompt calls these
                ' the successfully transmitted ones.
                If myDe.stare_tip = 20 Or myDe.stare_tip = 21 Then ldep.Add(myDe)
            Next

            Dim bwt As New BackgroundWorker
            AddHandler bwt.DoWork, AddressOf print_tbl_bw
            AddHandler bwt.RunWorkerCompleted, AddressOf print_tbl_ready
            ' The arguments are passed as an object array that print_tbl_bw unpacks by position 0,
            ' 1 and 2, so this order must match.
            bwt.RunWorkerAsync({ldep, decl, recip})
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread and touches no controls. Each record prints its declaration and/or
    ''' receipt only when the matching file id differs from pr.Object0.
    ''' </summary>
    Private Sub print_tbl_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim ldep As List(Of proces.oDe) = e.Argument(0)
        Dim decl As Object = e.Argument(1), recip As Object = e.Argument(2)
        For Each myDe In ldep
            If decl AndAlso myDe.file_PDF <> pr.Object0 Then pr.print_decl(myDe)
            If recip AndAlso myDe.file_recip <> pr.Object0 Then pr.print_recip(myDe)
        Next
    End Sub
    ''' <summary>
    ''' Runs after the worker ends, including on error. It re-enables the menu items and reports any
    ''' exception message through pr.probleme.
    ''' </summary>
    Private Sub print_tbl_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        TiparesteDeclaratiiToate.Enabled = True
        TiparesteRecipiseToate.Enabled = True
        TiparesteToate.Enabled = True
        If e.Error IsNot Nothing Then
            pr.probleme("Tipărirea declarațiilor a fost întreruptă: " & e.Error.Message)
        End If
    End Sub

    ''' <summary>
    ''' The "Lista" variants change only the rows matching the grid's current query. The "Toate"
    ''' variants, after confirmation, change every document in the collection.
    ''' </summary>
    Private Sub AscundeLista_Click(sender As Object, e As EventArgs) Handles AscundeToate.Click, AscundeLista.Click, ArataToate.Click, ArataLista.Click
        Dim coD = pr.db.GetCollection(Of proces.oDe)("de")

        Select Case sender.Name
            Case "AscundeLista"
                ' Ids are collected first so that a single UpdateMany with an In filter covers
                ' exactly the listed rows.
                Dim myldeid As New List(Of ObjectId)
                Dim myldeNoDef = coD.Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList()
                For Each myDe In myldeNoDef
                    myldeid.Add(myDe._id)
                Next
                coD.UpdateMany(Builders(Of proces.oDe).Filter.In("_id", myldeid), Builders(Of proces.oDe).Update.Set("hide", True))
            Case "AscundeToate"
                If MessageBox.Show("Ascunde toate documentele din baza de date?",
                                   "IxveBex",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    coD.UpdateMany(Builders(Of proces.oDe).Filter.Empty, Builders(Of proces.oDe).Update.Set("hide", True))
                End If
            Case "ArataLista"
                Dim myldeid As New List(Of ObjectId)
                Dim myldeNoDef = coD.Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList()
                For Each myDe In myldeNoDef
                    myldeid.Add(myDe._id)
                Next
                coD.UpdateMany(Builders(Of proces.oDe).Filter.In("_id", myldeid), Builders(Of proces.oDe).Update.Set("hide", False))
            Case "ArataToate"
                If MessageBox.Show("Arată toate documentele din baza de date?",
                                   "IxveBex",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    coD.UpdateMany(Builders(Of proces.oDe).Filter.Empty, Builders(Of proces.oDe).Update.Set("hide", False))
                End If

        End Select
        showtabel(False)
    End Sub

    Private Sub Vizibilitate_Click(sender As Object, e As EventArgs) Handles Vizibilitate.Click
        ' Flips the flag of the record held in myClickDe and writes back only that field.
        myClickDe.hide = Not myClickDe.hide
        pr.db.GetCollection(Of proces.oDe)("de").UpdateOne(Builders(Of proces.oDe).Filter.Eq("_id", myClickDe._id),
                                                           Builders(Of proces.oDe).Update.Set("hide", myClickDe.hide))
        showtabel(False)
    End Sub


    Private Sub prico_MouseHover(sender As Object, e As EventArgs) Handles prico.MouseHover
        ' Takes the first print job whose stare_text is a non-empty string and shows that job's
        ' user and text.
        Dim mypr = pr.db.GetCollection(Of proces.oPr)("pr").Find(Builders(Of proces.oPr).Filter.Gt("stare_text", "")).FirstOrDefault
        If Not IsNothing(mypr) Then
            Dim myerr As String = "Eroare tipărire (" + mypr.usn + "): " + mypr.stare_text
            ' The tooltip is attached to the whole status strip and stays visible for 15 seconds.
            ToolTip1.AutoPopDelay = 15000 : ToolTip1.SetToolTip(StatusStrip1, myerr)
        End If
    End Sub

    Private Sub prico_Click(sender As Object, e As EventArgs) Handles prico.Click
        If MessageBox.Show("Anulează tipărirea tuturor documentelor?",
                           "IxveBex",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim bucket = New GridFSBucket(pr.db)
            Dim co = pr.db.GetCollection(Of proces.oPr)("pr")
            ' All print jobs can be cancelled only when pr.NNUsername equals the current user and
            ' pr.modpasiv is below 2. Otherwise only jobs whose usn is the current user are
            ' removed.
            Dim myCanUpdate As Boolean = pr.NNUsername = pr.myUsername AndAlso pr.modpasiv < 2
            Dim filters As FilterDefinition(Of proces.oPr) = Builders(Of proces.oPr).Filter.Empty
            If Not myCanUpdate Then filters = Builders(Of proces.oPr).Filter.Eq("usn", pr.myUsername)
            For Each mypr In co.Find(filters).ToList
                ' The stored PDF in GridFS is deleted only for jobs flagged delete. This happens
                ' before the job records are removed with the same filter.
                If mypr.delete Then bucket.Delete(mypr.file_PDF)
            Next
            co.DeleteMany(filters)
        End If
    End Sub

    Private Sub stico_Click(sender As Object, e As EventArgs) Handles stico.Click
        ' Tag "x" marks passive mode, which opens a dialog instead of the status web page.
        If stico.Tag = "x" Then
            Dialog1.ShowDialog()
        Else
            System.Diagnostics.Process.Start("https://www.status.example/stare/")
        End If
    End Sub

    Private Sub stico_MouseHover(sender As Object, e As EventArgs) Handles stico.MouseHover
        Dim myerr As String = ""

        If stico.Tag = "x" Then
            myerr = "BelriLix rulează Mod Pasiv în toată rețeaua"
        Else
            ' The "up" record with _id "st" holds comma-separated key=value pairs. For example,
            ' "d=E,s=?,f=120" yields an error line for d, an unknown line for s, and 120 formatted
            ' by pr.s2hms for f.
            Dim myStare = pr.db.GetCollection(Of proces.oUp)("up").Find(Builders(Of proces.oUp).Filter.Eq("_id", "st")).FirstOrDefault
            If Not IsNothing(myStare) Then
                Dim myServer = myStare.stare_text.Split({","}, StringSplitOptions.RemoveEmptyEntries)
                myerr = "Stare server ANAF:" + Environment.NewLine
                For Each myItem In myServer
                    Dim myPair = myItem.Split("="c)
                    ' A key that is not listed adds no label but still adds a tab and its value.
                    Select Case myPair(0)
                        Case "d" : myerr += "Declarații"
                        Case "s" : myerr += "Portal SPV"
                        Case "f" : myerr += "e-Factura"
                        Case "t" : myerr += "e-Transport"
                    End Select
                    myerr += vbTab
                    If myPair(1) = "E" Then
                        myerr += "Eroare"
                    ElseIf myPair(1) = "?" Then
                        myerr += "Necunoscut"
                    Else
                        Dim myval As Integer = 0
                        ' A value that fails to parse stays 0 before formatting.
                        Int32.TryParse(myPair(1), myval)
                        myerr += pr.s2hms(myval, False)
                    End If
                    myerr += Environment.NewLine
                Next
            End If
        End If
        ' The tooltip is left unchanged when nothing was built, for example when there is no
        ' status record.
        If myerr <> "" Then
            ToolTip1.AutoPopDelay = 15000 : ToolTip1.SetToolTip(StatusStrip1, myerr)
        End If
    End Sub


    Private Sub TransmiteEmailToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TransmiteEmailToolStripMenuItem.Click
        Dialog10.ShowDialog()
    End Sub


    Private Sub btnpp_Click(sender As Object, e As EventArgs) Handles tvpp.Click, fvpp.Click, depp.Click
        ' The first two letters of the button name ("tv", "fv" or "de") are used as the _id of the
        ' matching record in "up".
        Dim myid = sender.Name.Substring(0, 2)
        Dim coT = pr.db.GetCollection(Of proces.oUp)("up")
        Dim myUp = coT.Find(Builders(Of proces.oUp).Filter.Eq("_id", CStr(myid))).FirstOrDefault
        ' State 21 becomes 20 with the play image and tag "play". Any other state becomes 21 with
        ' the pause image and tag "pause".
        If myUp.stare_tip = 21 Then
            myUp.stare_tip = 20
            sender.Image = My.Resources.aplay
            sender.Tag = "play"
        Else
            myUp.stare_tip = 21
            sender.Image = My.Resources.apause
            sender.Tag = "pause"
        End If
        ' Only stare_tip is written back; the button's image and tag were already updated locally.
        coT.UpdateOne(Builders(Of proces.oUp).Filter.Eq("_id", CStr(myid)),
                      Builders(Of proces.oUp).Update.Set("stare_tip", myUp.stare_tip))

    End Sub


End Class
