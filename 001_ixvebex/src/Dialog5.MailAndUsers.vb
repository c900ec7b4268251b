' Configures per-user mail and SMS settings in the settings dialog and keeps the user and company
' grids filled. Folder pickers and reset buttons edit the interconnection folder fields, and each
' of them refuses while Form1.pr.modpasiv is above 1. Leaving any mail field starts a
' BackgroundWorker that probes the SMTP and IMAP servers with MailKit. The worker and the
' certificate callback report back through the shared ccverr string and the mailconn label.
' showtabeluseri fills DataGridView2 from usi and DataGridView3 from the MongoDB "cf" collection.
' The add and modify handlers load a user into Panel2, tick DataGridView3 rows from that user's
' cuis, and call recalcul to set the header check box.
Imports System.Data.SqlClient
Imports MongoDB.Driver
Imports MongoDB.Bson

Imports System.Threading
Imports System.Windows.Forms
Imports System.Web
Imports System.Web.Extensions
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports DnsClient
Imports System.Collections.Generic

Partial Public Class Dialog5


    Private Sub iofolder_Click(sender As Object, e As EventArgs) Handles iofolder.Click
        ' The folder handlers below repeat this guard with the same message: a modpasiv of 1 or
        ' less lets the change through, anything higher blocks it.
        If Form1.pr.modpasiv > 1 Then
            Form1.pr.probleme("Opțiune indisponibilă în Mod Pasiv")
            Exit Sub
        End If

        ' Starting the browser at the current field text opens it where the last accepted folder
        ' was.
        Dim fbd As New WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser()
        fbd.Title = "Alege folderul de interconectare cu alte aplicații"
        fbd.RootFolder = iofolder.Text

        If fbd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim getsh As String = fbd.SelectedFolder
            Dim pbmsh As String = ""

            ' The checks run in order and each failing one overwrites pbmsh, so only the last
            ' failing rule is shown. If the folder is both unwritable and equal to sfolder, the
            ' «Preia din» message wins.
            If Not Form1.pr.isfolderpermission(getsh) Then
                pbmsh = "Utilizatorul nu are drepturi de scriere în folderul selectat."
            End If

            ' Appending a backslash lets a selection of the install folder itself match, not only
            ' its subfolders, when AppPath ends with a separator. For example C:\App becomes
            ' C:\App\ and matches an AppPath of C:\App\.
            If (getsh + "\").StartsWith(Form1.pr.AppPath) Then
                pbmsh = "Trebuie să fie diferit de folderul de instalare al BelriLix."
            End If
            If getsh = sfolder.Text Then
                pbmsh = "Trebuie să fie diferit de folderul «Preia din»"
            End If

            ' Only a folder that passed every check is written back; otherwise the field keeps its
            ' previous value.
            If pbmsh = "" Then
                iofolder.Text = getsh
            Else
                Form1.pr.probleme(pbmsh)
            End If
        End If
    End Sub

    Private Sub sfolderreset_Click(sender As Object, e As EventArgs) Handles sfolderreset.Click
        If Form1.pr.modpasiv > 1 Then
            Form1.pr.probleme("Opțiune indisponibilă în Mod Pasiv")
            Exit Sub
        End If

        sfolder.Text = ""
    End Sub

    Private Sub tfolderreset_Click(sender As Object, e As EventArgs) Handles tfolderreset.Click
        If Form1.pr.modpasiv > 1 Then
            Form1.pr.probleme("Opțiune indisponibilă în Mod Pasiv")
            Exit Sub
        End If

        tfolder.Text = ""
    End Sub

    Private Sub iofolderreset_Click(sender As Object, e As EventArgs) Handles iofolderreset.Click
        If Form1.pr.modpasiv > 1 Then
            Form1.pr.probleme("Opțiune indisponibilă în Mod Pasiv")
            Exit Sub
        End If

        iofolder.Text = ""
    End Sub

    Private Sub thprint_CheckedChanged(sender As Object, e As EventArgs) Handles thepr.CheckedChanged
        theprmm.Enabled = thepr.Checked
    End Sub

    ''' <summary>
    ''' One handler serves both boxes. verif394 is usable only while verifde is checked, and vtvaeml
    ''' only while verif394 is both checked and enabled. Unchecking verifde therefore disables
    ''' vtvaeml even if verif394 stays checked.
    ''' </summary>
    Private Sub opt_CheckedChanged(sender As Object, e As EventArgs) Handles verifde.CheckedChanged, verif394.CheckedChanged
        verif394.Enabled = verifde.Checked
        vtvaeml.Enabled = verif394.Checked AndAlso verif394.Enabled
    End Sub

    Private Sub femail_TextChanged(sender As Object, e As EventArgs) Handles femail.TextChanged
        ' Matching on a domain substring fills the known server presets, clears femailuser and
        ' locks it. testmail then falls back to the address itself as the login. Only the first
        ' two branches also force fauth on.
        If femail.Text.Contains("@yahoo.") Then
            fauth.Checked = True
            fsmtp.Text = "smtp.mail.yahoo.com"
            fsmtpport.Text = "587"
            fimap.Text = "imap.mail.yahoo.com"
            fimapport.Text = "993"
            femailuser.Text = ""
            femailuser.ReadOnly = True
            Linkppa.Visible = True
            ' The Tag holds the help page that Linkppa_LinkClicked opens.
            Linkppa.Tag = "https://help.yahoo.com/kb/SLN15241.html"
        ElseIf femail.Text.Contains("@gmail.com") Then
            fauth.Checked = True
            fsmtp.Text = "smtp.gmail.com"
            fsmtpport.Text = "587"
            fimap.Text = "imap.gmail.com"
            fimapport.Text = "993"
            femailuser.Text = ""
            Linkppa.Visible = True
            Linkppa.Tag = "https://support.google.com/accounts/answer/185833?hl=ro"
            femailuser.ReadOnly = True
        ElseIf femail.Text.Contains("@outlook.com") Then
            fsmtp.Text = "smtp-mail.outlook.com"
            fsmtpport.Text = "587"
            fimap.Text = "outlook.office365.com"
            fimapport.Text = "993"
            femailuser.Text = ""
            Linkppa.Visible = True
            Linkppa.Tag = "https://support.microsoft.com/ro-ro/account-billing/crearea-parolelor-de-aplica%C8%9Bie-din-pagina-informa%C8%9Bii-de-securitate-previzualizare-d8bc744a-ce3f-4d4d-89c9-eb38ab9d4137"
            femailuser.ReadOnly = True
        Else
            Linkppa.Visible = False
            femailuser.ReadOnly = False
        End If
    End Sub

    Private Sub Linkppa_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Linkppa.LinkClicked
        ' Process.Start on the Tag string, resolved late-bound, hands the link to the shell's
        ' default handler.
        System.Diagnostics.Process.Start(sender.Tag)
    End Sub

    Private Sub formdshelp_Click(sender As Object, e As EventArgs) Handles formdshelp.Click
        System.Diagnostics.Process.Start("https://www.docs.example/ghid#2_6_1_6")
    End Sub


    ''' <summary>
    ''' Runs when any mail field loses focus, and is also called directly by UserModifica_Click once
    ''' a stored user is loaded.
    ''' </summary>
    Private Sub testmail(sender As Object, e As EventArgs) _
        Handles femailuser.Leave, femail.Leave, fimapport.Leave, fimap.Leave, fsmtp.Leave, fsmtpport.Leave, femailpass.Leave

        ' In passive mode, or while an earlier probe is still running, nothing is queued, so the
        ' label can reflect values from before the latest edit.
        If Form1.pr.modpasiv > 1 Then Exit Sub

        If bw.IsBusy Then Exit Sub
        ' A probe needs an address and at least one of the two server hosts; otherwise the status
        ' text is simply cleared.
        If femail.Text = "" Or (fsmtp.Text = "" And fimap.Text = "") Then
            mailconn.Text = ""
            Exit Sub
        End If

        loading.Visible = True
        mailconn.ForeColor = Color.LightGray

        ' The address doubles as the login unless a separate user name was entered.
        Dim myuser As String = femail.Text
        If femailuser.Text <> "" Then
            myuser = femailuser.Text
        End If

        ' fimp stays disabled until emailsend_ready decides from the result whether to re-enable
        ' it.
        fimp.Enabled = False
        ' Clearing ccverr first keeps certificate text from an earlier probe out of this run's
        ' report.
        ccverr = ""
        ' A fresh worker is built for each probe, with both handlers attached to that instance
        ' only.
        bw = New System.ComponentModel.BackgroundWorker
        AddHandler bw.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf emailsend_bw)
        AddHandler bw.RunWorkerCompleted, New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf emailsend_ready)

        ' emailsend_bw reads this array by position: 0 login, 1 password, 2 SMTP host, 3 SMTP
        ' port, 4 IMAP host, 5 IMAP port.
        bw.RunWorkerAsync(New String() {
            myuser, femailpass.Text, fsmtp.Text, fsmtpport.Text, fimap.Text, fimapport.Text})


    End Sub

    ''' <summary>
    ''' MailKit calls this during the TLS handshake. It rebuilds ccverr from the reported policy
    ''' errors and returns True only when none was flagged. A False return makes Connect fail, and
    ''' emailsend_bw then reports ccverr instead of the exception message.
    ''' </summary>
    Public Function CustomCertificateValidationCallback(se As Object, cert As X509Certificate, chain As X509Chain, sslerror As SslPolicyErrors) As Boolean

        ccverr = ""

        ' The errors are flags that can combine, so each one is tested with a bit mask and may add
        ' its own line.
        If (sslerror And SslPolicyErrors.RemoteCertificateNameMismatch) <> SslPolicyErrors.None Then
            ccverr += "Certificat server nepotrivit: " & cert.Subject & Environment.NewLine
        End If
        If (sslerror And SslPolicyErrors.RemoteCertificateNotAvailable) <> SslPolicyErrors.None Then
            ccverr += "Certificat server indisponibil" & Environment.NewLine
        End If
        If (sslerror And SslPolicyErrors.RemoteCertificateChainErrors) <> SslPolicyErrors.None Then
            ccverr += "Eroare lanț de încredere server:" & Environment.NewLine
            ' Chain problems list each status text, then after a separator the subject of every
            ' certificate in the chain.
            For Each Status In chain.ChainStatus
                ccverr += Status.StatusInformation & Environment.NewLine
            Next

            ccverr += "---" & Environment.NewLine

            Dim illCertificate As System.Security.Cryptography.X509Certificates.X509ChainElement
            Dim enm As X509ChainElementEnumerator = chain.ChainElements.GetEnumerator()
            While enm.MoveNext()
                illCertificate = enm.Current
                ccverr += illCertificate.Certificate.Subject & Environment.NewLine
            End While
        End If

        If ccverr = "" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Runs on the worker thread. The SMTP probe runs first, then IMAP, and each is skipped when
    ''' the login or its own host is empty. Messages accumulate, so one result can report both
    ''' failures.
    ''' </summary>
    Private Sub emailsend_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim args() As String = e.Argument
        Dim errormess As String = ""

        ' One stopwatch spans both probes, so the reported time is their total.
        Dim mysw As Stopwatch = Stopwatch.StartNew()

        If args(0) <> "" AndAlso args(2) <> "" Then
            Dim client As New MailKit.Net.Smtp.SmtpClient
            Try
                client.ServerCertificateValidationCallback = AddressOf CustomCertificateValidationCallback

                ' MailKit's Timeout is in milliseconds and applies to each operation.
                client.Timeout = 10000
                ' CInt throws on a blank or non-numeric port, and the Catch below reports that as
                ' this protocol's error. SecureSocketOptions.Auto leaves the choice between SSL
                ' and STARTTLS to MailKit based on the port.
                client.Connect(args(2), CInt(args(3)), MailKit.Security.SecureSocketOptions.Auto)

                ' SMTP logs in only when fauth is ticked, while the IMAP probe below always
                ' authenticates.
                If fauth.Checked Then
                    client.Authenticate(args(0), args(1))
                End If

                client.Disconnect(True)
                client.Dispose()
            Catch ex As Exception
                errormess += "Eroare SMTP: "
                ' When the certificate callback rejected the server, its text is reported in place
                ' of the more generic exception message.
                If ccverr <> "" Then
                    errormess += ccverr
                Else
                    errormess += ex.Message & Environment.NewLine
                End If
            Finally
                client.Dispose()
            End Try
        End If

        If args(0) <> "" AndAlso args(4) <> "" Then
            Dim client As New MailKit.Net.Imap.ImapClient
            Try
                client.ServerCertificateValidationCallback = AddressOf CustomCertificateValidationCallback
                client.Timeout = 10000
                client.Connect(args(4), CInt(args(5)), MailKit.Security.SecureSocketOptions.Auto)
                client.Authenticate(args(0), args(1))
                client.Disconnect(True)
                client.Dispose()

            Catch ex As Exception
                errormess += "Eroare IMAP: "
                If ccverr <> "" Then
                    errormess += ccverr
                Else
                    errormess += ex.Message & Environment.NewLine
                End If
            Finally
                client.Dispose()
            End Try
        End If

        mysw.Stop()
        ' The result is a flag that is true only when no message was collected, then the elapsed
        ' milliseconds, then the text. For example, an IMAP-only failure after 2345 ms gives
        ' {False, 2345, "Eroare IMAP: ..."}.
        e.Result = New Object() {errormess = "", mysw.ElapsedMilliseconds, errormess}
    End Sub


    ''' <summary>
    ''' Runs back on the UI thread, so it can update the controls directly.
    ''' </summary>
    Private Sub emailsend_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)

        Dim resp = e.Result
        loading.Visible = False

        If resp(0) Then
            mailconn.ForeColor = Color.Green
            mailconn.Text = "Conexiune OK, " & resp(1) & " ms"
            LinkDetalii.Visible = False
            ' On success fimp is always re-enabled; on failure it is re-enabled only when an SMS
            ' gateway is chosen.
            fimp.Enabled = True
        Else
            mailconn.ForeColor = Color.Red
            mailconn.Text = "Conexiunea a eșuat"
            LinkDetalii.Visible = True
            ' ccverr now holds the whole combined message that LinkDetalii_LinkClicked shows.
            ccverr = resp(2)
            If fsmsgw.Text <> "" Then
                fimp.Enabled = True
            End If
        End If


    End Sub

    Private Sub LinkDetalii_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkDetalii.LinkClicked
        MessageBox.Show(ccverr, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Private Sub vdtch_CheckedChanged(sender As Object, e As EventArgs) Handles vdtch.CheckedChanged
        vdata.Visible = vdtch.Checked
    End Sub



    Private Sub connrez_Click(sender As Object, e As EventArgs) Handles connrez.Click
        ' Only the red state counts as a problem worth reporting; other states do nothing on
        ' click.
        If connrez.ForeColor = Color.Red Then Form1.pr.probleme(connrez.Text)
    End Sub

    Private Sub DataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles _
            DataGridView1.SelectionChanged,
            DataGridView2.SelectionChanged,
            DataGridView3.SelectionChanged

        ' Clearing on every change means these grids never keep a highlighted row. The call is
        ' late-bound through sender.
        sender.ClearSelection()
    End Sub

    Private Sub DataGridView2_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView2.MouseClick
        ' A left click on a cell stores the row's first cell, the user id, in myClickId, which
        ' UserModifica_Click later reads. It then opens MenuUser at the pointer.
        Dim hti As System.Windows.Forms.DataGridView.HitTestInfo = DataGridView2.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                myClickId = DataGridView2.Rows(hti.RowIndex).Cells(0).Value
                MenuUser.Show(DataGridView2, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    Private Sub fsmsgw_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fsmsgw.SelectedIndexChanged
        ' The user field is disabled when no gateway is chosen or for the two gateways that take
        ' only an API key. Password and sender are enabled for any gateway.
        fsmsuser.Enabled = Array.IndexOf({"", "seeme.ro", "smso.ro"}, fsmsgw.Text) = -1
        fsmspass.Enabled = fsmsgw.Text <> ""
        fsmssender.Enabled = fsmsgw.Text <> ""


        ' Labels are reset to the generic captions before the Select so that captions from the
        ' previously chosen gateway do not linger.
        Label39.Text = "User Gateway"
        Label40.Text = "Parolă Gateway"
        Select Case fsmsgw.Text
            Case "bulkgate.com"
                Label39.Text = "Application ID"
                Label40.Text = "Application token"
            Case "calisero.ro"
                Label39.Text = "API key"
                Label40.Text = "API secret"

            Case "seeme.ro", "smso.ro"
                Label40.Text = "API key"

            Case "sendsms.ro"
                Label40.Text = "Parolă / API key"

            Case "smslink.ro"
                Label39.Text = "Connection ID"
                Label40.Text = "Parolă Conn.ID"
        End Select

    End Sub

    Public Sub showtabeluseri()

        ' usi is taken from mySy.users only while it is empty, so later calls keep the in-memory
        ' edits.
        If usi.Count = 0 Then
            usi = mySy.users
        End If

        Dim pos As Integer = 0
        Dim usiKeys As New List(Of String)
        For Each usi2 In usi
            usiKeys.Add(usi2.Key)
            ' Existing rows are reused and new ones added only when needed, then extras are
            ' trimmed. With 5 rows and 3 users, rows 0–2 are overwritten and rows 3 and 4 removed.
            If pos >= DataGridView2.Rows.Count Then
                DataGridView2.Rows.Add()
            End If
            DataGridView2.Rows(pos).Cells("usid").Value = usi2.Key
            DataGridView2.Rows(pos).Cells("usnume").Value = usi2.Value.nume
            Dim cl As Color = Color.LightGray
            ' A green background marks users that have both an address and an SMTP host; magenta
            ' text marks users with imp set.
            If usi2.Value.email <> "" AndAlso usi2.Value.smtp <> "" Then cl = Color.PaleGreen
            DataGridView2.Rows(pos).DefaultCellStyle.BackColor = cl
            cl = SystemColors.ControlText
            If usi2.Value.imp Then cl = Color.Magenta
            DataGridView2.Rows(pos).DefaultCellStyle.ForeColor = cl
            pos += 1
        Next

        ' Removing at index pos repeatedly deletes every trailing row until the count equals the
        ' number of users.
        While DataGridView2.Rows.Count > pos
            DataGridView2.Rows.Remove(DataGridView2.Rows(pos))
        End While


        ' Rows are filled in dictionary order, so the grid is sorted by id afterwards.
        DataGridView2.Sort(DataGridView2.Columns("usid"), System.ComponentModel.ListSortDirection.Ascending)

        ' The filter keeps every document whose _id is not -1.
        Dim cfra As List(Of proces.oCf) = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Ne(Function(x) x._id, -1)).ToList
        ' This grid is rebuilt from scratch with every box unticked; btnadduser_Click and
        ' UserModifica_Click set the ticks afterwards.
        DataGridView3.Rows.Clear()
        pos = 0
        For Each cf2 In cfra
            DataGridView3.Rows.Add()
            DataGridView3.Rows(pos).Cells("id").Value = cf2._id.ToString
            DataGridView3.Rows(pos).Cells("sel").Value = False
            DataGridView3.Rows(pos).Cells("nume").Value = cf2.firma
            ' Both the id and cif cells come from _id.
            DataGridView3.Rows(pos).Cells("cif").Value = cf2._id.ToString
            Dim cl As Color = Color.LightGray
            If Not cf2.activa Then cl = Color.Tomato
            DataGridView3.Rows(pos).DefaultCellStyle.BackColor = cl
            pos += 1
        Next

        DataGridView3.Sort(DataGridView3.Columns("nume"), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    ''' <summary>
    ''' Type-ahead search. Backspace trims the buffer; any other key appends its name and scrolls to
    ''' the first visible row where a cell from column 2 onward starts with the buffer.
    ''' </summary>
    Private Sub Dialog_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView3.KeyDown

        If e.KeyCode = Keys.Back Then
            If searchs.Length > 0 Then
                searchs = searchs.Substring(0, searchs.Length - 1)
            End If
        Else
            ' KeysConverter gives names such as "A" or "NumPad5". After lowercasing and removing
            ' "numpad", these become "a" and "5".
            searchs += New System.Windows.Forms.KeysConverter().ConvertToString(e.KeyCode).ToLower.Replace("numpad", "")
            For i As Integer = 0 To DataGridView3.Rows.Count - 1
                ' Starting at column 2 skips the id column and the check box.
                For j As Integer = 2 To DataGridView3.ColumnCount - 1
                    If DataGridView3.Rows(i).Visible Then
                        If DataGridView3.Rows(i).Cells(j).Value.ToString.ToLower.StartsWith(searchs) Then
                            DataGridView3.FirstDisplayedScrollingRowIndex = i
                            ' Pushing both loop variables past their limits ends both loops at the
                            ' first match.
                            j = DataGridView3.ColumnCount
                            i = DataGridView3.Rows.Count
                        End If
                    End If
                Next
            Next
        End If
        ' Toggling Enabled restarts the timer's countdown from the last key press.
        stim.Enabled = False
        stim.Enabled = True
        sskey.Visible = True
    End Sub

    ''' <summary>
    ''' Empties the search buffer, stops the timer and hides the search indicator.
    ''' </summary>
    Public Sub stick()
        searchs = ""
        stim.Enabled = False
        sskey.Visible = False
    End Sub

    ''' <summary>
    ''' A click flips between checked and unchecked, and an indeterminate header becomes checked.
    ''' The new state is copied to every row, then recalcul runs.
    ''' </summary>
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If
        For i As Integer = 0 To DataGridView3.Rows.Count - 1
            DataGridView3.Rows(i).Cells("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub

    ''' <summary>
    ''' Counts the ticked rows and sets the header: all ticked gives Checked, none gives Unchecked,
    ''' some gives Indeterminate. For example, 2 of 5 gives Indeterminate. An empty grid leaves the
    ''' header untouched.
    ''' </summary>
    Private Sub recalcul()
        Dim actTags As Integer = 0
        For i As Integer = 0 To DataGridView3.Rows.Count - 1
            If CBool(DataGridView3.Rows(i).Cells("sel").Value) Then actTags += 1
        Next
        If DataGridView3.Rows.Count > 0 Then
            If actTags = DataGridView3.Rows.Count AndAlso headcb.CheckState <> CheckState.Checked Then
                headcb.CheckState = CheckState.Checked
            End If
            If actTags = 0 AndAlso headcb.CheckState <> CheckState.Unchecked Then
                headcb.CheckState = CheckState.Unchecked
            End If
            If actTags > 0 AndAlso actTags < DataGridView3.Rows.Count Then
                headcb.CheckState = CheckState.Indeterminate
            End If

        End If
    End Sub

    Private Sub DataGridView3_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView3.MouseClick
        Dim hti As System.Windows.Forms.DataGridView.HitTestInfo = DataGridView3.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                ' Only a click on column 1, the sel check box, toggles the row.
                If hti.ColumnIndex = 1 Then
                    DataGridView3.Rows(hti.RowIndex).Cells("sel").Value = Not DataGridView3.Rows(hti.RowIndex).Cells("sel").Value
                    recalcul()
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView3_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView3.CellMouseMove
        Dim mtext As String = ""
        ' The row and column pair packed into a Point lets the tooltip change only when the
        ' pointer enters a different cell.
        Dim ncell As Point = New Point(e.RowIndex, e.ColumnIndex)
        If ncell <> lastcell Then

            ' Header cells report negative indexes and get no tooltip text.
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                Dim ftext As String = DataGridView3.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString()
                ' An empty result from Form1.dgvtext clears all tooltips instead of showing an
                ' empty one.
                mtext = Form1.dgvtext(ftext)
            End If

            If mtext = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, mtext)
            End If

            lastcell = ncell
        End If
    End Sub

    Private Sub pweye_Click(sender As Object, e As EventArgs) Handles pweye.Click
        ' Each eye button toggles masking on its password box. Dark gray shows that the text is
        ' masked.
        femailpass.UseSystemPasswordChar = Not femailpass.UseSystemPasswordChar
        If femailpass.UseSystemPasswordChar = True Then
            pweye.ForeColor = Color.DarkGray
        Else
            pweye.ForeColor = Color.Black
        End If
    End Sub

    Private Sub onrcpweye_Click(sender As Object, e As EventArgs) Handles onrcpweye.Click
        fonrcpass.UseSystemPasswordChar = Not fonrcpass.UseSystemPasswordChar
        If fonrcpass.UseSystemPasswordChar = True Then
            onrcpweye.ForeColor = Color.DarkGray
        Else
            onrcpweye.ForeColor = Color.Black
        End If
    End Sub


    Private Sub smspweye_Click(sender As Object, e As EventArgs) Handles smspweye.Click
        fsmspass.UseSystemPasswordChar = Not fsmspass.UseSystemPasswordChar
        If fsmspass.UseSystemPasswordChar = True Then
            smspweye.ForeColor = Color.DarkGray
        Else
            smspweye.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Prepares Panel2 for a new user. Every company is unticked, and the id is prefilled with the
    ''' current username unless that user already exists. Fields are cleared and every permission
    ''' box is ticked.
    ''' </summary>
    Private Sub btnadduser_Click(sender As Object, e As EventArgs) Handles btnadduser.Click
        For i As Integer = 0 To DataGridView3.Rows.Count - 1
            DataGridView3.Rows(i).Cells("sel").Value = False
        Next
        recalcul()
        myClickId = ""
        ' If the current username is already taken, the id field starts empty and must be typed.
        If usi.ContainsKey(Form1.pr.myUsername) Then
            fuserid.Text = ""
        Else
            fuserid.Text = Form1.pr.myUsername
        End If
        fuserid.ReadOnly = False
        femailnume.Text = ""
        femail.Text = ""
        fauth.Checked = True
        femailuser.Text = ""
        femailpass.Text = ""
        fsmtp.Text = ""
        fsmtpport.Text = ""
        fimap.Text = ""
        fimapport.Text = ""
        freplyto.Text = ""
        fadrsbcc.Text = ""

        fetlimz.Value = 0
        fetlimh.Value = 0
        fetlimm.Value = 0

        fsmsgw.Text = ""
        fsmsuser.Text = ""
        fsmsuser.Text = ""
        fsmspass.Text = ""
        fsmssender.Text = "BelriLix"

        fimp.Checked = False
        fvde.Checked = True
        fvdh.Checked = True
        fvfa.Checked = True
        fvtr.Checked = True
        fvsp.Checked = True
        fvac.Checked = True
        fvcf.Checked = True
        fvmf.Checked = True
        fvem.Checked = True
        fvet.Checked = True
        fvup.Checked = True

        ' For a new user fvre starts ticked and editable; UserModifica_Click locks it only for the
        ' current user.
        fvre.Checked = True
        fvre.Enabled = True

        Panel2.Visible = True
        ' DataGridView2 is disabled while Panel2 is shown, so no other user can be picked from it
        ' during editing.
        DataGridView2.Enabled = False
    End Sub

    Private Sub UserModifica_Click(sender As Object, e As EventArgs) Handles UserModifica.Click
        ' Nothing happens unless myClickId names a user present in usi.
        If usi.ContainsKey(myClickId) Then
            For i As Integer = 0 To DataGridView3.Rows.Count - 1
                ' A company row is ticked when the user's cuis contains that row's id cell string.
                DataGridView3.Rows(i).Cells("sel").Value = usi(myClickId).cuis.Contains(DataGridView3.Rows(i).Cells("id").Value)
            Next
            recalcul()
            fuserid.Text = myClickId
            ' The id is read-only here because it is the key of the entry in usi.
            fuserid.ReadOnly = True
            femailnume.Text = usi(myClickId).nume
            ' Setting femail fires femail_TextChanged, which may fill presets and clear
            ' femailuser. The stored values assigned on the following lines then overwrite those
            ' presets.
            femail.Text = usi(myClickId).email
            fauth.Checked = usi(myClickId).auth
            femailuser.Text = usi(myClickId).emailuser
            femailpass.Text = usi(myClickId).emailpass
            fsmtp.Text = usi(myClickId).smtp
            fsmtpport.Text = usi(myClickId).smtpport
            fimap.Text = usi(myClickId).imap
            fimapport.Text = usi(myClickId).imapport
            freplyto.Text = usi(myClickId).replyto
            fadrsbcc.Text = usi(myClickId).adrsbcc

            fetlimz.Value = usi(myClickId).etlimz
            fetlimh.Value = usi(myClickId).etlimh
            fetlimm.Value = usi(myClickId).etlimm

            fsmsgw.Text = usi(myClickId).smsgw
            fsmsuser.Text = usi(myClickId).smsuser
            fsmspass.Text = usi(myClickId).smspass
            fsmssender.Text = usi(myClickId).smssender

            fimp.Checked = usi(myClickId).imp
            fvde.Checked = usi(myClickId).vde
            fvdh.Checked = usi(myClickId).vdh
            fvfa.Checked = usi(myClickId).vfa
            fvtr.Checked = usi(myClickId).vtr
            fvsp.Checked = usi(myClickId).vsp
            fvac.Checked = usi(myClickId).vac
            fvcf.Checked = usi(myClickId).vcf
            fvmf.Checked = usi(myClickId).vmf
            fvem.Checked = usi(myClickId).vem
            fvet.Checked = usi(myClickId).vet
            fvup.Checked = usi(myClickId).vup

            ' The current user always keeps vre ticked and cannot untick it; other users show
            ' their stored value.
            fvre.Checked = usi(myClickId).vre Or myClickId = Form1.pr.myUsername
            fvre.Enabled = myClickId <> Form1.pr.myUsername

            Panel2.Visible = True
            DataGridView2.Enabled = False
            ' Probing right after loading shows at once whether the stored mail settings still
            ' connect.
            testmail(femail, EventArgs.Empty)
        End If
    End Sub
End Class
