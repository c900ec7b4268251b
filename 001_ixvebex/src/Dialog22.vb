' Lets the user compose an email or SMS from a stored template for the recipients in drs, checks
' it every second, and then either queues it in the database or opens it in the mail client. On
' load it gathers the allowed placeholder names, which are the htmvars list plus every custom var
' key of the clients involved. It loads the templates of category cat into hmodel and starts a
' one-second timer whose tk handler reads the editor, flags unknown {placeholders} and validates
' the recipients. vars2vals maps placeholder names to one client's values and substitutes them
' into text. On send, each oDr gets a new ObjectId, its text is expanded, and the linked documents
' are stamped with that id; closing copies dr into DialogResult.
Imports IO = System.IO
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson

Public Class Dialog22
    ''' <summary>
    ''' One message to send: the client record, its destination, attachments, extra vars and the ids
    ''' of the documents to link. _id is assigned in btntrimite_Click.
    ''' </summary>
    Public Class oDr
        Public _id As ObjectId
        Public cf As New proces.oCf
        Public dest As String = ""
        Public ats As New List(Of proces.oAtt)
        ''' <summary>
        ''' _id values of documents in the collection chosen by cat; after queueing, the new message
        ''' id is written into each of them.
        ''' </summary>
        Public ids As New List(Of ObjectId)
        ''' <summary>
        ''' Per-message values merged through addvars after the client's own, so they win when a key
        ''' clashes.
        ''' </summary>
        Public vars As New Dictionary(Of String, String)
    End Class
    ''' <summary>
    ''' Holds the placeholder-to-value map for one client: the constructor fills it, addvars merges
    ''' more, and replace substitutes into text.
    ''' </summary>
    Public Class vars2vals
        Private pr As proces
        Private cvars As New Dictionary(Of String, String)
        Sub New(pr As proces, cf As proces.oCf)
            ' Only the first comma-separated phone and email are used; an empty value becomes "-"
            ' so its placeholder never expands to nothing.
            Dim tel As String = cf.tel.Split(",")(0)
            If tel = "" Then tel = "-"
            Dim email As String = cf.email.Split(",")(0)
            If email = "" Then email = "-"
            Dim nume As String = cf.rep
            Dim prenume = "-"
            Dim init = ""
            If nume = "" Then nume = "-"
            ' When cf._id exceeds this fixed threshold, firma replaces the representative's name
            ' before the split below.
            If cf._id > 61917364224.0 Then nume = cf.firma
            ' Splitting on spaces: "A B C" with a one-letter middle part gives nume A, init B,
            ' prenume C; "A BB C D" gives nume A, prenume "BB C D"; a single word stays nume, with
            ' prenume "-" and init "".
            Dim pts As New List(Of String)(nume.Split(" "))
            If pts.Count = 3 AndAlso pts(1).Length = 1 Then
                nume = pts(0)
                init = pts(1)
                prenume = pts(2)
            ElseIf pts.Count > 1 Then
                nume = pts(0)
                pts.RemoveAt(0)
                prenume = String.Join(" ", pts)
            End If
            Dim jud = "-"
            Dim loc = "-"
            Dim str = "-"
            Dim nr = "-"
            Dim bl = "-"
            Dim sc = "-"
            Dim et = "-"
            Dim ap = "-"

            Dim cap As String = "-"
            Dim iban As String = "-"
            Dim banca As String = "-"
            Dim iban_trez As String = "-"
            Dim banca_trez As String = "-"

            ' The address must look like "county, [Sector ]locality, street, Nr.x, Bl.x, Sc.x,
            ' Et.x, Ap.x", with a space after each comma. Absent optional parts yield "" rather
            ' than "-". For example, "Cluj, Cluj-Napoca, Str. Lunga, Nr.5" gives jud Cluj, loc
            ' Cluj-Napoca, str "Lunga" and nr "5". If there is no match, every part stays "-".
            Dim mt = New Regex("([^,]+), (?:Sector )?([^,]+)(?:, ([^,]+))?(?:, Nr\.([^,]+))?(?:, Bl\.([^,]+))?(?:, Sc\.([^,]+))?(?:, Et\.([^,]+))?(?:, Ap\.([^,]+))?", RegexOptions.IgnoreCase).Match(cf.adresa)
            If mt.Success Then
                jud = mt.Groups(1).Value
                loc = mt.Groups(2).Value
                ' The optional group consumed the "Sector " prefix, so it is put back for
                ' Bucuresti.
                If jud = "Bucuresti" Then loc = "Sector " + loc
                str = mt.Groups(3).Value.Replace("Str. ", "")
                nr = mt.Groups(4).Value
                bl = mt.Groups(5).Value
                sc = mt.Groups(6).Value
                et = mt.Groups(7).Value
                ap = mt.Groups(8).Value
            End If
            ' Pads to four digits, e.g. 620 → "0620"; zero or a negative value leaves "-".
            If cf.caen > 0 Then cap = cf.caen.ToString("D4")

            ' The first IBAN containing "TREZ" fills iban_trez and the first other one fills iban;
            ' later entries are ignored.
            If cf.iban.Count > 0 Then
                For Each ib As String In cf.iban
                    If ib.Contains("TREZ") Then
                        If iban_trez = "-" Then iban_trez = ib
                    Else
                        If iban = "-" Then iban = ib
                    End If
                Next
                ' Bank names are looked up from the unspaced IBANs, before the grouping below.
                banca = pr.iban2banca(iban)
                banca_trez = pr.iban2banca(iban_trez)
                ' Inserts a space after every four characters, then trims the trailing one:
                ' "ABCD1234EFGH" → "ABCD 1234 EFGH"; "-" stays "-".
                iban = Regex.Replace(iban, ".{4}", "$0 ").Trim
                iban_trez = Regex.Replace(iban_trez, ".{4}", "$0 ").Trim
            End If

            Dim ztva As String = ""
            ' ROTVA is "RO" for a positive tiptva, otherwise empty.
            If cf.tiptva > 0 Then ztva = "RO"

            Dim caen_des = ""
            If pr.caen_cdb.ContainsKey(cf.caen) Then caen_des = pr.caen_cdb(cf.caen)


            ' Dictionary.Add throws on a duplicate key, so the fixed keys below must stay
            ' distinct.
            cvars.Clear()

            cvars.Add("FIRMA", cf.firma)
            cvars.Add("ROTVA", ztva)
            cvars.Add("CIF", cf._id.ToString)
            cvars.Add("REGCOM", cf.regcom)
            cvars.Add("ADRESA", cf.adresa)
            cvars.Add("CODPOSTAL", cf.cp)
            cvars.Add("JUDET", jud)
            cvars.Add("LOCALITATE", loc)
            cvars.Add("STRADA", str)
            cvars.Add("NUMAR", nr)
            cvars.Add("BLOC", bl)
            cvars.Add("SCARA", sc)
            cvars.Add("ETAJ", et)
            cvars.Add("APARTAMENT", ap)
            cvars.Add("TELEFON", tel)
            cvars.Add("EMAIL", email)
            cvars.Add("IBAN", iban)
            cvars.Add("BANCA", banca)
            ' The date placeholders use the day the object is built, not the scheduled send time
            ' in hdata.
            cvars.Add("DATA", Date.Today.ToString("dd.MM.yyyy"))
            cvars.Add("AAAA", Date.Today.ToString("yyyy"))
            cvars.Add("LL", Date.Today.ToString("MM"))
            cvars.Add("ZZ", Date.Today.ToString("dd"))
            cvars.Add("IBANTREZ", iban_trez)
            cvars.Add("BANCATREZ", banca_trez)
            cvars.Add("NUME", nume)
            cvars.Add("PRENUME", prenume)
            cvars.Add("INITIALA", init)
            cvars.Add("REPREZENTANT", cf.rep)
            cvars.Add("FUNCTIE", cf.repfun)
            cvars.Add("GRUPA", cf.grupa)
            cvars.Add("RESPONSABIL", cf.res)
            cvars.Add("CERTIFICAT", cf.cert)
            cvars.Add("CAEN", cap)
            cvars.Add("CAENDES", caen_des)

            ' The client's own vars overwrite built-in values with the same name.
            For Each kvp As KeyValuePair(Of String, String) In cf.vars
                If cvars.ContainsKey(kvp.Key) Then
                    cvars(kvp.Key) = kvp.Value
                Else
                    cvars.Add(kvp.Key, kvp.Value)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Same overwrite-or-add merge as the constructor, so the values passed last win.
        ''' </summary>
        Public Sub addvars(vars As Dictionary(Of String, String))
            For Each kvp As KeyValuePair(Of String, String) In vars
                If cvars.ContainsKey(kvp.Key) Then
                    cvars(kvp.Key) = kvp.Value
                Else
                    cvars.Add(kvp.Key, kvp.Value)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Replaces each {KEY} literally and case-sensitively; unknown placeholders are left in the
        ''' text. If the text contains anything that looks like an opening tag, values are
        ''' HTML-encoded, except DESCRIERE, which is inserted as markup.
        ''' </summary>
        Public Function replace(text As String, Optional as_html As Boolean = True) As String
            Dim is_html As Boolean = New Regex("<[a-z]+[^<]*?>", RegexOptions.IgnoreCase).IsMatch(text)
            For Each kvp As KeyValuePair(Of String, String) In cvars
                Dim vval As String = kvp.Value
                ' For plain-text output, DESTXT stands in for DESCRIERE when the map has it.
                If Not as_html AndAlso kvp.Key = "DESCRIERE" AndAlso cvars.ContainsKey("DESTXT") Then vval = cvars("DESTXT")
                If is_html AndAlso kvp.Key <> "DESCRIERE" Then vval = Web.HttpUtility.HtmlEncode(vval)
                text = text.Replace("{" + kvp.Key + "}", vval)
            Next
            If Not as_html Then
                ' Plain-text output turns every tag into a space, e.g. "a<br>b" → "a b".
                text = Regex.Replace(text, "<[\/a-z]+[^<]*?>", " ", RegexOptions.IgnoreCase)
                ' Repeats until no double space remains, since one pass turns "   " into "  ".
                While text.Contains("  ") : text = text.Replace("  ", " ") : End While
            End If
            Return text
        End Function
    End Class

    ''' <summary>
    ''' Filled by the caller before showing the form; when it is empty the form only edits templates
    ''' and hides sending.
    ''' </summary>
    Public drs As New List(Of oDr)
    ''' <summary>
    ''' Stays Cancel until a send goes through, and is copied to DialogResult in Dialog22_Closing.
    ''' </summary>
    Public dr As DialogResult
    ''' <summary>
    ''' Template category: it selects the placeholder list, the templates offered and which field
    ''' gets stamped after sending.
    ''' </summary>
    Public cat As String = ""
    Public subject As String = ""
    Public message As String = ""
    Private htm As proces.oHtm
    Private idmodel As String = ""
    ''' <summary>
    ''' Placeholder names accepted by tk and offered in the editor and the mnvars menu.
    ''' </summary>
    Private av As New List(Of String)
    Private is_sms As Boolean = False
    Private tm As Timer
    Private tt As Timer
    ''' <summary>
    ''' Countdown in seconds before the form closes itself after queueing.
    ''' </summary>
    Private ct As Integer = 3
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dr = DialogResult.Cancel
        hsender.Enabled = False
        hreceiver.Enabled = False
        hmdlsav.Visible = False
        hconv.Visible = False
        hconv.Checked = False
        btntrimite.Visible = (drs.Count > 0)
        cudata.Visible = (drs.Count > 0)
        cudata.Enabled = True
        hmodel.Enabled = False
        remodel.Visible = False
        ' Scheduling is allowed from one minute ahead up to one year ahead and starts at the
        ' earliest moment.
        hdata.MinDate = Date.Now.AddMinutes(1)
        hdata.MaxDate = Date.Now.AddYears(1)
        hdata.Value = hdata.MinDate
        hdata.Enabled = True

        av.Clear()
        is_sms = cat.StartsWith("SMS")
        wmsg.Visible = Not is_sms
        Label4.Visible = Not is_sms
        ' SMS has no HTML editor, so the form shrinks.
        Me.Height = If(is_sms, 210, 620)

        av.AddRange(htmvars(cat))

        Dim chtms As New Dictionary(Of String, String)

        ' With recipients: collect their custom var names, count attachments and offer the
        ' templates of this category. chtms starts with an empty key so "no template" can be
        ' chosen.
        If drs.Count > 0 Then
            Dim ats As Integer = 0
            For Each dri As oDr In drs
                For Each kvp As KeyValuePair(Of String, String) In dri.cf.vars
                    If Not av.Contains(kvp.Key) Then av.Add(kvp.Key)
                Next
                ats += dri.ats.Count
            Next

            If chtms.Count = 0 Then chtms.Add("", "")
            Dim mhtm As String = ""
            ' Only templates of the same cat are listed; if several are flagged imp, the last one
            ' met is preselected.
            For Each kvp As KeyValuePair(Of String, proces.oHtm) In Form1.pr.mySet.htmsg
                If cat = kvp.Value.cat Then
                    chtms.Add(kvp.Key, kvp.Value.nume)
                    If kvp.Value.imp Then mhtm = kvp.Key
                End If
            Next
            hmodel.DataSource = New BindingSource(chtms, Nothing)
            hmodel.DisplayMember = "Value"
            hmodel.ValueMember = "Key"
            hmodel.Enabled = True
            remodel.Visible = True
            If mhtm <> "" Then
                hmodel.SelectedValue = mhtm
            Else
                hmodel.SelectedIndex = 0
            End If

            ' E.g. two recipients with one attachment in total gives "2 mesaje, 1 atașament".
            stot.Text = drs.Count.ToString + " mesaj" + If(drs.Count = 1, "", "e") + ", " + ats.ToString + " atașament" + If(ats = 1, "", "e")
        Else
            ' Without recipients, every client in "cf" is read just to gather custom var names,
            ' and chmodel loads the editor.
            For Each dri As proces.oCf In Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Empty).ToList()
                For Each kvp As KeyValuePair(Of String, String) In dri.vars
                    If Not av.Contains(kvp.Key) Then av.Add(kvp.Key)
                Next
            Next
            stot.Text = ""
            chmodel()
        End If
        asender.Text = ""

        hsender.Items.Clear()
        hsender.Items.Add("")
        For Each uuu As KeyValuePair(Of String, proces.oUser) In Form1.pr.mySet.users
            ' Every user qualifies when pasvcui is off or modpasiv is below 2; otherwise only the
            ' logged-in user does. A user is listed only if it has an SMS gateway for SMS or an
            ' email address for email.
            If (Form1.pr.mySet.pasvcui AndAlso uuu.Key = Form1.pr.myUsername) Or Not Form1.pr.mySet.pasvcui Or Form1.pr.modpasiv < 2 Then
                If is_sms AndAlso uuu.Value.smsgw <> "" Then
                    hsender.Items.Add(uuu.Key)
                ElseIf Not is_sms AndAlso uuu.Value.email <> "" Then
                    hsender.Items.Add(uuu.Key)
                End If
            End If
        Next
        ' Index 0 is the blank entry, which hsender_SelectedIndexChanged shows as "Primul
        ' disponibil".
        hsender.SelectedIndex = 0
        ' With only the blank entry, the tag is set, and btntrimite_Click refuses to send while
        ' whsender.Tag is non-empty.
        If hsender.Items.Count = 1 Then
            whsender.Image = My.Resources.er
            whsender.Tag = "Niciun expeditor disponibil. Adăugați un cont în Accesorii > Setări aplicație > Utilizatori"
        End If

        areceiver.Text = ""
        ' A single recipient presets the sender to the client's res and lets the user edit the
        ' destination. hconv is checked, so tk expands the placeholders live; with several
        ' recipients, each oDr.dest is used.
        If drs.Count = 1 Then
            hsender.Text = drs(0).cf.res
            hreceiver.Enabled = True
            hconv.Visible = True
            hconv.Checked = True
            hreceiver.Text = drs(0).dest
            areceiver.Text = drs(0).cf.firma
        ElseIf drs.Count > 1 Then
            hreceiver.Text = "<destinatari multipli>"
        End If

        mnvars.Items.Clear()

        ' Menu items are named var_X and show {X}; hsvar_Click inserts that text.
        For Each vr As String In av
            Dim mi As New ToolStripMenuItem("{" + vr + "}", Nothing, AddressOf hsvar_Click, "var_" + vr)
            mnvars.Items.Add(mi)
        Next

        ' tm drives tk every second until the form closes.
        tm = New Timer
        AddHandler tm.Tick, AddressOf tk
        tm.Interval = 1000
        tm.Enabled = True
    End Sub

    ''' <summary>
    ''' The placeholders a template of category cat may use: the category's own, then those every
    ''' client gives. Dialog5's template editor offers the same list.
    ''' </summary>
    Friend Shared Function htmvars(cat As String) As List(Of String)
        ' Known category names first add their specific placeholders; any other cat gets only the
        ' common list.
        Dim av As New List(Of String)
        Select Case cat
            Case "Email declarații"
                av.AddRange({"TIP", "LUNA", "DESCRIERE"})
            Case "Email plăți", "Email somații", "SMS plăți"
                av.AddRange({"LUNA", "SCADENTA", "SUM", "DESCRIERE", "TVA"})
            Case "Email facturi"
                av.AddRange({"FURNIZOR", "CUMPARATOR", "TIP", "SUM"})
            Case "Email facturi sumar", "Email facturi erori"
                av.AddRange({"DESCRIERE"})
            Case "Email transporturi"
                av.AddRange({"PARTENER", "TRANSPORTATOR"})
            Case "Email spv"
                av.AddRange({"DESCRIERE", "TIP"})
            Case "Email notificări"
                av.AddRange({"SUM"})
            Case "Email solicitări"
                av.AddRange({"ACTIVITATE", "SOLICITARE", "RASPUNS", "SUM"})
            Case "Email reamintiri"
                av.AddRange({"ACTIVITATE", "SOLICITARE", "SUM"})
        End Select
        av.AddRange({"FIRMA", "ROTVA", "CIF", "REGCOM", "ADRESA", "CODPOSTAL", "JUDET", "LOCALITATE", _
                     "STRADA", "NUMAR", "BLOC", "SCARA", "ETAJ", "APARTAMENT", "TELEFON", "EMAIL", "IBAN", "BANCA", _
                     "DATA", "AAAA", "LL", "ZZ", "IBANTREZ", "BANCATREZ", "NUME", "PRENUME", "INITIALA", _
                     "REPREZENTANT", "FUNCTIE", "GRUPA", "RESPONSABIL", "CERTIFICAT", "CAEN", "CAENDES"})
        Return av
    End Function
    ''' <summary>
    ''' Runs every second and after the editor page loads. The first time, the editor element is
    ''' missing, so the page's init script gets the message and the comma-joined placeholder list.
    ''' Later runs read the content back and check each {name} of 1 to 100 characters against av.
    ''' </summary>
    Public Sub tk()
        Dim bad_var As New List(Of String)
        Dim bad As System.Text.RegularExpressions.Match
        Dim rgx As New Regex("{([^}]{1,100})}", RegexOptions.IgnoreCase)
        Dim has_var As Boolean = False
        If wmsg.ReadyState = WebBrowserReadyState.Complete Then
            If IsNothing(wmsg.Document.GetElementById("suneditor_edt")) Then
                wmsg.Document.InvokeScript("init", {message + " ", String.Join(",", av.ToArray)})
            Else
                getmsg()
                bad = rgx.Match(message)
                While bad.Success
                    Dim svar = bad.Groups(1).Captures(0).Value
                    If Not av.Contains(svar) Then
                        If Not bad_var.Contains(svar) Then bad_var.Add(svar)
                    Else
                        has_var = True
                    End If
                    bad = bad.NextMatch()
                End While

                wmessage.Tag = ""
                If bad_var.Count > 0 Then
                    wmessage.Image = My.Resources.at
                    wmessage.Tag = "Variabile necunoscute:" + Environment.NewLine + String.Join(Environment.NewLine, bad_var.ToArray)
                ElseIf message = "" Then
                    wmessage.Image = My.Resources.er
                    wmessage.Tag = "Necompletat"
                Else
                    wmessage.Image = My.Resources.ok
                    ' With one recipient and hconv checked, known placeholders are expanded and
                    ' pushed back into the editor. After that, no known names remain, so later
                    ' ticks do nothing unless new ones are typed.
                    If drs.Count = 1 AndAlso has_var AndAlso hconv.Checked Then
                        Dim vv As New vars2vals(Form1.pr, drs(0).cf)
                        vv.addvars(drs(0).vars)
                        vv.replace(message, False)
                        message = vv.replace(message)
                        wmsg.Document.InvokeScript("ph", {message + " "})
                    End If
                End If
            End If
        End If
        ' The same check for the subject, which is always expanded as plain text.
        bad_var.Clear()
        subject = hsubject.Text
        has_var = False
        bad = rgx.Match(subject)
        While bad.Success
            Dim svar = bad.Groups(1).Captures(0).Value
            If Not av.Contains(svar) Then
                If Not bad_var.Contains(svar) Then bad_var.Add(svar)
            Else
                has_var = True
            End If
            bad = bad.NextMatch()
        End While
        wsubject.Tag = ""
        If bad_var.Count > 0 Then
            wsubject.Image = My.Resources.at
            wsubject.Tag = "Variabile necunoscute:" + Environment.NewLine + String.Join(Environment.NewLine, bad_var.ToArray)
        ElseIf subject = "" Then
            wsubject.Image = My.Resources.er
            wsubject.Tag = "Necompletat"
        Else
            wsubject.Image = My.Resources.ok
            If drs.Count = 1 AndAlso has_var AndAlso hconv.Checked Then
                Dim vvv As New vars2vals(Form1.pr, drs(0).cf)
                vvv.addvars(drs(0).vars)
                vvv.replace(subject, False)
                subject = vvv.replace(subject, False)
                hsubject.Text = subject
            End If
        End If

        ' Only checked when the destination is editable, i.e. with a single recipient. Empty
        ' pieces between commas are dropped.
        If hreceiver.Enabled Then
            Dim adr_ok As Boolean = True
            Dim hrcvr = hreceiver.Text

            Dim err As String = ""
            If hrcvr = "" Then
                whreceiver.Image = My.Resources.er
                whreceiver.Tag = "Necompletat"
            Else

                If is_sms Then
                    ' Each number must be 07 followed by eight digits, e.g. "0712345678".
                    Dim rgx_tel As New Regex("^07\d{8}$")
                    For Each rcv As String In hrcvr.Split({","}, StringSplitOptions.RemoveEmptyEntries)
                        adr_ok = adr_ok And rgx_tel.IsMatch(rcv)
                    Next
                    err = "Trebuie să fie numere de telefon mobil (07xxxxxxxx) separate prin virgulă"
                Else
                    Dim rgx_mail As New Regex("^([^\s\@]+)\@([a-z\d\-\.]+)\.([a-z\d\-]+)$")
                    For Each rcv As String In hrcvr.Split({","}, StringSplitOptions.RemoveEmptyEntries)
                        adr_ok = adr_ok And rgx_mail.IsMatch(rcv)
                    Next
                    err = "Trebuie să fie adrese de email separate prin virgulă"
                End If

                If Not adr_ok Then
                    whreceiver.Image = My.Resources.at
                    whreceiver.Tag = err
                Else
                    whreceiver.Image = My.Resources.ok
                    whreceiver.Tag = ""
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the key of the selected template. hmdlsav is shown only for a real template and when
    ''' pasvcui is off or modpasiv is not positive. Choosing the blank entry keeps the current
    ''' subject and message.
    ''' </summary>
    Private Sub chmodel()
        idmodel = ""
        If Not IsNothing(hmodel.SelectedItem) Then
            idmodel = hmodel.SelectedItem.Key
        End If
        hmdlsav.Visible = (idmodel <> "") AndAlso (Not Form1.pr.mySet.pasvcui OrElse Not (Form1.pr.modpasiv > 0))
        If idmodel <> "" Then
            htm = Form1.pr.mySet.htmsg(idmodel)
            subject = htm.subject
            message = htm.message
            hsender.Enabled = True
            btntrimite.Enabled = True
            cudata.Enabled = True
            hdata.Enabled = True
        End If
        hsubject.Text = subject
        If Not is_sms Then
            ' The first call loads the editor page from AppPath, and tk then initializes it; later
            ' calls push the new content through the page's ph script.
            If IsNothing(wmsg.Url) Then
                wmsg.Navigate("file:///" + Form1.pr.AppPath.Replace("\", "/") + "sunedit.htm")
            Else
                wmsg.Document.InvokeScript("ph", {message + " "})
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the subject box and the editor's HTML into the fields; if the script call fails, the
    ''' previous message is kept.
    ''' </summary>
    Private Sub getmsg()
        subject = hsubject.Text
        If Not is_sms Then
            Try
                message = wmsg.Document.InvokeScript("gh").ToString.Trim()
            Catch ex As Exception : End Try
        End If
        ' A message with only tags and whitespace counts as empty, e.g. "<p><br></p>" → "".
        If Regex.Replace(message, "<.*?>", String.Empty).Trim = "" Then message = ""
    End Sub
    Private Sub hmodel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles hmodel.SelectedIndexChanged, remodel.Click
        chmodel()
    End Sub
    ''' <summary>
    ''' A final read keeps subject and message current for the caller, and stopping both timers
    ''' prevents ticks after closing.
    ''' </summary>
    Private Sub Dialog22_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        getmsg()
        If Not IsNothing(tm) Then tm.Enabled = False
        If Not IsNothing(tt) Then tt.Enabled = False
        Me.DialogResult = dr
    End Sub
    Private Sub wmsg_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles wmsg.DocumentCompleted
        tk()
    End Sub
    ''' <summary>
    ''' Replaces any selection in the subject with the placeholder and puts the caret right after
    ''' it.
    ''' </summary>
    Private Sub hsvar_Click(sender As Object, e As EventArgs)
        Dim vert As String = sender.Text
        Dim at As Integer = hsubject.SelectionStart()
        If hsubject.SelectionLength > 0 Then hsubject.Text = hsubject.Text.Remove(at, hsubject.SelectionLength)
        hsubject.Text = hsubject.Text.Insert(at, vert)
        hsubject.SelectionStart = at + vert.Length
    End Sub
    Private Sub cudata_CheckedChanged(sender As Object, e As EventArgs) Handles cudata.CheckedChanged
        hdata.Visible = cudata.Checked
    End Sub
    Private Sub hsender_SelectedIndexChanged(sender As Object, e As EventArgs) Handles hsender.SelectedIndexChanged
        ' The blank entry means no fixed sender; otherwise the user's gateway or address is shown.
        If hsender.Text = "" Then
            asender.Text = "Primul disponibil"
        Else
            If is_sms Then
                asender.Text = Form1.pr.mySet.users(hsender.Text).smsgw
            Else
                asender.Text = Form1.pr.mySet.users(hsender.Text).email
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the edited text into the shared template object, then replaces the whole settings
    ''' document with _id 0 in "sy".
    ''' </summary>
    Private Sub hmdlsav_Click(sender As Object, e As EventArgs) Handles hmdlsav.Click
        getmsg()
        Dim nhtm As proces.oHtm = Form1.pr.mySet.htmsg(idmodel)
        nhtm.subject = subject
        nhtm.message = message
        Form1.pr.db.GetCollection(Of proces.oSy)("sy").ReplaceOne(Builders(Of proces.oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)
    End Sub

    Private Sub hconv_CheckedChanged(sender As Object, e As EventArgs) Handles hconv.CheckedChanged
        ' While expansion is on, the editor may hold one client's values instead of placeholders,
        ' so saving as a template is disabled.
        hmdlsav.Enabled = Not hconv.Checked
    End Sub

    Private Sub warn_MouseHover(sender As Object, e As EventArgs) Handles wmessage.MouseHover, wsubject.MouseHover, whreceiver.MouseHover, whsender.MouseHover, remodel.MouseHover
        Dim tip = sender.Tag

        If tip <> "" Then
            ToolTip1.AutoPopDelay = 15000
            ToolTip1.SetToolTip(sender, tip)
        Else
            ToolTip1.SetToolTip(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Validation reuses the tags that Form1_Load and tk put on the warning icons.
    ''' </summary>
    Private Sub btntrimite_Click(sender As Object, e As EventArgs) Handles btntrimite.Click
        Dim err As String = ""

        getmsg()
        If whsender.Tag <> "" Then err = err + Environment.NewLine + "Expeditor indisponibil"
        If whreceiver.Tag <> "" Then err = err + Environment.NewLine + "Destinatar completat greșit"
        If subject = "" Then err = err + Environment.NewLine + "Subiect nespecificat"
        ' SMS needs no message body: the subject text becomes the SMS text below.
        If message = "" And Not is_sms Then err = err + Environment.NewLine + "Mesaj nespecificat"
        If err <> "" Then
            Form1.pr.probleme("Completați corect formularul!" + err)
            Exit Sub
        End If
        btntrimite.Enabled = False
        cudata.Enabled = False
        hdata.Enabled = False

        Dim ets As New List(Of proces.oEt)
        ' For email, tip holds the expanded subject as plain text and mesaj holds the expanded
        ' HTML. If the destination is editable, its text overrides dest.
        For Each rr As oDr In drs
            rr._id = ObjectId.GenerateNewId
            Dim vv As New vars2vals(Form1.pr, rr.cf)
            vv.addvars(rr.vars)
            Dim ett As New proces.oEt With {._id = rr._id, .expe = hsender.Text, .dest = rr.dest, .firma = rr.cf.firma, .cui = rr.cf._id, .usn = Form1.pr.myUsername}
            With ett
                If cudata.Checked Then .time_start = hdata.Value
                If is_sms Then
                    .tip = "SMS"
                    .mesaj = vv.replace(subject, False)
                Else
                    .tip = vv.replace(subject, False)
                    .mesaj = vv.replace(message)
                End If
                If hreceiver.Enabled Then .dest = hreceiver.Text
            End With
            For Each att As proces.oAtt In rr.ats
                ett.attas.Add(att)
                ' An attachment with sign(0) > -1 puts the message into the state "Așteaptă
                ' semnarea" with stare_tip 1.
                If att.sign(0) > -1 Then ett.stare_text = "Așteaptă semnarea" : ett.stare_tip = 1
            Next
            ets.Add(ett)
        Next

        ' A known sender without smtp sends through the local mail client, one popup per message,
        ' and nothing is written to "et". Otherwise all messages are queued in the database.
        If hsender.Enabled AndAlso Form1.pr.mySet.users.ContainsKey(hsender.Text) AndAlso Form1.pr.mySet.users(hsender.Text).smtp = "" Then
            Dim bucket = New GridFSBucket(Form1.pr.db)
            Dim tdir As String = Form1.pr.AppData + "temp\em\"
            If Not IO.Directory.Exists(tdir) Then IO.Directory.CreateDirectory(tdir)
            For Each ett As proces.oEt In ets
                Dim em As New MAPI()
                em.AddRecipientTo(ett.dest)
                If Form1.pr.mySet.users(hsender.Text).adrsbcc = "" Then
                Else
                    em.AddRecipientBCC(Form1.pr.mySet.users(hsender.Text).adrsbcc)
                End If
                For Each ataf As proces.oAtt In ett.attas
                    ' Attachments go into a shared temp folder by file name, overwriting earlier
                    ' files with the same name.
                    Using sm As IO.FileStream = New IO.FileStream(tdir + ataf.file, IO.FileMode.Create, IO.FileAccess.Write)
                        bucket.DownloadToStream(ataf._id, sm)
                        sm.Close()
                    End Using
                    em.AddAttachment(tdir + ataf.file)
                Next
                ' A True result shows GetLastError and stops: later messages are skipped and dr
                ' stays Cancel.
                If em.SendMailPopup(ett.tip, Form1.pr.str_dia(ett.mesaj)) Then
                    Form1.pr.probleme(em.GetLastError)
                    Exit Sub
                End If
            Next

        Else
            ' Messages are inserted before the linked documents are stamped with their ids.
            Form1.pr.db.GetCollection(Of proces.oEt)("et").InsertMany(ets)

            Dim cde = Form1.pr.db.GetCollection(Of proces.oDe)("de")
            Dim caf = Form1.pr.db.GetCollection(Of proces.oFa)("fa")
            Dim ctr = Form1.pr.db.GetCollection(Of proces.oTr)("tr")
            Dim csp = Form1.pr.db.GetCollection(Of proces.oSp)("sp")
            For Each rr As oDr In drs
                ' Payment categories stamp both "de" and "sp" with the same ids list; categories
                ' not listed here stamp nothing.
                Select Case cat
                    Case "Email declarații"
                        cde.UpdateMany(Builders(Of proces.oDe).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oDe).Update.Set(Of ObjectId)("email_de_id", rr._id))
                    Case "Email plăți"
                        cde.UpdateMany(Builders(Of proces.oDe).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oDe).Update.Set(Of ObjectId)("email_pl_id", rr._id))
                        csp.UpdateMany(Builders(Of proces.oSp).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oSp).Update.Set(Of ObjectId)("email_pl_id", rr._id))
                    Case "Email facturi"
                        caf.UpdateMany(Builders(Of proces.oFa).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oFa).Update.Set(Of ObjectId)("email_fa_id", rr._id))
                    Case "Email transporturi"
                        ctr.UpdateMany(Builders(Of proces.oTr).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oTr).Update.Set(Of ObjectId)("email_tr_id", rr._id))
                    Case "Email spv"
                        csp.UpdateMany(Builders(Of proces.oSp).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oSp).Update.Set(Of ObjectId)("email_sp_id", rr._id))
                    Case "SMS plăți"
                        cde.UpdateMany(Builders(Of proces.oDe).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oDe).Update.Set(Of ObjectId)("sms_pl_id", rr._id))
                        csp.UpdateMany(Builders(Of proces.oSp).Filter.In(Of ObjectId)("_id", rr.ids), Builders(Of proces.oSp).Update.Set(Of ObjectId)("sms_pl_id", rr._id))
                End Select
            Next

            ' With ct at 3, the next ticks show 2, 1 and 0, and the fourth closes the form.
            btntrimite.Text = "Trimis"
            tt = New Timer
            AddHandler tt.Tick, AddressOf tick
            tt.Enabled = True
            tt.Interval = 1000
        End If

        dr = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Counts ct down once per tick of tt, then closes, which triggers Dialog22_Closing.
    ''' </summary>
    Public Sub tick()
        If ct > 0 Then
            ct -= 1
            btntrimite.Text = "Trimis (" + ct.ToString + ")"
        Else
            Me.Close()
        End If
    End Sub
End Class
