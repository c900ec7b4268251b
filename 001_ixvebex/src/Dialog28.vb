' Drives a tabbed setup wizard that reads the application settings in Form1.pr.mySet and the "cf"
' MongoDB collection when it loads, and writes both back when it closes. Load turns the documents'
' emls lists into three-state checkboxes and derives a shared export root from five form paths.
' The user steps through the tabs with back/forward. The folder checkboxes open a folder picker
' and validate the choice. Typing an email address picks an SMTP host and port, which a
' BackgroundWorker tests by logging in. The result label of that test decides whether Closing
' saves the email settings.
Imports System.ComponentModel
Imports System.IO
Imports MongoDB.Driver

Public Class Dialog28
    ''' <summary>
    ''' Set by femail_TextChanged, read by the background login test and copied into the user entry
    ''' on close; port 465 is used until an address is typed.
    ''' </summary>
    Dim smtp As Object = ""
    Dim smtpport As Object = "465"
    ''' <summary>
    ''' Key of the user whose email settings are complete; Panel4 is shown only when no such user
    ''' exists.
    ''' </summary>
    Dim email_res As Object = ""

    ''' <summary>
    ''' Keeps the CheckedChanged handlers from opening a folder picker while Load sets the
    ''' checkboxes; it becomes True only at the end of Load.
    ''' </summary>
    Dim loaded As Boolean = False

    Private Sub Dialog28_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If Form1.pr.mySet.sfolder <> "" Then
            sfolder.Text = Form1.pr.mySet.sfolder
            chsfolder.Checked = True
        End If
        ' The export folder is shown only when all five form paths have the same root; otherwise
        ' chefolder is disabled. For example, "C:\Exp\{x}\decl" gives the root "C:\Exp".
        Dim roota As Object = rootfolder(Form1.pr.mySet.formdecl)
        If roota = rootfolder(Form1.pr.mySet.formrecp) AndAlso roota = rootfolder(Form1.pr.mySet.formspvf) AndAlso roota = rootfolder(Form1.pr.mySet.formfa) AndAlso roota = rootfolder(Form1.pr.mySet.formtr) Then
            efolder.Text = roota
        Else
            chefolder.Enabled = False
        End If
        chefolder.Checked = Form1.pr.mySet.autoexpf

        ' Each counter becomes a CheckState: Unchecked when no document lists the label, Checked
        ' when every document does, Indeterminate otherwise. For example, 3 of 5 documents gives
        ' Indeterminate, and an empty collection leaves all three Unchecked.
        Dim trF, trT, trS As Integer
        trF = 0 : trT = 0 : trS = 0
        Dim coll = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
        Dim cfs = coll.Find(Builders(Of proces.oCf).Filter.Empty).ToList
        For Each fc In cfs
            If fc.emls.Contains("FACTURI PRIMITE") Then
                trF += 1
            End If
            If fc.emls.Contains("FACTURI TRIMISE") Then
                trT += 1
            End If
            If fc.emls.Contains("FACTURI SUMAR") Then
                trS += 1
            End If
        Next
        Dim cnt = cfs.Count
        If trF = 0 Then
            trF = CheckState.Unchecked
        ElseIf trF < cnt Then
            trF = CheckState.Indeterminate
        Else
            trF = CheckState.Checked
        End If
        chFacturiPrimite.CheckState = trF
        If trT = 0 Then
            trT = CheckState.Unchecked
        ElseIf trT < cnt Then
            trT = CheckState.Indeterminate
        Else
            trT = CheckState.Checked
        End If
        chFacturiTrimise.CheckState = trT
        If trS = 0 Then
            trS = CheckState.Unchecked
        ElseIf trS < cnt Then
            trS = CheckState.Indeterminate
        Else
            trS = CheckState.Checked
        End If
        chFacturiSumar.CheckState = trS
        ' The default document is inserted after counting, so the boxes still show zero on this
        ' first run; Closing then has a document to update.
        If cnt = 0 Then
            coll.InsertOne(New proces.oCf() With {._id = -1, .firma = "(IMPLICIT)"})
        End If

        For Each k In Form1.pr.mySet.users
            ' The first complete user is taken, and a later complete user marked imp replaces it.
            If k.Value.email <> "" AndAlso k.Value.smtp <> "" AndAlso k.Value.smtpport <> "" AndAlso (email_res = "" Or k.Value.imp) Then
                email_res = k.Key
            End If
        Next
        Panel4.Visible = email_res = ""

        CenterToScreen()

        ' The splash screen lives on another thread, so it is hidden through Invoke.
        If IsNothing(My.Application.SplashScreen) = False Then My.Application.SplashScreen.Invoke(New MethodInvoker(AddressOf My.Forms.SplashScreen1.Hide))

        loaded = True
        ' Called by hand so the button state matches the tab shown at start, since no index change
        ' has fired yet.
        TabControl1_SelectedIndexChanged(TabControl1, System.EventArgs.Empty)
    End Sub

    Private Sub Dialog28_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Form1.pr.mySet.sfolder = sfolder.Text
        ' The new root is taken from formdecl alone. If formdecl has a root, that text is replaced
        ' in all five paths; if it has none, the folder is put in front of each path.
        If chefolder.Checked AndAlso efolder.Text <> "" Then
            Dim rootf As Object = rootfolder(Form1.pr.mySet.formdecl)
            If rootf <> "" Then
                Form1.pr.mySet.formdecl = Form1.pr.mySet.formdecl.Replace(rootf, efolder.Text)
                Form1.pr.mySet.formrecp = Form1.pr.mySet.formrecp.Replace(rootf, efolder.Text)
                Form1.pr.mySet.formspvf = Form1.pr.mySet.formspvf.Replace(rootf, efolder.Text)
                Form1.pr.mySet.formfa = Form1.pr.mySet.formfa.Replace(rootf, efolder.Text)
                Form1.pr.mySet.formtr = Form1.pr.mySet.formtr.Replace(rootf, efolder.Text)
            Else
                Form1.pr.mySet.formdecl = efolder.Text & "\" & Form1.pr.mySet.formdecl
                Form1.pr.mySet.formrecp = efolder.Text & "\" & Form1.pr.mySet.formrecp
                Form1.pr.mySet.formspvf = efolder.Text & "\" & Form1.pr.mySet.formspvf
                Form1.pr.mySet.formfa = efolder.Text & "\" & Form1.pr.mySet.formfa
                Form1.pr.mySet.formtr = efolder.Text & "\" & Form1.pr.mySet.formtr
            End If
        End If
        Form1.pr.mySet.autoexpf = chefolder.Checked
        ' The email fields are saved only when the last background test set this exact label text.
        If emreztxt.Text = "Conexiune OK" Then
            If Form1.pr.mySet.users.ContainsKey(Form1.pr.myUsername) = False Then
                ' The display name comes from the first key of ces, cut before "("; when ces is
                ' empty, the address itself is used.
                Dim numeComplet As String = femail.Text
                For Each fd In Form1.pr.ces
                    numeComplet = fd.Key.Substring(0, fd.Key.IndexOf("("))
                    Exit For
                Next
                Form1.pr.mySet.users.Add(Form1.pr.myUsername, New proces.oUser() With {.nume = numeComplet})
            End If
            Dim user = Form1.pr.mySet.users(Form1.pr.myUsername)
            user.email = femail.Text
            user.emailpass = femailpass.Text
            user.smtp = smtp
            user.smtpport = smtpport
        End If
        ' Marks the settings as changed so Form1.pr can act on them.
        Form1.pr.upSet = True

        Dim coll = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
        Dim cfs = coll.Find(Builders(Of proces.oCf).Filter.Empty).ToList
        ' An Unchecked box removes the label from every document and a Checked box adds it.
        ' Indeterminate leaves each document as it was, and a document is rewritten only when one
        ' of its lists changed.
        For Each cf In cfs
            Dim ok As Boolean = False
            Dim s = "FACTURI PRIMITE"
            Select Case chFacturiPrimite.CheckState
                Case CheckState.Unchecked
                    If cf.emls.Contains(s) Then
                        cf.emls.Remove(s)
                        ok = True
                    End If
                Case CheckState.Checked
                    If cf.emls.Contains(s) = False Then
                        cf.emls.Add(s)
                        ok = True
                    End If
            End Select
            s = "FACTURI TRIMISE"
            Select Case chFacturiTrimise.CheckState
                Case CheckState.Unchecked
                    If cf.emls.Contains(s) Then
                        cf.emls.Remove(s)
                        ok = True
                    End If
                Case CheckState.Checked
                    If cf.emls.Contains(s) = False Then
                        cf.emls.Add(s)
                        ok = True
                    End If
            End Select
            s = "FACTURI SUMAR"
            Select Case chFacturiSumar.CheckState
                Case CheckState.Unchecked
                    If cf.emls.Contains(s) Then
                        cf.emls.Remove(s)
                        ok = True
                    End If
                Case CheckState.Checked
                    If cf.emls.Contains(s) = False Then
                        cf.emls.Add(s)
                        ok = True
                    End If
            End Select
            If ok Then
                coll.ReplaceOne(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", cf._id), cf)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns "" unless the path starts with a drive letter and ":\" or with "\\". It cuts at the
    ''' first "{" and then drops the last path segment.
    ''' </summary>
    Private Function rootfolder(folder As String) As Object
        Dim root As String = ""
        If folder.Substring(1, 2) = ":\" Or folder.Substring(0, 2) = "\\" Then
            root = folder
            Dim il = root.IndexOf("{")
            If il > 0 Then root = root.Substring(0, il)
            il = root.LastIndexOf("\")
            root = root.Substring(0, il)
        End If
        Return root
    End Function

    Private Sub btn_back_Click(sender As Object, e As EventArgs) Handles btn_back.Click
        If TabControl1.SelectedIndex > 0 Then TabControl1.SelectedIndex -= 1
    End Sub
    ''' <summary>
    ''' On the last tab the forward button closes the dialog, which runs Closing.
    ''' </summary>
    Private Sub btn_fwd_Click(sender As Object, e As EventArgs) Handles btn_fwd.Click
        If TabControl1.SelectedIndex < TabControl1.TabCount - 1 Then
            TabControl1.SelectedIndex += 1
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Every tab change first resets both buttons and the forward caption, then each case adjusts
    ''' them.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        btn_back.Enabled = True : btn_fwd.Enabled = True : btn_fwd.Text = "Înainte >"
        Select Case TabControl1.SelectedIndex
            Case 0
                btn_back.Enabled = False
            Case 1
                tab1()
            Case 2

            Case 3
                btn_fwd.Text = "Închide"
        End Select
    End Sub

    ''' <summary>
    ''' An empty message from tksetpin means the PIN was accepted; tab1 then moves on to the next
    ''' certificate still needing one.
    ''' </summary>
    Private Sub btnpin_Click(sender As Object, e As EventArgs) Handles btnpin.Click
        Dim msg As String = Form1.pr.tksetpin(fcert.Text, fpin.Text, False)
        If msg = "" Then
            tab1()
        Else
            Form1.pr.probleme("Introducerea pin-ului a eșuat:" & Environment.NewLine & msg)
        End If
    End Sub

    Private Sub pweye_Click(sender As Object, e As EventArgs) Handles pweye.Click
        fpin.UseSystemPasswordChar = Not fpin.UseSystemPasswordChar
        If fpin.UseSystemPasswordChar Then
            pweye.ForeColor = Color.DarkGray
        Else
            pweye.ForeColor = Color.Black
        End If
    End Sub
    ''' <summary>
    ''' Puts the first certificate whose pininfo lacks "reținut" into fcert. When every certificate
    ''' has it, the PIN panel is disabled and Panel3 is shown.
    ''' </summary>
    Private Sub tab1()
        fcert.Text = ""
        Dim toPinok As Boolean = True
        For Each ce In Form1.pr.ces
            If Form1.pr.pininfo(ce.Value).Contains("reținut") = False Then
                fcert.Text = ce.Key
                toPinok = False
                Exit For
            End If
        Next
        Panel2.Enabled = Not (toPinok)
        Panel3.Visible = toPinok
    End Sub

    ''' <summary>
    ''' Each failed check overwrites nok, so only the last failure is reported; the emptiness check
    ''' runs only when the others passed.
    ''' </summary>
    Private Sub chsfolder_CheckedChanged(sender As Object, e As EventArgs) Handles chsfolder.CheckedChanged
        If loaded = False Then Exit Sub
        If sender.Checked Then
            Dim sff As New WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser
            sff.Title = "Alege folderul de unde preiau fișiere"
            sff.RootFolder = sfolder.Text
            If sff.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim sf = sff.SelectedFolder
                Dim nok As String = ""

                If Form1.pr.isfolderpermission(sf) = False Then
                    nok = "Utilizatorul nu are drepturi de scriere în folderul selectat."
                End If

                ' The separator is appended so that the install folder itself is caught as well as
                ' its subfolders, when AppPath ends with one.
                If (sf & "\").StartsWith(Form1.pr.AppPath) Then
                    nok = "Trebuie să fie diferit de folderul de instalare al BelriLix."
                End If

                If sf = efolder.Text Then
                    nok = "Trebuie să fie diferit de folderul de export."
                End If

                If nok = "" Then
                    Dim subf As DirectoryInfo() = New DirectoryInfo(sf).GetDirectories("*", SearchOption.TopDirectoryOnly)
                    Dim subff As FileInfo() = New DirectoryInfo(sf).GetFiles("*", SearchOption.TopDirectoryOnly)
                    If subf.Length > 0 Or subff.Length > 0 Then
                        nok = "Folderul ales trebuie să fie gol."
                    End If
                End If

                If nok = "" Then
                    sfolder.Text = sf
                Else
                    Form1.pr.probleme(nok)
                End If
            End If
        Else
            sfolder.Text = ""
        End If
        ' Syncs the box with the outcome: cancelling or a rejected folder unchecks it. That
        ' re-enters this handler through the Else branch, which only clears the text.
        sender.Checked = sfolder.Text <> ""
    End Sub
    ''' <summary>
    ''' Same flow as chsfolder_CheckedChanged, except the export folder need not be empty.
    ''' </summary>
    Private Sub efolder_CheckedChanged(sender As Object, e As EventArgs) Handles chefolder.CheckedChanged
        If loaded = False Then Exit Sub
        If sender.Checked Then
            Dim eff As New WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser
            eff.Title = "Alege folderul unde se exportă fișiere"
            eff.RootFolder = efolder.Text
            If eff.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim ef As String = eff.SelectedFolder
                Dim nok As String = ""

                If Form1.pr.isfolderpermission(ef) = False Then
                    nok = "Utilizatorul nu are drepturi de scriere în folderul selectat."
                End If

                If (ef & "\").StartsWith(Form1.pr.AppPath) Then
                    nok = "Trebuie să fie diferit de folderul de instalare al BelriLix."
                End If

                If ef = sfolder.Text Then
                    nok = "Trebuie să fie diferit de folderul de preluare."
                End If

                If nok = "" Then
                    efolder.Text = ef
                Else
                    Form1.pr.probleme(nok)
                End If
            End If
        Else
            efolder.Text = ""
        End If
        sender.Checked = efolder.Text <> ""
    End Sub

    Private Sub empweye_Click(sender As Object, e As EventArgs) Handles empweye.Click
        femailpass.UseSystemPasswordChar = Not femailpass.UseSystemPasswordChar
        If femailpass.UseSystemPasswordChar Then
            empweye.ForeColor = Color.DarkGray
        Else
            empweye.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Steps through the CheckState values 0, 1, 2 in order, Unchecked to Checked to Indeterminate,
    ''' and wraps back to Unchecked.
    ''' </summary>
    Private Sub chFacturi_Click(sender As Object, e As EventArgs) Handles chFacturiPrimite.Click, chFacturiTrimise.Click, chFacturiSumar.Click
        If sender.CheckState = 2 Then
            sender.CheckState = CheckState.Unchecked
        Else
            sender.CheckState += 1
        End If
    End Sub

    Private Sub femail_TextChanged(sender As Object, e As EventArgs) Handles femail.TextChanged
        If femail.Text.Contains("@yahoo.") Then
            smtp = "smtp.mail.yahoo.com"
            smtpport = "587"
            Linkppa.Visible = True
            Linkppa.Tag = "https://help.yahoo.com/kb/SLN15241.html"
        ElseIf femail.Text.Contains("@gmail.com") Then
            smtp = "smtp.gmail.com"
            smtpport = "587"
            Linkppa.Visible = True
            Linkppa.Tag = "https://support.google.com/accounts/answer/185833?hl=ro"
        ElseIf femail.Text.Contains("@outlook.com") Then
            smtp = "smtp-mail.outlook.com"
            smtpport = "587"
            Linkppa.Visible = True
            Linkppa.Tag = "https://support.microsoft.com/ro-ro/account-billing/crearea-parolelor-de-aplica%C8%9Bie-din-pagina-informa%C8%9Bii-de-securitate-previzualizare-d8bc744a-ce3f-4d4d-89c9-eb38ab9d4137"
        Else
            Dim il As Integer = femail.Text.IndexOf("@") + 1
            If il > 1 Then
                smtp = "mail." & femail.Text.Substring(il)
            End If
            smtpport = "465"
            Linkppa.Visible = False
        End If
    End Sub

    Private Sub Linkppa_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Linkppa.LinkClicked
        Process.Start(sender.Tag)
    End Sub

    ''' <summary>
    ''' A new worker replaces this one for each test; IsBusy stops a second test from starting while
    ''' one runs.
    ''' </summary>
    Dim bw As New BackgroundWorker
    Private Sub femail_Leave(sender As Object, e As EventArgs) Handles femailpass.Leave, femail.Leave
        If bw.IsBusy Then Exit Sub
        If femail.Text = "" Or femailpass.Text = "" Then
            emrezimg.Image = Nothing
            emreztxt.Text = "."
        Else
            emrezimg.Image = My.Resources.Resources.at
            emreztxt.Text = "Verificare..."
            bw = New System.ComponentModel.BackgroundWorker
            AddHandler bw.DoWork, AddressOf emailsend_bw
            AddHandler bw.RunWorkerCompleted, AddressOf emailsend_ready
            ' Sends the address, password and whether an app password is needed, which the help
            ' link's visibility shows.
            bw.RunWorkerAsync(New Object() {femail.Text, femailpass.Text, Linkppa.Visible})
        End If
    End Sub
    ''' <summary>
    ''' Runs off the UI thread and reads the smtp and smtpport fields as they are at connect time.
    ''' The result is "" on success or an error text for emailsend_ready.
    ''' </summary>
    Private Sub emailsend_bw(sender As Object, e As DoWorkEventArgs)
        Dim msg As String = ""
        Dim args As Object() = e.Argument
        Dim em As String = args(0)
        Dim pw As String = args(1)
        Dim needAppPass As Boolean = args(2)
        If New System.Text.RegularExpressions.Regex("^([^\s\@]+)\@([a-z\d\-\.]+)\.([a-z\d\-]+)$").IsMatch(em) Then
            ' An app password is recognised only by having 16 characters.
            If needAppPass AndAlso pw.Length <> 16 Then
                msg = "Necesită o ""parolă pentru aplicație""!"
            End If
            If msg = "" Then
                ' The failure text is set first so a thrown exception only appends its message;
                ' reaching the end of the Using block clears it.
                msg = "Conectarea la server a eșuat."
                Try
                    Using smtpClient As New MailKit.Net.Smtp.SmtpClient()
                        smtpClient.Timeout = 10000
                        smtpClient.Connect(smtp, smtpport)
                        smtpClient.Authenticate(em, pw)
                        smtpClient.Disconnect(True)
                    End Using
                    msg = ""
                Catch ex As Exception
                    msg &= " " & ex.Message
                End Try
            End If
        Else
            msg = "Adresa de email este malformată."
        End If
        e.Result = msg
    End Sub
    ''' <summary>
    ''' Shows the test outcome. The "Conexiune OK" text set here is the value Closing checks before
    ''' saving the email settings.
    ''' </summary>
    Private Sub emailsend_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim msg = e.Result
        If msg = "" Then
            emrezimg.Image = My.Resources.Resources.ok
            emreztxt.Text = "Conexiune OK"
        Else
            emrezimg.Image = My.Resources.Resources.cross
            emreztxt.Text = msg
        End If
    End Sub
End Class
