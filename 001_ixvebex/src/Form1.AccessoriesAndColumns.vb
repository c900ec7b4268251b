Imports System.Deployment.Application
Imports System.ComponentModel
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports SharpCompress
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports ExcelLibrary
Partial Public Class Form1
    Inherits Form

    Private Sub StergeDeclCuErori_Click(sender As Object, e As EventArgs) Handles StergeToateCuErori.Click, StergeToateInAnaliza.Click
        Dim msg = ""
        If sender.Name = "StergeToateCuErori" Then msg = "declarațiile/recipisele cu erori"
        If sender.Name = "StergeToateInAnaliza" Then msg = "fișierele în curs de analiză sau în așteptarea analizei"
        If MessageBox.Show("Șterge definitiv toate " & msg & " și care sunt vizibile în listă?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' The query reuses myFiltersDe, mySortDe and myLimit, so only records those settings
            ' select are candidates for deletion. Changing any of the three here changes which
            ' declarations get removed.
            Dim myDes = pr.db.GetCollection(Of oDe)("de").Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList
            For Each dee As oDe In myDes
                ' Each button has its own state set: states 10, 11, 12, 13 and 22 count as errors,
                ' and state 0 counts as awaiting analysis. Records in any other state are never
                ' touched.
                If (sender.Name = "StergeToateCuErori" AndAlso (dee.stare_tip = 10 Or dee.stare_tip = 11 Or dee.stare_tip = 12 Or dee.stare_tip = 13 Or dee.stare_tip = 22)) Or (sender.Name = "StergeToateInAnaliza" AndAlso dee.stare_tip = 0) Then
                    pr.decl_sterge(dee)
                End If
            Next
            ' The grid is refreshed once after the whole loop, not after each deletion.
            showtabel(False)
        End If

    End Sub

    Private Sub TransmiteEmail_Click(sender As Object, e As EventArgs) Handles TransmiteEmail.Click
        Call New Dialog10 With {.myDe = myClickDe}.ShowDialog()
    End Sub

    Private Sub OrdinDePlata_Click(sender As Object, e As EventArgs) Handles OP_tsmenu.Click
        Call New Dialog9 With {.myDe = myClickDe}.ShowDialog()

    End Sub

    Private Sub AdaugaSolicitareSPV_Click(sender As Object, e As EventArgs) Handles AdaugaSolicitareSPV.Click
        ' If no cf record matches the clicked declaration's cui, FirstOrDefault returns Nothing
        ' and Dialog11 receives Nothing.
        Dim myCf As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", myClickDe.cui)).FirstOrDefault
        Call New Dialog11 With {.filters = False, .myCf = myCf}.ShowDialog()

    End Sub


    Private Sub ibox_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles ibox.LinkClicked
        ' LinkData is opened with the shell's default handler for that text.
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString)
    End Sub

    Private Sub DeAfisareColoane_Click(sender As Object, e As EventArgs) Handles DeAfisareColoane.Click
        v_decui.Checked = DataGridView1.Columns("decui").Visible
        v_deamef.Checked = DataGridView1.Columns("deamef").Visible
        v_derecip_id.Checked = DataGridView1.Columns("derecip_id").Visible
        v_derecip_data.Checked = DataGridView1.Columns("derecip_data").Visible
        v_deemail_de_stare.Checked = DataGridView1.Columns("deemail_de_stare").Visible
        ' Checkbox v_deopfv controls the column named "deplati", so their names differ.
        v_deopfv.Checked = DataGridView1.Columns("deplati").Visible
        v_deusn.Checked = DataGridView1.Columns("deusn").Visible
        ' This is ticked only when the stored "de" sort is exactly de_id descending, which is what
        ' DeOrdonareImplicita applies.
        DeOrdonareImplicita.Checked = myfsort.ContainsKey("de") AndAlso myfsort("de").col = "de_id" AndAlso myfsort("de").ord = SortOrder.Descending
        MenuTbl.Show(btninstrumente, New Point(0, 22), ToolStripDropDownDirection.BelowRight)

    End Sub

    ''' <summary>
    ''' Every checkbox shares this handler, which reapplies all columns. The state of each column
    ''' follows its checkbox no matter which one was clicked.
    ''' </summary>
    Private Sub TblToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles v_decui.Click, v_derecip_id.Click, v_derecip_data.Click, v_deemail_de_stare.Click, v_deopfv.Click, v_deamef.Click, v_deusn.Click
        DataGridView1.Columns("decui").Visible = v_decui.Checked
        DataGridView1.Columns("deamef").Visible = v_deamef.Checked
        DataGridView1.Columns("derecip_id").Visible = v_derecip_id.Checked
        DataGridView1.Columns("derecip_data").Visible = v_derecip_data.Checked
        DataGridView1.Columns("deemail_de_stare").Visible = v_deemail_de_stare.Checked
        DataGridView1.Columns("deplati").Visible = v_deopfv.Checked
        DataGridView1.Columns("deusn").Visible = v_deusn.Checked

    End Sub

    Private Sub ReseteazaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeReseteazaColoane.Click
        pr.tbl_col("defirma", 120, True)
        pr.tbl_col("decui", 56, False)
        pr.tbl_col("deluna", 50, True)
        pr.tbl_col("detip", 45, True)
        pr.tbl_col("deamef", 130, False)
        pr.tbl_col("destare_text", 318, True)
        pr.tbl_col("derecip_id", 63, False)
        pr.tbl_col("derecip_data", 63, False)
        pr.tbl_col("deemail_de_stare", 50, False)
        pr.tbl_col("deplati", 50, True)
        pr.tbl_col("deusn", 100, False)

        ' The menu is closed explicitly, because item clicks are otherwise kept open by
        ' MenuTbl_Closing.
        MenuTbl.Close()
    End Sub

    Private Sub OrdonareImplicita_Click(sender As Object, e As EventArgs) Handles DeOrdonareImplicita.Click
        Dim columnname = "de_id"
        tbsort_Change(columnname, SortOrder.Descending)
        MenuTbl.Close()
        ' Clearing the text and calling the LostFocus handler runs the same search logic as
        ' leaving the box.
        defsearch.Text = ""
        fsearch_LostFocus(defsearch, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Cancelling ItemClicked closes keeps the drop-down open so several column checkboxes can be
    ''' toggled in one visit. Close() called from code uses a different close reason, so it still
    ''' closes the menu.
    ''' </summary>
    Private Sub MenuTbl_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles MenuTbl.Closing, spvMenuTbl.Closing, faMenuTbl.Closing, TrMenuTbl.Closing, AcMenuTbl.Closing
        If e.CloseReason = ToolStripDropDownCloseReason.ItemClicked Then
            e.Cancel = True
        End If
    End Sub

    Sub pin_MouseHover(sender As Object, e As EventArgs)
        ' The first four characters of the control name are dropped, so names must be longer than
        ' four characters.
        pr.pininfo(sender.name.ToString.Substring(4))
    End Sub


    Private Sub btn_update_Click(sender As Object, e As EventArgs) Handles btn_update.Click
        ' The button caption chooses the action: "Actualizează" runs the update, and any other
        ' caption restarts the application.
        If sender.text = "Actualizează" Then
            ' startupdate runs on the UI thread. The button stays disabled until it returns, which
            ' blocks a second click.
            btn_update.Enabled = False
            pr.startupdate()
            btn_update.Enabled = True
        Else
            Application.Restart()
        End If
    End Sub


    Private Sub Button_SetariAplicatie_Click(sender As Object, e As EventArgs) Handles Button_SetariAplicatie.Click
        Dialog5.ShowDialog()
    End Sub

    Public Sub Button_SeteazaPinToken_Click(sender As Object, e As EventArgs) Handles Button_SeteazaPinToken.Click
        ' The first four characters of the button name are removed before the rest is passed as
        ' mySN.
        Dialog1.mySN = sender.Name.Substring(4)
        Dialog1.ShowDialog()
    End Sub

    Private Sub Button_InregistrareFirma_Click(sender As Object, e As EventArgs) Handles Button_InregistrareFirma.Click
        Call Dialog4.ShowDialog()
    End Sub

    Private Sub Button_Inbox_Click(sender As Object, e As EventArgs) Handles Button_Inbox.Click
        ' The dialog is modeless and owned by this form. The check avoids calling Show on a window
        ' that is already visible.
        If Not Dialog15.Visible Then
            Call Dialog15.Show(Me)
        End If
    End Sub

    Private Sub Button_Outbox_Click(sender As Object, e As EventArgs) Handles Button_Outbox.Click
        If Not Dialog17.Visible Then
            Call Dialog17.Show(Me)
        End If
    End Sub

    Private Sub Button_ManualUtilizare_Click(sender As Object, e As EventArgs) Handles Button_ManualUtilizare.Click
        Process.Start("https://www.manual-aplicatie.example/ghid")
    End Sub


    Private Sub Button_DespreBelriLix_Click(sender As Object, e As EventArgs) Handles Button_DespreBelriLix.Click
        Call Dialog2.ShowDialog()

    End Sub

    Private Sub Button_Dukintegrator_Click(sender As Object, e As EventArgs) Handles Button_Dukintegrator.Click
        pr.dukintegrator()
    End Sub

    Private Sub Button_VerificareD394_Click(sender As Object, e As EventArgs) Handles Button_VerificareD394.Click
        pr.verificaretva(Nothing)
    End Sub

    Private Sub Button_OPFVOnline_Click(sender As Object, e As EventArgs) Handles Button_OPFVOnline.Click
        Process.Start("https://www.ordin-plata.example/opfv/")
    End Sub

    'Adobe PDF optimizer
    Private Sub Button_Optim_Click(sender As Object, e As EventArgs) Handles Button_Optim.Click
        ' The work runs off the UI thread, so the form stays responsive during the one-second
        ' waits.
        Dim myBackgroundWorker = New BackgroundWorker With {.WorkerSupportsCancellation = True}
        AddHandler myBackgroundWorker.DoWork, AddressOf ar_bw
        AddHandler myBackgroundWorker.RunWorkerCompleted, AddressOf ar_ready
        myBackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub ar_bw(sender As Object, e As DoWorkEventArgs)
        Try
            Dim myproc As Process() = {}
            ' One AcroRd32 instance is killed per pass, with a 1 second pause, until none remain.
            ' The registry import then runs with no reader instance open.
            Do
                myproc = Process.GetProcessesByName("AcroRd32")
                If myproc.Length > 0 Then
                    Dim killProcess As Process() = Process.GetProcessesByName("AcroRd32")
                    killProcess(0).Kill()
                    System.Threading.Thread.Sleep(1000)
                End If
            Loop While (myproc.Length <> 0)
            ' Same loop for Acrobat processes.
            Do
                myproc = Process.GetProcessesByName("Acrobat")
                If myproc.Length > 0 Then
                    Dim killProcess As Process() = Process.GetProcessesByName("Acrobat")
                    killProcess(0).Kill()
                    System.Threading.Thread.Sleep(1000)
                End If
            Loop While (myproc.Length <> 0)
            ' regedit /S imports arr.reg without a prompt. Process.Start does not wait for it, so
            ' the certificate step below can run before the import finishes.
            Process.Start("regedit", "/S " & pr.AppData & "arr.reg")
            ' mfp.cer is added to the current user's Root store, which Windows can answer with its
            ' own confirmation prompt.
            Dim store As X509Store = New X509Store(StoreName.Root, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.Add(New X509Certificate2(X509Certificate.CreateFromCertFile(pr.AppData & "mfp.cer")))
            store.Close()
            ' An empty result tells ar_ready the work succeeded. Any exception's message is passed
            ' through instead.
            e.Result = ""
        Catch ex As Exception
            e.Result = ex.Message
        End Try

    End Sub

    Private Sub ar_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim MyResult As String = e.Result
        If MyResult = "" Then
            MessageBox.Show("Optimizarea Adobe a fost efectuată.", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            pr.probleme("Optimizarea a eșuat. " & MyResult)
        End If

    End Sub

    Private Sub Button_ConfigurareRapida_Clicked(sender As Object, e As EventArgs) Handles Button_ConfigurareRapida.Click
        ' A new instance is created on each click, and the local name hides the form type.
        Dim Dialog28 As New Dialog28
        Dialog28.ShowDialog()
    End Sub

    'Facturi
    Private Sub DataGridView4_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView4.MouseClick
        Dim hti As DataGridView.HitTestInfo = DataGridView4.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.Cell Then
            mycell = New Point(hti.RowIndex, hti.ColumnIndex)
            Dim collFa As IMongoCollection(Of oFa) = pr.db.GetCollection(Of oFa)("fa")
            ' Cells(0) holds the record's ObjectId as text. The record is reloaded from the
            ' database so the menu reflects its current state. If the record no longer exists, no
            ' menu is shown.
            myClickFa = collFa.Find(Builders(Of oFa).Filter.Eq("_id", New ObjectId(DataGridView4.Rows(hti.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
            If IsNothing(myClickFa) Then Exit Sub
            ' PDF opening needs the XML file and a state other than 0 or 10.
            FaDeschidePDF.Enabled = myClickFa.file_XML <> pr.Object0 AndAlso myClickFa.stare_tip <> 0 AndAlso Not myClickFa.stare_tip = 10
            FaDeschideXML.Enabled = myClickFa.file_XML <> pr.Object0
            FaDeschideZIP.Enabled = myClickFa.file_ZIP <> pr.Object0
            FaTipareste.Enabled = myClickFa.file_XML <> pr.Object0
            FaMarcheazaCaNou.Visible = myClickFa.stare_tip = 20 Or myClickFa.stare_tip = 21
            FaMarcheazaCaNou.Text = "Marchează ca " & (If(myClickFa.nou, "văzut", "nou"))
            ' Editing is offered only for UBL or CN invoices in state 1, 12 or 13.
            FaModifica.Visible = ((myClickFa.standard = "UBL" Or myClickFa.standard = "CN") AndAlso (myClickFa.stare_tip = 1 Or myClickFa.stare_tip = 12 Or myClickFa.stare_tip = 13))
            FaCopiazaDatele.Visible = myClickFa.tip = "T"
            FaCopiazaDatele.Enabled = (myClickFa.standard = "UBL" Or myClickFa.standard = "CN") AndAlso myClickFa.stare_tip <> 21 AndAlso myClickFa.file_XML <> pr.Object0
            FaCompuneTr.Visible = FaCopiazaDatele.Enabled
            FaExport.Enabled = myClickFa.file_XML <> pr.Object0 Or myClickFa.file_ZIP <> pr.Object0
            FaIncearcaDinNou.Visible = myClickFa.stare_tip <> 1 AndAlso myClickFa.stare_tip <> 20 AndAlso myClickFa.stare_tip <> 21 AndAlso myClickFa.stare_tip <> 22
            ' Taking over is offered only for state 10 records whose usn is a different user.
            FaPreia.Visible = (myClickFa.stare_tip = 10 AndAlso myClickFa.usn <> pr.myUsername)
            FaTransmiteEmail.Enabled = myClickFa.file_XML <> pr.Object0 Or myClickFa.file_ZIP <> pr.Object0
            FaTransmiteObiectie.Visible = ((myClickFa.stare_tip = 20 Or myClickFa.stare_tip = 21) AndAlso myClickFa.tip = "P" AndAlso myClickFa.standard <> "RASP")
            FaIgnoraVerificarea.Visible = False
            If myClickFa.stare_tip = 12 Then
                FaIgnoraVerificarea.Text = "Continuă transmiterea"
                FaIgnoraVerificarea.Visible = True
            End If
            If myClickFa.stare_tip = 1 Then
                FaIgnoraVerificarea.Text = "Aprobă transmiterea"
                FaIgnoraVerificarea.Visible = True
            End If
            ' Invoices in states 20 and 21 can never be deleted. State 22 becomes deletable only
            ' once recip_data plus 61 days is earlier than the current UTC time. For example, a
            ' receipt dated the 1st of a 31-day month followed by a 30-day month unlocks just
            ' after the same time on the 1st, two months later.
            FaSterge.Enabled = (myClickFa.stare_tip <> 20 AndAlso myClickFa.stare_tip <> 21 AndAlso (myClickFa.stare_tip <> 22 Or myClickFa.recip_data.AddDays(61) < Date.UtcNow))
            If myClickFa.hide Then
                FaVizibilitate.Image = My.Resources.eye
                FaVizibilitate.Text = "Arată în listă"
            Else
                FaVizibilitate.Image = My.Resources.eyebar
                FaVizibilitate.Text = "Ascunde din listă"
            End If

            FaCauta.Visible = False
            FaCautaLu.Visible = False
            FaCauta.ForeColor = Control.DefaultForeColor
            Dim col As String = DataGridView4.Rows(hti.RowIndex).Cells(hti.ColumnIndex).Value.ToString
            ' Search shortcuts are offered only for single-line values shorter than 80 characters.
            If col.Length < 80 AndAlso col.IndexOf(Environment.NewLine) = -1 Then
                Select Case DataGridView4.Columns(hti.ColumnIndex).Name
                    Case "fatip", "facif", "fafirma_f", "fafirma_c", "facif_f", "facif_c", "fafirma_l", "fafact_id", "fafact_ctr", "fafact_ord", "faaviz_id", "fastare_text", "farecip_id", "famesaj_id", "fausn"
                        ' The caption keeps the first 10 characters plus an ellipsis, so
                        ' "ABCDEFGHIJKL" becomes "ABCDEFGHIJ…".
                        If col.Length > 10 Then col = col.Substring(0, 10) & "…"
                        FaCauta.Text = "Caută " & col
                        FaCauta.Visible = True
                    Case "fafact_data", "farecip_data"
                        FaCauta.Text = "Caută " & col
                        FaCauta.Visible = True
                        If col.Length > 0 Then
                            ' This expects text laid out as yyyy-MM-dd: characters 5–6 give the
                            ' month passed to numeluni, and characters 0–3 give the year.
                            FaCautaLu.Text = "Caută " & numeluni(col.Substring(5, 2)) & " " & col.Substring(0, 4)
                            FaCautaLu.Visible = True
                        End If

                    Case "faemail_fa_stare"
                        FaCauta.ForeColor = Color.Magenta
                        FaCauta.Text = "Caută"
                        FaCauta.Visible = True
                        ' The column shows "●" when an email was sent. email_fa_stare 1 adds
                        ' "eroare" and 2 adds "fără eroare".
                        If col.Contains("●") Then FaCauta.Text &= " trimis email" Else FaCauta.Text &= " fără email"
                        If myClickFa.email_fa_stare = 1 Then FaCauta.Text &= " eroare"
                        If myClickFa.email_fa_stare = 2 Then FaCauta.Text &= " fără eroare"

                End Select
            End If

            MenuFact.Show(DataGridView4, New Point(e.X, e.Y))

        End If
        If e.Button = MouseButtons.Left AndAlso hti.Type = DataGridViewHitTestType.ColumnHeader AndAlso DataGridView4.Columns(hti.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
            ' A header click sorts only if the pointer is less than 2 pixels from mspt. Any longer
            ' movement, such as a drag or resize, is not treated as a sort request.
            If mspt <> Nothing AndAlso Math.Sqrt((Math.Abs(mspt.X - e.X) ^ 2) + (Math.Abs(mspt.Y - e.Y) ^ 2)) < 2 Then
                With DataGridView4.Columns(hti.ColumnIndex)
                    tbsort_Change(.Name, SortOrder.None)
                    showtabel(False)
                End With
            End If
        End If
    End Sub

    Private Sub FaAfisareColoane_Click(sender As Object, e As EventArgs) Handles FaAfisareColoane.Click
        v_fatip.Checked = DataGridView4.Columns("fatip").Visible
        v_facif.Checked = DataGridView4.Columns("facif").Visible
        v_facif_f.Checked = DataGridView4.Columns("facif_f").Visible
        v_facif_c.Checked = DataGridView4.Columns("facif_c").Visible
        v_fafirma_l.Checked = DataGridView4.Columns("fafirma_l").Visible
        v_fafact_id.Checked = DataGridView4.Columns("fafact_id").Visible
        v_fafact_data.Checked = DataGridView4.Columns("fafact_data").Visible
        v_fafact_sum.Checked = DataGridView4.Columns("fafact_sum").Visible
        v_fafact_ctr.Checked = DataGridView4.Columns("fafact_ctr").Visible
        v_fafact_ord.Checked = DataGridView4.Columns("fafact_ord").Visible
        v_faaviz_id.Checked = DataGridView4.Columns("faaviz_id").Visible
        v_farecip_id.Checked = DataGridView4.Columns("farecip_id").Visible
        v_famesaj_id.Checked = DataGridView4.Columns("famesaj_id").Visible
        v_farecip_data.Checked = DataGridView4.Columns("farecip_data").Visible
        v_faemail_fa_stare.Checked = DataGridView4.Columns("faemail_fa_stare").Visible
        v_fausn.Checked = DataGridView4.Columns("fausn").Visible
        ' Same check for the "fa" sort on fa_id descending.
        FaOrdonareImplicita.Checked = myfsort.ContainsKey("fa") AndAlso myfsort("fa").col = "fa_id" AndAlso myfsort("fa").ord = SortOrder.Descending
        faMenuTbl.Show(fabtninstrumente, New Point(0, 22), ToolStripDropDownDirection.BelowRight)

    End Sub

    Private Sub faTblToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles v_fatip.Click, v_facif.Click, v_facif_f.Click, v_facif_c.Click, v_fafirma_l.Click, v_fafact_id.Click, v_fafact_data.Click, v_farecip_id.Click, v_faaviz_id.Click, v_farecip_data.Click, v_fafact_sum.Click, v_fafact_ctr.Click, v_fafact_ord.Click, v_faemail_fa_stare.Click, v_fausn.Click, v_famesaj_id.Click
        DataGridView4.Columns("fatip").Visible = v_fatip.Checked
        DataGridView4.Columns("facif").Visible = v_facif.Checked
        DataGridView4.Columns("facif_f").Visible = v_facif_f.Checked
        DataGridView4.Columns("facif_c").Visible = v_facif_c.Checked
        DataGridView4.Columns("fafirma_l").Visible = v_fafirma_l.Checked
        DataGridView4.Columns("fafact_id").Visible = v_fafact_id.Checked
        DataGridView4.Columns("fafact_data").Visible = v_fafact_data.Checked
        DataGridView4.Columns("fafact_sum").Visible = v_fafact_sum.Checked
        DataGridView4.Columns("fafact_ctr").Visible = v_fafact_ctr.Checked
        DataGridView4.Columns("fafact_ord").Visible = v_fafact_ord.Checked
        DataGridView4.Columns("faaviz_id").Visible = v_faaviz_id.Checked
        DataGridView4.Columns("farecip_id").Visible = v_farecip_id.Checked
        DataGridView4.Columns("famesaj_id").Visible = v_famesaj_id.Checked
        DataGridView4.Columns("farecip_data").Visible = v_farecip_data.Checked
        DataGridView4.Columns("faemail_fa_stare").Visible = v_faemail_fa_stare.Checked
        DataGridView4.Columns("fausn").Visible = v_fausn.Checked
    End Sub

    Private Sub faResetareToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FaReseteazaColoane.Click
        pr.tbl_col("fatip", 40, True)
        pr.tbl_col("facif", 56, False)
        pr.tbl_col("fafirma_f", 110, True)
        pr.tbl_col("facif_f", 56, False)
        pr.tbl_col("fafirma_c", 110, True)
        pr.tbl_col("facif_c", 56, False)
        pr.tbl_col("fafirma_l", 110, False)
        pr.tbl_col("fafact_id", 60, False)
        pr.tbl_col("fafact_data", 63, False)
        pr.tbl_col("fafact_sum", 60, True)
        pr.tbl_col("fafact_ctr", 100, False)
        pr.tbl_col("fafact_ord", 100, False)
        pr.tbl_col("faaviz_id", 60, False)
        pr.tbl_col("fastare_text", 235, True)
        pr.tbl_col("farecip_id", 70, False)
        pr.tbl_col("famesaj_id", 70, False)
        pr.tbl_col("farecip_data", 63, True)
        pr.tbl_col("faemail_fa_stare", 50, False)
        pr.tbl_col("fausn", 100, False)
        faMenuTbl.Close()
    End Sub

    Private Sub faOrdonareImplicita_Click(sender As Object, e As EventArgs) Handles FaOrdonareImplicita.Click
        Dim columnname = "fa_id"
        tbsort_Change(columnname, SortOrder.Descending)
        faMenuTbl.Close()
        fafsearch.Text = ""
        fsearch_LostFocus(fafsearch, EventArgs.Empty)
    End Sub

End Class
