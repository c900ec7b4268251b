Imports System.Text.RegularExpressions
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports WK.Libraries.BetterFolderBrowserNS

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    '############################### Mesaje ##############################################
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim hti As System.Windows.Forms.DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                ' The ht_id cell holds the htm key that the MenuHtm items look up.
                myClickId = DataGridView1.Rows(hti.RowIndex).Cells("ht_id").Value
                MenuHtm.Show(DataGridView1, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens Panel1 on a template. With copy, the values of id fill a new template that is saved
    ''' under a new key; an id missing from htm opens an empty one. Panel1.Tag keeps the key being
    ''' edited, "" for a new one.
    ''' </summary>
    Private Sub htm_edit(id As String, copy As Boolean)
        Dim ht As proces.oHtm = If(htm.ContainsKey(id), htm(id), New proces.oHtm With {.cat = htmcat.Items(0)})
        htmnume.Items.Clear()
        For Each h In htm
            If Not htmnume.Items.Contains(h.Value.nume) Then htmnume.Items.Add(h.Value.nume)
        Next
        htmnume.Text = ht.nume
        htmcat.Text = ht.cat
        htmimp.Checked = ht.imp AndAlso Not copy
        htmsubject.Text = ht.subject
        hmessage = ht.message
        ' SMS templates carry their whole text in the subject, as in Dialog22.
        htmmessage.Visible = Not ht.cat.StartsWith("SMS")
        If IsNothing(htmmessage.Url) Then
            htmmessage.Navigate("file:///" + Form1.pr.AppPath.Replace("\", "/") + "sunedit.htm")
        ElseIf Not IsNothing(htmmessage.Document) Then
            htmmessage.Document.InvokeScript("ph", {hmessage & " "})
        End If
        Panel1.Tag = If(copy, "", id)
        Panel1.Visible = True
        DataGridView1.Enabled = False
        btnhtmadd.Enabled = False
    End Sub

    Private Sub htmmessage_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles htmmessage.DocumentCompleted
        ' sunedit.htm has loaded: the editor starts with the template being edited and the
        ' placeholders of its category.
        htmmessage.Document.InvokeScript("init", {hmessage & " ", String.Join(",", Dialog22.htmvars(htmcat.Text).ToArray)})
    End Sub

    Private Sub btnhtmadd_Click(sender As Object, e As EventArgs) Handles btnhtmadd.Click
        htm_edit("", False)
    End Sub

    Private Sub HtmModifica_Click(sender As Object, e As EventArgs) Handles HtmModifica.Click
        If htm.ContainsKey(myClickId) Then htm_edit(myClickId, False)
    End Sub

    Private Sub HtmCopiaza_Click(sender As Object, e As EventArgs) Handles HtmCopiaza.Click
        If htm.ContainsKey(myClickId) Then htm_edit(myClickId, True)
    End Sub

    Private Sub HtmSterge_Click(sender As Object, e As EventArgs) Handles HtmSterge.Click
        If htm.ContainsKey(myClickId) Then
            If MessageBox.Show("Șterge modelul «" & htm(myClickId).nume & "»?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                htm.Remove(myClickId)
                showtabelhtm()
            End If
        End If
    End Sub

    Private Sub htmsubject_Click(sender As Object, e As EventArgs) Handles htmsubject.Click
        ' The box is read-only and narrow, so the subject is edited in full here. An empty answer
        ' (or Cancel) leaves it unchanged.
        Dim s As String = InputBox("Subiect (poate conține variabile, de ex. {FIRMA}):", "IxveBex", htmsubject.Text)
        If s.Trim <> "" Then htmsubject.Text = s.Trim
    End Sub

    Private Sub htmsubject_MouseMove(sender As Object, e As MouseEventArgs) Handles htmsubject.MouseMove
        ' The whole subject is shown as a tip; it is set again only when the text has changed.
        If ToolTip1.GetToolTip(htmsubject) <> htmsubject.Text Then
            ToolTip1.AutoPopDelay = 15000
            ToolTip1.SetToolTip(htmsubject, htmsubject.Text)
        End If
    End Sub

    Private Sub btnhtmsave_Click(sender As Object, e As EventArgs) Handles btnhtmsave.Click
        If htmmessage.Visible AndAlso Not IsNothing(htmmessage.Document) Then
            Try
                hmessage = htmmessage.Document.InvokeScript("gh").ToString.Trim()
            Catch ex As Exception : End Try
        End If
        If htmnume.Text.Trim = "" Or htmcat.Text = "" Or htmsubject.Text = "" Or (htmmessage.Visible And Regex.Replace(hmessage, "<.*?>", String.Empty).Trim = "") Then
            Form1.pr.probleme("Completați corect și complet formularul!")
            Exit Sub
        End If
        Dim id As String = Panel1.Tag
        If id = "" Then id = ObjectId.GenerateNewId.ToString
        ' One default template per category.
        If htmimp.Checked Then
            For Each h In htm
                If h.Value.cat = htmcat.Text Then h.Value.imp = False
            Next
        End If
        htm(id) = New proces.oHtm With {
            .nume = htmnume.Text.Trim,
            .cat = htmcat.Text,
            .imp = htmimp.Checked,
            .subject = htmsubject.Text,
            .message = hmessage}
        showtabelhtm()
        btnhtmrevocare_Click(sender, e)
    End Sub

    Private Sub btnhtmrevocare_Click(sender As Object, e As EventArgs) Handles btnhtmrevocare.Click
        Panel1.Visible = False
        DataGridView1.Enabled = True
        btnhtmadd.Enabled = True
    End Sub

    '############################### Utilizatori ##############################################
    Private Sub UserSterge_Click(sender As Object, e As EventArgs) Handles UserSterge.Click
        If usi.ContainsKey(myClickId) Then
            If MessageBox.Show("Șterge utilizatorul «" & myClickId & "»?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                usi.Remove(myClickId)
                usi_changed = True
                showtabeluseri()
            End If
        End If
    End Sub

    Private Sub btnsaveuser_Click(sender As Object, e As EventArgs) Handles btnsaveuser.Click
        Dim ok As Boolean = True
        For Each c In New Control() {fuserid, femailnume, femail, femailpass, fsmtp, fsmtpport, fimap, fimapport, freplyto, fadrsbcc, fsmssender}
            ok = fld_TextChanged(c, EventArgs.Empty) And ok
        Next
        If Not ok Then
            Form1.pr.probleme("Completați corect și complet formularul!")
            Exit Sub
        End If
        Dim id As String = fuserid.Text
        ' A new user may not take the id of an existing one; a modified one keeps its id.
        If Not fuserid.ReadOnly AndAlso usi.ContainsKey(id) Then
            Form1.pr.probleme("Utilizatorul «" & id & "» există deja.")
            Exit Sub
        End If
        Dim cuis As New List(Of Long)
        For i As Integer = 0 To DataGridView3.Rows.Count - 1
            If CBool(DataGridView3.Rows(i).Cells("sel").Value) Then cuis.Add(CLng(DataGridView3.Rows(i).Cells("id").Value))
        Next
        ' Only one user is the default sender.
        If fimp.Checked Then
            For Each u In usi
                u.Value.imp = False
            Next
        End If
        usi(id) = New proces.oUser With {
            .nume = femailnume.Text,
            .email = femail.Text,
            .auth = fauth.Checked,
            .emailuser = femailuser.Text,
            .emailpass = femailpass.Text,
            .smtp = fsmtp.Text,
            .smtpport = fsmtpport.Text,
            .imap = fimap.Text,
            .imapport = fimapport.Text,
            .replyto = freplyto.Text,
            .adrsbcc = fadrsbcc.Text,
            .etlimz = fetlimz.Value,
            .etlimh = fetlimh.Value,
            .etlimm = fetlimm.Value,
            .smsgw = fsmsgw.Text,
            .smsuser = fsmsuser.Text,
            .smspass = fsmspass.Text,
            .smssender = fsmssender.Text,
            .imp = fimp.Checked,
            .vde = fvde.Checked,
            .vdh = fvdh.Checked,
            .vfa = fvfa.Checked,
            .vtr = fvtr.Checked,
            .vsp = fvsp.Checked,
            .vac = fvac.Checked,
            .vcf = fvcf.Checked,
            .vmf = fvmf.Checked,
            .vem = fvem.Checked,
            .vet = fvet.Checked,
            .vup = fvup.Checked,
            .vre = fvre.Checked,
            .cuis = cuis}
        usi_changed = True
        showtabeluseri()
        btnrevocareuser_Click(sender, e)
    End Sub

    Private Sub btnrevocareuser_Click(sender As Object, e As EventArgs) Handles btnrevocareuser.Click
        Panel2.Visible = False
        DataGridView2.Enabled = True
    End Sub

    Private Sub fauth_CheckedChanged(sender As Object, e As EventArgs) Handles fauth.CheckedChanged
        testmail(fauth, EventArgs.Empty)
    End Sub

    '############################### Signer ##############################################
    Private Sub DataGridView4_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView4.MouseClick
        Dim hti As System.Windows.Forms.DataGridView.HitTestInfo = DataGridView4.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                myClickId = DataGridView4.Rows(hti.RowIndex).Cells("ackey").Value
                MenuAcs.Show(DataGridView4, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the sample PDF the way proces reads the signed files (pages 1 to 10 and the last
    ''' two): the text runs fill the common expression list, the valid CIFs and their positions
    ''' (ciflocs), the amounts in order of appearance, and the legends usable as signature position
    ''' (signlocs). The last page gives the page size.
    ''' </summary>
    Private Sub acc_readpdf(rdr As iTextSharp.text.pdf.PdfReader)
        Dim ltes As New MyLocationTextExtractionStrategy
        Dim pagetext As String = ""
        Dim cp As Integer = 1
        Dim mxp As Integer = rdr.NumberOfPages
        While cp <= mxp
            ltes.myPage = cp
            pagetext &= iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(rdr, cp, ltes) & Environment.NewLine
            cp += 1
            If cp = 11 Then cp = Math.Max(cp, mxp - 1)
        End While
        pg_w = rdr.GetPageSize(mxp).Width
        pg_h = rdr.GetPageSize(mxp).Height
        rdr.Close()
        For Each p In ltes.myPoints
            If p.text.Trim.Length > 3 AndAlso Not acctip.Items.Contains(p.text.Trim) Then acctip.Items.Add(p.text.Trim)
            Dim m As Match = Form1.pr.reo_acccif.Match(p.text)
            While m.Success
                Dim cif As String = m.Groups(1).Captures(0).Value
                If Form1.pr.verif_cif(cif) AndAlso Not ciflocs.ContainsKey(CLng(cif)) Then
                    ciflocs.Add(CLng(cif), {p.firstX, p.firstY, p.lastX, p.lastY})
                    acccifcrt.Items.Add(CLng(cif).ToString)
                End If
                m = m.NextMatch
            End While
            Dim lg As String = Regex.Replace(p.text, "[^a-zA-ZÀ-žȘ-ț\-\(\) ]", "").Trim
            If lg.Length > 3 Then signlocs(lg) = p
        Next
        Dim ms As Match = Form1.pr.reo_accsum.Match(pagetext)
        While ms.Success
            accsumcrt.Items.Add(ms.Groups(2).Captures(0).Value)
            ms = ms.NextMatch
        End While
        For Each k In signlocs.Keys
            accsignkey.Items.Add(k)
        Next
        ' The extracted text can be copied with extcopy.
        extcopy.Tag = pagetext
        extcopy.Visible = True
    End Sub

    ''' <summary>
    ''' Opens Panel4 on the model key ("" for a new one from mdPDF, "(IMPLICIT)" for the default).
    ''' The sample is mdPDF when one was just chosen, otherwise the stored file_PDF. Panel4.Tag
    ''' keeps the key being edited.
    ''' </summary>
    Private Sub acc_edit(key As String)
        Dim ac As proces.oAcs = If(acs.ContainsKey(key), acs(key), New proces.oAcs)
        Dim imp As Boolean = (key = "(IMPLICIT)")
        signlocs.Clear()
        ciflocs.Clear()
        acctip.Items.Clear()
        acccifcrt.Items.Clear()
        accsumcrt.Items.Clear()
        accsignkey.Items.Clear()
        acccifcrt.Items.Add("")
        accsumcrt.Items.Add("")
        accsignkey.Items.AddRange({"Nu", "Da", "Fixă"})
        ' A4 in points, when there is no sample.
        pg_w = 595 : pg_h = 842
        extcopy.Visible = False
        Try
            If mdPDF <> "" Then
                acc_readpdf(New iTextSharp.text.pdf.PdfReader(mdPDF))
            ElseIf ac.file_PDF <> ObjectId.Empty Then
                acc_readpdf(New iTextSharp.text.pdf.PdfReader(New GridFSBucket(Form1.pr.db).DownloadAsBytes(ac.file_PDF)))
            End If
        Catch ex As Exception
            Form1.pr.probleme("Citirea PDF-ului model a eșuat. " & ex.Message)
        End Try
        accnume.Text = If(imp, "(IMPLICIT)", ac.nume)
        accnume.ReadOnly = imp
        acctip.Text = If(imp, "(IMPLICIT)", key.Replace("·", "."))
        ' The default model only decides the signing and the e-mail model.
        acctip.Enabled = Not imp
        acccifcrt.Enabled = Not imp
        accsumcrt.Enabled = Not imp
        For Each cl In ciflocs
            If cl.Value.SequenceEqual(ac.cifpoz) Then acccifcrt.Text = cl.Key.ToString
        Next
        If ac.sumcrt + 1 < accsumcrt.Items.Count Then accsumcrt.SelectedIndex = ac.sumcrt + 1
        signpoz = {ac.signpoz(0), ac.signpoz(1)}
        If ac.signkey <> "" AndAlso Not accsignkey.Items.Contains(ac.signkey) Then accsignkey.Items.Add(ac.signkey)
        accsignkey.Text = If(ac.signkey = "", "Nu", ac.signkey)
        If Not accemodel.Items.Contains("") Then accemodel.Items.Insert(0, "")
        accemodel.Text = ac.emodel
        btnmodopen.Visible = (mdPDF <> "" Or ac.file_PDF <> ObjectId.Empty)
        Panel4.Tag = key
        Panel4.Visible = True
        DataGridView4.Enabled = False
        btnaddacc.Enabled = False
        btndefacc.Enabled = False
        acc_showpoz()
    End Sub

    ''' <summary>
    ''' Places the red mark on the page sketch at signpoz (PDF points, origin bottom left). It is
    ''' shown only when the signature has a position.
    ''' </summary>
    Private Sub acc_showpoz()
        accsigpz.Visible = Array.IndexOf({"", "Nu", "Da"}, accsignkey.Text) = -1
        accsigpz.Left = accanvas.Left + CInt(signpoz(0) * accanvas.Width / Math.Max(pg_w, 1))
        accsigpz.Top = accanvas.Top + CInt((pg_h - signpoz(1)) * accanvas.Height / Math.Max(pg_h, 1))
        accsigpz.BringToFront()
    End Sub

    Private Sub accsignkey_SelectedIndexChanged(sender As Object, e As EventArgs) Handles accsignkey.SelectedIndexChanged
        ' A legend puts the signature where proces will put it: at the legend, kept inside the page.
        If signlocs.ContainsKey(accsignkey.Text) Then
            Dim xp As proces.oPDFtxtpos = signlocs(accsignkey.Text)
            Dim sx, sy, sw As Decimal
            If xp.firstX < xp.lastX Then
                sx = xp.firstX : sy = xp.firstY : sw = pg_w
            Else
                sx = xp.firstY : sy = pg_w - xp.firstX : sw = pg_h
            End If
            signpoz = {CInt(Math.Min(sx, sw - 145)), CInt(Math.Max(sy, 40))}
        End If
        acc_showpoz()
    End Sub

    Private Sub accanvas_MouseClick(sender As Object, e As MouseEventArgs) Handles accanvas.MouseClick
        ' A click on the page sketch sets a fixed signature position on the last page.
        signpoz = {CInt(e.X * pg_w / accanvas.Width), CInt(pg_h - e.Y * pg_h / accanvas.Height)}
        accsignkey.Text = "Fixă"
        acc_showpoz()
    End Sub

    Private Sub btnaddacc_Click(sender As Object, e As EventArgs) Handles btnaddacc.Click
        Dim opf As New OpenFileDialog With {
            .Title = "Alege un PDF semnat, model pentru acest tip de documente",
            .Filter = "Fișier PDF|*.pdf",
            .CheckFileExists = True}
        If opf.ShowDialog(Me) = DialogResult.OK Then
            mdPDF = opf.FileName
            acc_edit("")
        End If
    End Sub

    Private Sub btnmodacc_Click(sender As Object, e As EventArgs) Handles btnmodacc.Click
        If acs.ContainsKey(myClickId) Then
            mdPDF = ""
            acc_edit(myClickId)
        End If
    End Sub

    Private Sub btndefacc_Click(sender As Object, e As EventArgs) Handles btndefacc.Click
        mdPDF = ""
        acc_edit("(IMPLICIT)")
    End Sub

    Private Sub AcsSterge_Click(sender As Object, e As EventArgs) Handles AcsSterge.Click
        If acs.ContainsKey(myClickId) Then
            If MessageBox.Show("Șterge modelul «" & acs(myClickId).nume & "»?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' The sample file is deleted from GridFS by savecf.
                If acs(myClickId).file_PDF <> ObjectId.Empty Then dels.Add(acs(myClickId).file_PDF)
                acs.Remove(myClickId)
                showtabelacs()
            End If
        End If
    End Sub

    Private Sub btnsaveacc_Click(sender As Object, e As EventArgs) Handles btnsaveacc.Click
        Dim oldkey As String = Panel4.Tag
        ' MongoDB keys cannot hold ".", so the stored key has "·" instead (proces undoes it).
        Dim key As String = acctip.Text.Trim.Replace(".", "·")
        If accnume.Text.Trim = "" Or key = "" Then
            Form1.pr.probleme("Completați corect și complet formularul!")
            Exit Sub
        End If
        If key <> oldkey AndAlso acs.ContainsKey(key) Then
            Form1.pr.probleme("Există deja un model cu expresia comună «" & acctip.Text.Trim & "».")
            Exit Sub
        End If
        Dim old As proces.oAcs = If(acs.ContainsKey(oldkey), acs(oldkey), New proces.oAcs)
        ' What the sample does not show keeps its stored value.
        Dim ac As New proces.oAcs With {
            .nume = accnume.Text.Trim,
            .cifpoz = old.cifpoz,
            .sumcrt = old.sumcrt,
            .signkey = accsignkey.Text,
            .signpoz = {signpoz(0), signpoz(1)},
            .emodel = accemodel.Text,
            .file_PDF = old.file_PDF}
        If acccifcrt.Text <> "" AndAlso ciflocs.ContainsKey(CLng(acccifcrt.Text)) Then ac.cifpoz = ciflocs(CLng(acccifcrt.Text))
        If accsumcrt.Items.Count > 1 Then ac.sumcrt = Math.Max(-1, accsumcrt.SelectedIndex - 1)
        If mdPDF <> "" Then
            Try
                Using fs As System.IO.FileStream = System.IO.File.OpenRead(mdPDF)
                    ac.file_PDF = New GridFSBucket(Form1.pr.db).UploadFromStream(System.IO.Path.GetFileName(mdPDF), fs)
                End Using
                If old.file_PDF <> ObjectId.Empty Then dels.Add(old.file_PDF)
            Catch ex As Exception
                Form1.pr.probleme(ex.Message)
                Exit Sub
            End Try
        End If
        If oldkey <> "" AndAlso oldkey <> key Then acs.Remove(oldkey)
        acs(key) = ac
        showtabelacs()
        btnrevocareacc_Click(sender, e)
    End Sub

    Private Sub btnrevocareacc_Click(sender As Object, e As EventArgs) Handles btnrevocareacc.Click
        mdPDF = ""
        Panel4.Visible = False
        extcopy.Visible = False
        DataGridView4.Enabled = True
        btnaddacc.Enabled = True
        btndefacc.Enabled = True
    End Sub

    Private Sub btnmodopen_Click(sender As Object, e As EventArgs) Handles btnmodopen.Click
        If mdPDF <> "" Then
            System.Diagnostics.Process.Start(mdPDF)
        ElseIf acs.ContainsKey(Panel4.Tag) AndAlso acs(Panel4.Tag).file_PDF <> ObjectId.Empty Then
            Form1.pr.openfileObjectId(acs(Panel4.Tag).file_PDF, "model_semnatura.pdf")
        End If
    End Sub

    Private Sub extcopy_Click(sender As Object, e As EventArgs) Handles extcopy.Click
        Try
            Clipboard.SetText(extcopy.Tag)
        Catch ex As Exception
            Form1.pr.probleme(ex.Message)
        End Try
    End Sub

    '############################### Setări generale ##############################################
    Private Sub btnlog_Click(sender As Object, e As EventArgs) Handles btnlog.Click
        Dialog29.ShowDialog()
    End Sub

    Private Sub btnsfolder_Click(sender As Object, e As EventArgs) Handles btnsfolder.Click
        If alegefolder(sfolder, "Alege folderul din care se preiau fișierele",
                       {tfolder, "Trebuie să fie diferit de folderul de rapoarte."},
                       {iofolder, "Trebuie să fie diferit de folderul de interconectare cu alte aplicații."}) Then
            ' Shows vsfolder when the folder fails the checks of fld_TextChanged.
            fld_TextChanged(sfolder, EventArgs.Empty)
        End If
    End Sub

    Private Sub btntfolder_Click(sender As Object, e As EventArgs) Handles btntfolder.Click
        alegefolder(tfolder, "Alege folderul unde se salvează rapoartele",
                    {sfolder, "Trebuie să fie diferit de folderul «Preia din»"},
                    {folddump, "Trebuie să fie diferit de folderul de backup."})
    End Sub

    ''' <summary>
    ''' Lets the user pick the folder of box (not in Mod Pasiv). A folder without write rights,
    ''' inside the installation folder or equal to the folder of another box (each {box, message})
    ''' is refused with the last of those messages; otherwise box takes it and True is returned.
    ''' </summary>
    Private Function alegefolder(box As TextBox, titlu As String, ParamArray altele As Object()()) As Boolean
        If Form1.pr.modpasiv > 1 Then
            Form1.pr.probleme("Opțiune indisponibilă în Mod Pasiv")
            Return False
        End If
        Dim fbd As New BetterFolderBrowser With {
            .Title = titlu,
            .RootFolder = box.Text}
        If fbd.ShowDialog(Me) <> DialogResult.OK Then Return False
        Dim getsh As String = fbd.SelectedFolder
        Dim pbmsh As String = ""
        If Not Form1.pr.isfolderpermission(getsh) Then pbmsh = "Utilizatorul nu are drepturi de scriere în folderul selectat."
        If (getsh + "\").StartsWith(Form1.pr.AppPath) Then pbmsh = "Trebuie să fie diferit de folderul de instalare al BelriLix."
        For Each a In altele
            If getsh = CType(a(0), TextBox).Text Then pbmsh = a(1)
        Next
        If pbmsh <> "" Then
            Form1.pr.probleme(pbmsh)
            Return False
        End If
        box.Text = getsh
        Return True
    End Function
End Class
