' Validates and colour-codes the five export file-name templates, and turns on automatic export
' only once the form is valid and an export folder is chosen. Each template box is re-checked
' whenever its text changes. The check also runs when auto-export is switched on and when a
' default template is filled in. When auto-export is switched on, relative templates get the
' chosen folder put in front of them. The same file also starts the database connection check on a
' background worker.
Imports WK.Libraries.BetterFolderBrowserNS
Imports System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only if the template contains at least one placeholder allowed for this box and
    ''' has no path error. i starts at 0, so a template with no placeholder at all is marked bad at
    ''' its first character. Later path checks overwrite i, so the last rule that matches picks the
    ''' red character. For example, "C:\out\{NUM}\" ends in a backslash, so i = 12.
    ''' </summary>
    Private Function formatexp_TextChanged(sender As Object, e As EventArgs) Handles formdecl.TextChanged, formrecp.TextChanged, formspvf.TextChanged, formfa.TextChanged, formtr.TextChanged
        Dim i As Integer = 0, istart As Integer = sender.SelectionStart
        sender.BackColor = Color.Empty
        sender.SelectAll()
        sender.SelectionColor = Color.Black
        sender.SelectionBackColor = sender.BackColor
        Dim stypes() As String = {}
        Select Case sender.Name
            Case "formdecl", "formrecp"
                stypes = {"DEC", "NUM", "ALI", "CIF", "LUA", "DAT", "AAAA", "LL", "TIP", "IDD", "UID"}
            Case "formspvf"
                stypes = {"NUM", "ALI", "CIF", "LUA", "DAT", "AAAA", "LL", "TIP", "IDD", "DES", "UID"}
            Case "formfa"
                stypes = {"DEC", "NUM", "ALI", "CIF", "SPL", "BUY", "LUA", "DAT", "AAAA", "LL", "ZZ", "TIP", "IDD", "IDE", "NR", "UID"}
            Case "formtr"
                stypes = {"DEC", "NUM", "ALI", "CIF", "PAR", "TRA", "REF", "LUA", "DAT", "AAAA", "LL", "ZZ", "IDD", "NR", "UID"}
        End Select
        For Each t As String In stypes
            ' kmax is the last occurrence, so the loop ends after colouring each copy of the
            ' token. When the token is absent, kmax is -1 and the loop is skipped.
            Dim slen = sender.TextLength, k As Integer = 0, kmax = sender.Text.LastIndexOf("{" & t & "}")
            While k <= kmax
                If sender.Find("{" & t & "}", k, slen, RichTextBoxFinds.None) <> -1 Then
                    sender.SelectionColor = Color.Green
                    i = -1
                End If
                k = sender.Text.IndexOf("{" & t & "}", k) + 1
            End While
        Next
        ' Everything up to the last backslash is the folder part. It is tinted one colour for
        ' absolute drive or UNC paths and another for relative ones.
        If sender.Text.LastIndexOf("\") > -1 Then
            sender.Select(0, sender.Text.LastIndexOf("\") + 1)
            If sender.Text.Length > 2 AndAlso (sender.Text.Substring(1, 2) = ":\" Or sender.Text.Substring(0, 2) = "\\") Then
                sender.SelectionBackColor = Color.Thistle
                ' An absolute drive path whose drive root does not exist puts i back to 0, which
                ' makes the template invalid even though it has placeholders.
                If sender.Text.Substring(1, 2) = ":\" AndAlso Not Directory.Exists(sender.Text.Substring(0, 3)) Then
                    i = 0
                End If
            Else
                sender.SelectionBackColor = Color.PaleTurquoise
            End If
            If sender.Text.LastIndexOf("\") = sender.Text.Length - 1 Then i = sender.Text.Length - 1
            If sender.Text.LastIndexOf("\\") > 0 Then i = sender.Text.LastIndexOf("\\")
            If sender.Text.LastIndexOf(":") > 1 Then i = sender.Text.LastIndexOf(":")
            If sender.Text.IndexOfAny(Path.GetInvalidPathChars) >= 0 Then i = sender.Text.IndexOfAny(Path.GetInvalidPathChars)
        End If
        ' On error, the whole box turns yellow and only the character at i is red. The caret is
        ' then restored, so typing is not disturbed.
        If i >= 0 Then
            sender.SelectAll()
            sender.BackColor = Color.Yellow
            sender.SelectionBackColor = sender.BackColor
            sender.Select(i, 1)
            sender.SelectionBackColor = Color.Red
        End If
        sender.DeselectAll()
        sender.SelectionStart = istart
        ' And does not short-circuit, so formtsabs() is always evaluated here. If it returns
        ' False, auto-export is switched off after any template edit.
        autoexpf.Checked = autoexpf.Checked And formtsabs()
        Return i = -1
    End Function
    Private Sub autoexpf_CheckedChanged(sender As Object, e As EventArgs) Handles autoexpf.CheckedChanged
        If autoexpf.Checked Then
            ' AndAlso stops at the first failed check, so boxes after it are not re-highlighted.
            ' vstart and vstop are compared as strings, and an empty vstop counts as having no
            ' upper bound. Unchecking here raises this handler again, but with Checked False it
            ' does nothing.
            If Not (fld_TextChanged(vcifs, EventArgs.Empty) AndAlso
                    formatexp_TextChanged(formdecl, EventArgs.Empty) AndAlso
                    formatexp_TextChanged(formrecp, EventArgs.Empty) AndAlso
                    formatexp_TextChanged(formspvf, EventArgs.Empty) AndAlso
                    formatexp_TextChanged(formfa, EventArgs.Empty) AndAlso
                    formatexp_TextChanged(formtr, EventArgs.Empty) AndAlso
                    (vstart.Text <= vstop.Text Or vstop.Text = "")) Then Form1.pr.probleme("Completați corect și complet formularul!") : autoexpf.Checked = False : Exit Sub
            ' Cancelling the folder dialog leaves the checkbox as it is.
            If Not formtsabs() Then
                Dim firmfolder = New BetterFolderBrowser With {.Title = "Alege folderul unde se face export", .RootFolder = mySy.ie_folder}
                If firmfolder.ShowDialog(Me) = DialogResult.OK Then
                    Dim fname As String = firmfolder.SelectedFolder, ep As String = ""
                    ' When several rules fail, the last one assigned to ep is the message shown.
                    If Not Form1.pr.isfolderpermission(fname) Then ep = "Utilizatorul nu are drepturi de scriere în folderul selectat."
                    ' Adding a backslash lets the chosen folder match the install path in the same
                    ' trailing-separator form, so the install folder itself is rejected as well as
                    ' its subfolders.
                    If (fname & "\").StartsWith(Form1.pr.AppPath) Then ep = "Trebuie să fie diferit de folderul de instalare al BelriLix."
                    If fname = sfolder.Text Then ep = "Trebuie să fie diferit de folderul «Preia din»."
                    If ep = "" Then
                        mySy.ie_folder = fname
                        ' A template that is not already a drive or UNC path gets the export
                        ' folder put in front of it. Each assignment fires the template's
                        ' TextChanged validation.
                        If formdecl.Text.Length <= 2 OrElse Not (formdecl.Text.Substring(1, 2) = ":\" Or formdecl.Text.Substring(0, 2) = "\\") Then formdecl.Text = mySy.ie_folder & "\" & formdecl.Text
                        If formrecp.Text.Length <= 2 OrElse Not (formrecp.Text.Substring(1, 2) = ":\" Or formrecp.Text.Substring(0, 2) = "\\") Then formrecp.Text = mySy.ie_folder & "\" & formrecp.Text
                        If formspvf.Text.Length <= 2 OrElse Not (formspvf.Text.Substring(1, 2) = ":\" Or formspvf.Text.Substring(0, 2) = "\\") Then formspvf.Text = mySy.ie_folder & "\" & formspvf.Text
                        If formfa.Text.Length <= 2 OrElse Not (formfa.Text.Substring(1, 2) = ":\" Or formfa.Text.Substring(0, 2) = "\\") Then formfa.Text = mySy.ie_folder & "\" & formfa.Text
                        If formtr.Text.Length <= 2 OrElse Not (formtr.Text.Substring(1, 2) = ":\" Or formtr.Text.Substring(0, 2) = "\\") Then formtr.Text = mySy.ie_folder & "\" & formtr.Text
                        ' Sets the checkbox again, because the TextChanged handlers fired above
                        ' can clear it through their formtsabs() check.
                        autoexpf.Checked = True
                        If MessageBox.Show("Exportă din nou fișierele deja procesate?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            btnexportPDF_Click(btnexportPDF, EventArgs.Empty)
                        End If
                    Else
                        Form1.pr.probleme(ep)
                        autoexpf.Checked = False
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The default templates are relative paths. Assigning one triggers validation, and turning on
    ''' auto-export later puts the export folder in front of it.
    ''' </summary>
    Private Sub formatdecldefault_Click(sender As Object, e As EventArgs) Handles formatdecldefault.Click
        formdecl.Text = "{NUM}\{LUA}\{TIP}\{CIF} {TIP} {LUA} {UID}_Declaratie"
    End Sub
    Private Sub formatrecpdefault_Click(sender As Object, e As EventArgs) Handles formatrecpdefault.Click
        formrecp.Text = "{NUM}\{LUA}\{TIP}\{CIF} {TIP} {LUA} {UID}_Recipisa"
    End Sub
    Private Sub formatfadefault_Click(sender As Object, e As EventArgs) Handles formatfadefault.Click
        formfa.Text = "{NUM}\{LUA}\FACTURI\{TIP}_{NR}_{DAT}_{UID}_Factura"
    End Sub
    Private Sub formattrdefault_Click(sender As Object, e As EventArgs) Handles formattrdefault.Click
        formtr.Text = "{NUM}\{LUA}\TRANSPORT\{NR}_{DAT}_{UID}_Transport"
    End Sub
    Private Sub formatspvfdefault_Click(sender As Object, e As EventArgs) Handles formatspvfdefault.Click
        formspvf.Text = "{NUM}\{LUA}\{TIP}\{CIF} {DAT} {DES} {UID}_SPV"
    End Sub
    Private Sub conndefault_Click(sender As Object, e As EventArgs) Handles conndefault.Click
        connstring.Text = defconn
        dbconn()
    End Sub
    ''' <summary>
    ''' Clipboard.SetText throws on an empty string or when the clipboard is unavailable. The error
    ''' text is shown to the user instead.
    ''' </summary>
    Private Sub conncopy_Click(sender As Object, e As EventArgs) Handles conncopy.Click
        Try
            Clipboard.SetText(connet.Text)
        Catch ex As Exception
            Form1.pr.probleme(ex.Message)
        End Try
    End Sub
    Private Sub btnconnverify_Click(sender As Object, e As EventArgs) Handles btnconnverify.Click
        dbconn()
    End Sub
    ''' <summary>
    ''' Disables every tab and the connection controls while the server is checked. Nothing here
    ''' turns them back on; the worker reports back through dbconn_ready.
    ''' </summary>
    Private Sub dbconn()
        Label2.Visible = False
        connsec.Image = Nothing
        connet.Visible = False
        conncopy.Visible = False
        btnconnverify.Enabled = False
        GroupSec.Enabled = False
        GroupDB.Enabled = False
        TabPage1.Enabled = False
        TabPage2.Enabled = False
        TabPage3.Enabled = False
        TabPage4.Enabled = False
        TabPage5.Enabled = False
        loading.Visible = True
        Linkms.Visible = False
        connrez.ForeColor = System.Drawing.SystemColors.WindowText
        connrez.Text = "Verifică accesarea serverului..."
        ' A new worker is created for each check. Form1.pr and the connection string are passed as
        ' the argument, so dbconn_bw does not have to read form controls from its background
        ' thread.
        bgw = New System.ComponentModel.BackgroundWorker
        bgw.WorkerSupportsCancellation = True
        AddHandler bgw.DoWork, AddressOf dbconn_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf dbconn_ready
        bgw.RunWorkerAsync(New Object() {Form1.pr, connstring.Text})
    End Sub
End Class
