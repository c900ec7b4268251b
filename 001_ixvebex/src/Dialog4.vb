' Runs a dialog for picking a holder stored in Form1.pr.mySet.titulari, attaching a signed PDF
' confirmation to that holder, checking company, representative and identity-document fields, and
' then either starting Form1.pr.f150_go or generating an authorization PDF with iTextSharp. Load
' calls init, which fills the holder combo and selects the first entry. That selection downloads
' the holder's PDF from GridFS and passes it to f150_docverif, which reads the XFA data and
' signature expiry and unlocks the form. Field events go through fld_TextChanged, which normalizes
' each field, validates it and shows or hides its warning icon. The buttons run every validator
' again, then save all of mySet back to the "sy" document with _id 0.
Imports IO = System.IO
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Xml
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson
Imports System.ComponentModel

Public Class Dialog4
    ''' <summary>
    ''' Starts by disabling the form, setting the labels to "?" and leaving only setdoc enabled, so
    ''' every False return leaves the form locked. Returns True only when the PDF has an XFA form
    ''' containing all five required tags. Any exception, such as an unreadable PDF, also returns
    ''' False.
    ''' </summary>
    Private Function f150_docverif(mf As MemoryStream)
        Me.GroupBox2.Enabled = False
        Me.GroupBox3.Enabled = False
        Me.GroupBox4.Enabled = False
        Me.Panel1.Enabled = False
        Me.confbutton.Enabled = False
        Me.setdoc.Enabled = True
        Me.delconf.Enabled = False
        Me.conf_nume.Text = "?"
        Me.conf_data.Text = "?"
        Me.conf_notafter.Text = "?"
        Me.vconf_notafter.Visible = False
        Me.confexp.Visible = False
        ' An empty stream means there is no stored file or the download failed. It is rejected
        ' before PdfReader is built.
        If mf.Length = 0 Then
            Return False
        End If
        Try
            Dim nodeList As XmlNodeList
            Dim nume As String = ""
            Dim data As String = ""
            Dim nrcert As String = ""
            Dim cnp As String = ""
            Dim notafter As Date = Nothing
            ' ToArray copies the whole buffer whatever the stream's Position is, so callers don't
            ' need to rewind before this call.
            Dim reader As New PdfReader(mf.ToArray())
            Dim pdfAcroFields As AcroFields = reader.AcroFields
            Dim SignatureNames As List(Of String) = pdfAcroFields.GetSignatureNames()
            Dim lastcert As Date = Nothing
            ' Expiry is only worked out for exactly two signatures. With any other count, notafter
            ' keeps Date's default value, which is earlier than Date.Now, so the expired markers
            ' are shown.
            If SignatureNames.Count = 2 Then
                ' Element 0 of each chain is the signing certificate. The earlier of the two
                ' NotAfter values is kept, so if the second one expires a month sooner, its date
                ' is the one shown and tested.
                notafter = pdfAcroFields.VerifySignature(SignatureNames(0)).SignCertificateChain(0).NotAfter
                lastcert = pdfAcroFields.VerifySignature(SignatureNames(1)).SignCertificateChain(0).NotAfter
                If lastcert < notafter Then notafter = lastcert
            End If
            ' DomDocument is read before the reader is closed. If the PDF has no XFA form it is
            ' Nothing, and the function falls through to Return False.
            Dim doc As XmlDocument = pdfAcroFields.Xfa.DomDocument
            reader.Close()
            If Not IsNothing(doc) Then

                ' Each of the five tags is required and only the first match is used. A single
                ' missing tag returns False while the form is still locked from the reset above.
                nodeList = doc.GetElementsByTagName("PRENUME2")
                If nodeList.Count > 0 Then
                    nume = nodeList(0).InnerText
                Else
                    Return False
                End If

                nodeList = doc.GetElementsByTagName("NUME2")
                If nodeList.Count > 0 Then
                    nume = nume & " " & nodeList(0).InnerText
                Else
                    Return False
                End If

                nodeList = doc.GetElementsByTagName("CNP2")
                If nodeList.Count > 0 Then
                    cnp = cnp & nodeList(0).InnerText
                Else
                    Return False
                End If

                nodeList = doc.GetElementsByTagName("DATA_CONFIRMARE")
                If nodeList.Count > 0 Then
                    ' Slash and dash separators both become dots, so "dd/MM/yyyy" and "dd-MM-yyyy"
                    ' each display as "dd.MM.yyyy".
                    data = nodeList(0).InnerText.Replace("/", ".").Replace("-", ".")
                Else
                    Return False
                End If

                nodeList = doc.GetElementsByTagName("NR_CERTIF")
                If nodeList.Count > 0 Then
                    nrcert = nodeList(0).InnerText.Replace(" ", "").ToUpper
                Else
                    Return False
                End If

                ' The holder's name also fills fimputernicit and the CNP fills fcnp.
                ' bimputernicire_Click later reads both, and the first digit of fcnp picks the
                ' gendered wording in the letter.
                Me.conf_nume.Text = nume
                Me.fimputernicit.Text = nume
                Me.fcnp.Text = cnp
                Me.conf_data.Text = data
                Me.conf_notafter.Text = notafter.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")

                ' An expired certificate only shows the markers; the function still returns True
                ' and unlocks the form.
                If notafter < Date.Now Then
                    Me.vconf_notafter.Visible = True
                    Me.confexp.Visible = True
                End If

                Me.GroupBox2.Enabled = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox4.Enabled = True
                Me.Panel1.Enabled = True
                Me.confbutton.Enabled = True
                Me.delconf.Enabled = True
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Holds the last fcif value that fld_LostFocus processed, so leaving the field without
    ''' changing it does not clear fields or start a new lookup.
    ''' </summary>
    Private oldcif = ""

    Private Sub Dialog4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        init()
    End Sub

    ''' <summary>
    ''' Refills the combo from the dictionary keys and selects index 0. After Items.Clear the index
    ''' is -1, so this change raises conf_nume_SelectedIndexChanged, which loads and verifies the
    ''' first holder. With no holders nothing is selected and the buttons stay disabled.
    ''' </summary>
    Private Sub init()
        Me.confbutton.Enabled = False
        Me.setdoc.Enabled = False
        Me.delconf.Enabled = False
        Me.conf_nume.Items.Clear()
        ' The keys are the holder names. Every other method uses conf_nume.Text as the lookup key
        ' in this same dictionary.
        For Each kvp As KeyValuePair(Of String, proces.oTitular) In Form1.pr.mySet.titulari
            conf_nume.Items.Add(kvp.Key)
        Next
        If Me.conf_nume.Items.Count > 0 Then
            Me.conf_nume.SelectedIndex = 0
        End If

        Me.fjudet.SelectedIndex = 0
        Me.fact.SelectedIndex = 0
        Me.ract.SelectedIndex = 0
        ' Capping the date pickers at today stops identity-document issue dates from being set in
        ' the future.
        Me.rdata.MaxDate = Date.Today
        Me.fdata.MaxDate = Date.Today
        Me.regdata.Value = Date.Today
    End Sub

    ''' <summary>
    ''' Reads the chosen file into memory and checks it with f150_docverif. Only a valid
    ''' confirmation document replaces the holder's stored PDF.
    ''' </summary>
    Private Sub setdoc_Click(sender As Object, e As EventArgs) Handles setdoc.Click
        Dim ofd As New OpenFileDialog With {
            .CheckFileExists = True,
            .CheckPathExists = True,
            .Filter = "Document confirmare PDF|*.pdf",
            .Title = "Alege documentul de confirmare"
        }
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then

            Dim fn As String = ofd.FileName
            Dim f As New IO.FileStream(fn, IO.FileMode.Open, FileAccess.Read)
            Dim fdata As New IO.MemoryStream
            f.CopyTo(fdata)
            f.Close()

            ' CopyTo left fdata at its end, and UploadFromStream reads from the current position,
            ' so the rewind is what stops an empty file from being uploaded.
            If f150_docverif(fdata) Then
                Dim gf As New GridFSBucket(Form1.pr.db)
                Dim sy As IMongoCollection(Of proces.oSy) = Form1.pr.db.GetCollection(Of proces.oSy)("sy")
                fdata.Position = 0

                With Form1.pr.mySet.titulari(Me.conf_nume.Text)
                    ' The old GridFS file is deleted only when file_PDF differs from
                    ' Form1.pr.Object0, and that happens before the new upload's id is stored.
                    If Not .file_PDF = Form1.pr.Object0 Then
                        gf.Delete(.file_PDF)
                    End If


                    .file_PDF = gf.UploadFromStream(Me.conf_nume.Text & "_conf.pdf", fdata)
                End With
                ' Every change this dialog makes is saved by replacing the whole "sy" document
                ' with _id 0 with mySet.
                sy.ReplaceOne(Builders(Of proces.oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)

            Else
                Form1.pr.probleme("Documentul nu este unul de confirmare!")
                ' f150_docverif has already reset and locked the form, so init reselects the first
                ' holder and reloads that holder's stored document.
                init()
            End If

        End If


    End Sub

    ''' <summary>
    ''' Passing False locks the input groups and shows the loading indicator; passing True does the
    ''' reverse.
    ''' </summary>
    Sub f_ena(e As Boolean)
        Me.GroupBox1.Enabled = e
        Me.GroupBox2.Enabled = e
        Me.GroupBox3.Enabled = e
        Me.Panel1.Enabled = e
        Me.loading.Visible = Not e
    End Sub

    Private Sub f150button_Click(sender As Object, e As EventArgs) Handles f150button.Click
        Dim v As Boolean
        Dim ecf As EventArgs = EventArgs.Empty

        'Validare forms
        v = fld_TextChanged(fcif, ecf) And fld_TextChanged(fnume, ecf) And fld_TextChanged(fjudet, ecf)
        v = v And fld_TextChanged(flocalitate, ecf) And fld_TextChanged(fadresa, ecf)
        v = v And fld_TextChanged(freprezentant, ecf) And fld_TextChanged(ffunctie, ecf)

        If v Then
            ' When fmycf is checked, the company is upserted into "cf" keyed by the numeric CIF. A
            ' CIF text of "12345678" becomes the _id 12345678.
            If fmycf.Checked Then
                Dim f0 As Long = Long.Parse(fcif.Text)
                Dim cf As IMongoCollection(Of proces.oCf) = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
                Dim mcf As proces.oCf = cf.Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", f0)).FirstOrDefault
                If IsNothing(mcf) Then
                    ' If no record exists for this CIF, the record with _id -1 is used as a
                    ' template, or a new object if there is none. The _id is then overwritten with
                    ' f0, so the template stored under -1 is not replaced. usn is set only in this
                    ' new-record case.
                    mcf = cf.Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", -1)).FirstOrDefault()
                    If IsNothing(mcf) Then
                        mcf = New proces.oCf
                    End If
                    mcf.usn = Form1.pr.myUsername
                End If

                With mcf
                    ._id = f0
                    .firma = fnume.Text
                    .adresa = fjudet.Text & ", " & flocalitate.Text & ", " & fadresa.Text
                    .rep = freprezentant.Text
                    .repfun = ffunctie.Text
                End With
                ' IsUpsert inserts the record when no document with this _id exists yet.
                cf.ReplaceOne(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", f0), mcf, New ReplaceOptions With {.IsUpsert = True})
            End If

            ' The input is locked before f150_go receives the selected holder's stored PDF id.
            f_ena(False)
            Form1.pr.f150_go(Form1.pr.mySet.titulari(Me.conf_nume.Text).file_PDF)
        Else
            Form1.pr.probleme("Completați corect și complet formularul!")
        End If

    End Sub

    ''' <summary>
    ''' Handles leaving fcif or fnume. A 13-digit fcif value is treated as a personal code and
    ''' loaded straight from "cf". A shorter valid code locks the company fields and starts a
    ''' background lookup.
    ''' </summary>
    Private Sub fld_LostFocus(sender As Object, e As EventArgs) Handles fcif.LostFocus, fnume.LostFocus
        Select Case sender.Name

            Case "fcif"
                ' Any change to the code clears the representative's data, because that data
                ' belongs to the previous company.
                If oldcif <> sender.Text Then
                    freprezentant.Text = ""
                    ffunctie.Text = ""
                    rdomiciliu.Text = ""
                    ract.SelectedIndex = 0
                    rseria.Text = ""
                    rnr.Text = ""
                    remitent.Text = ""
                    rdata.Value = #2019-1-1#
                    rcnp.Text = ""

                    ' oldcif is updated before validation, so an invalid value is not processed
                    ' again until the text changes.
                    oldcif = sender.Text
                    Dim valid As Boolean = fld_TextChanged(fcif, EventArgs.Empty)
                    If valid Then
                        If sender.Text.Length < 13 Then
                            fnume.Enabled = False
                            fjudet.Enabled = False
                            flocalitate.Enabled = False
                            fadresa.Enabled = False

                            ' apel ws, din bw
                            Dim bw As New BackgroundWorker
                            AddHandler bw.DoWork, AddressOf cuifirma_bw
                            AddHandler bw.RunWorkerCompleted, AddressOf cui2firma_ready
                            ' Element 0 is Form1.pr and element 1 is the code. cuifirma_bw makes a
                            ' late-bound c2fa call on the worker thread. Because the worker is
                            ' started from the UI thread, RunWorkerCompleted runs cui2firma_ready
                            ' back on that thread.
                            bw.RunWorkerAsync(New Object() {Form1.pr, Me.fcif.Text})

                        Else
                            loadbycif()
                        End If

                    End If

                End If

            Case "fnume"
                ' The field is written back only when str_dia returns different text.
                If Not sender.Text = Form1.pr.str_dia(sender.Text) Then
                    sender.Text = Form1.pr.str_dia(sender.Text)
                End If

        End Select

    End Sub

    Private Sub cuifirma_bw(sender As Object, e As DoWorkEventArgs)
        e.Result = e.Argument(0).c2fa(e.Argument(1))
    End Sub

    ''' <summary>
    ''' On error, the message is reported and an empty oCf is used. The address is split on commas
    ''' into county, locality and the rest, and the rest is rejoined so commas inside it are kept:
    ''' "A, B, C, D" becomes "A", "B" and "C, D".
    ''' </summary>
    Private Sub cui2firma_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim cf As New proces.oCf
        If e.Error IsNot Nothing Then Form1.pr.probleme(e.Error.Message) Else cf = e.Result

        Me.fnume.Text = cf.firma
        Dim a As String() = cf.adresa.Split(",")
        If a.Length >= 3 Then
            ' loadbycif runs first, so a stored record's name and representative win, and the
            ' lookup's address then overwrites the stored one. With fewer than three address parts
            ' only fnume from the lookup remains.
            loadbycif()
            Me.fjudet.Text = Trim(a(0))
            Me.flocalitate.Text = Trim(a(1))
            Me.fadresa.Text = Trim(String.Join(",", a, 2, a.Length - 2))
            fld_TextChanged(Me.fjudet, EventArgs.Empty)
            fld_TextChanged(Me.flocalitate, EventArgs.Empty)
            fld_TextChanged(Me.fadresa, EventArgs.Empty)
        End If

        ' The company fields are unlocked again whatever the outcome of the lookup.
        Me.fnume.Enabled = True
        Me.fjudet.Enabled = True
        Me.flocalitate.Enabled = True
        Me.fadresa.Enabled = True
    End Sub

    ''' <summary>
    ''' Looks up fcif in "cf", fills the company and representative fields, and runs each field's
    ''' validator so the warning icons match the loaded values. Addresses are split the same way as
    ''' in cui2firma_ready.
    ''' </summary>
    Private Sub loadbycif()
        Dim f0 As Long = Me.fcif.Text
        Dim cf As proces.oCf = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", f0)).FirstOrDefault
        If Not IsNothing(cf) Then
            With cf
                Me.fnume.Text = .firma
                Dim a As String() = .adresa.Split(",")
                If a.Length >= 3 Then
                    Me.fjudet.Text = Trim(a(0))
                    Me.flocalitate.Text = Trim(a(1))
                    Me.fadresa.Text = Trim(String.Join(",", a, 2, a.Length - 2))
                    fld_TextChanged(fjudet, EventArgs.Empty)
                    fld_TextChanged(flocalitate, EventArgs.Empty)
                    fld_TextChanged(fadresa, EventArgs.Empty)
                End If
                Me.freprezentant.Text = .rep
                Me.ffunctie.Text = .repfun
                fld_TextChanged(freprezentant, EventArgs.Empty)
                fld_TextChanged(ffunctie, EventArgs.Empty)
            End With
        End If
    End Sub

    Private Function upp(ByVal m As System.Text.RegularExpressions.Match) As String
        Return m.ToString.ToUpper
    End Function

    ''' <summary>
    ''' Used both as the event handler and as a Boolean validator called from the buttons. The
    ''' chosen document type sets the regex quantifiers; the field's name picks the rule; normalized
    ''' text is written back to the control; and the "v" icon for the field is shown when it is
    ''' invalid.
    ''' </summary>
    Private Function fld_TextChanged(sender As Object, e As EventArgs) Handles fcif.TextChanged, fnume.TextChanged, fjudet.SelectedIndexChanged, fadresa.LostFocus, flocalitate.LostFocus, ffunctie.LostFocus, freprezentant.LostFocus, femitent.TextChanged, fnr.TextChanged, fseria.TextChanged, fdomiciliu.LostFocus, rcnp.TextChanged, remitent.TextChanged, rdomiciliu.LostFocus, rnr.TextChanged, rseria.TextChanged
        Dim v As Boolean = True
        Dim n As String = sender.Name
        Dim t As String = sender.Text
        Dim f As String = ""
        Dim dr_sf As String = "2"
        Dim dr_sc As String = "6"

        ' Names starting with "f" use the holder's document type from fact, and all other names
        ' use the representative's type from ract.
        If n.Substring(0, 1) = "f" Then 'fimputernicit
            f = fact.Text
        Else
            f = ract.Text
        End If

        ' dr_sf and dr_sc are inserted into {} quantifiers. For "Carte de identitate" the series
        ' must match ^[A-Z]{2}$ and the number ^\d{6,7}$, meaning six or seven digits. An unknown
        ' type gives "1,", meaning one or more, and rcnp also reads "1," as a sign that the CNP is
        ' optional.
        Select Case f
            Case "Carte de identitate"
                dr_sf = "2"
                dr_sc = "6,7"
            Case "Carte de rezidență permanentă"
                dr_sf = "3"
                dr_sc = "5"
            Case "Permis de ședere temporară"
                dr_sf = "2"
                dr_sc = "7"
            Case "Certificat de înregistrare"
                dr_sf = "3"
                dr_sc = "7"
            Case Else
                dr_sf = "1,"
                dr_sc = "1,"
        End Select

        Select Case n
            Case "fcif"

                ' t still holds the prefixed text, so this pass fails the regex. Assigning the
                ' stripped text raises TextChanged again, and that pass validates the digits:
                ' "RO12345678" becomes "12345678".
                If t.StartsWith("RO") Then
                    sender.Text = t.Replace("RO", "")
                End If

                Dim regex_cif As New System.Text.RegularExpressions.Regex("^\d{2,13}$")
                ' The code must have 2 to 13 digits and also pass Form1.pr.verif_cif.
                v = regex_cif.IsMatch(t) AndAlso Form1.pr.verif_cif(t)

            Case "rcnp"

                Dim regex_rcnp As New System.Text.RegularExpressions.Regex("^\d{13}$")
                ' The representative's CNP is accepted without a check when the document type is
                ' unknown. Otherwise it needs exactly 13 digits and must pass verif_cif.
                v = dr_sc = "1," Or (regex_rcnp.IsMatch(t) AndAlso Form1.pr.verif_cif(t))

            Case "fnume"
                v = t.Length >= 4
            Case "fjudet"
                v = t.Length > 0
            Case "flocalitate"
                ' Locality names are passed through str_dia and proper-cased before matching. When
                ' the county is Bucuresti only "Sector 1" to "Sector 6" is accepted, so "sector 3"
                ' becomes "Sector 3" and passes.
                t = StrConv(Form1.pr.str_dia(t), VbStrConv.ProperCase)
                If Not sender.Text = t Then
                    sender.Text = t
                End If
                Dim regex_localitate As New System.Text.RegularExpressions.Regex("^[\w\-\. ]{2,}$")
                If fjudet.Text = "Bucuresti" Then
                    regex_localitate = New System.Text.RegularExpressions.Regex("^Sector [1-6]{1}$")
                End If
                v = regex_localitate.IsMatch(t)

            Case "fadresa", "fdomiciliu", "rdomiciliu"
                ' After proper-casing, any token where digits and letters touch, such as "12a" or
                ' "b7", is rewritten by Form1.pr.upp. The result needs at least four characters
                ' from the allowed set.
                t = System.Text.RegularExpressions.Regex.Replace(StrConv(Form1.pr.str_dia(t), VbStrConv.ProperCase), "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf Form1.pr.upp)
                If Not sender.Text = t Then
                    sender.Text = t
                End If
                Dim regex_adresa As New System.Text.RegularExpressions.Regex("^[\w\-\,\.\/ ]{4,}$")
                v = regex_adresa.IsMatch(t)
            Case "freprezentant", "ffunctie"
                t = System.Text.RegularExpressions.Regex.Replace(StrConv(t, VbStrConv.ProperCase), "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf Form1.pr.upp)
                If Not sender.Text = t Then
                    sender.Text = t
                End If
                Dim regex_rep As New System.Text.RegularExpressions.Regex("^[\w\- ]{4,}$")
                ' A 13-digit code makes these fields valid regardless of their text, because the
                ' block below fills them in automatically.
                v = regex_rep.IsMatch(t) Or fcif.Text.Length = 13
            Case "fseria", "rseria"
                ' Only uppercase letters match, and nothing uppercases the series, so "ab" fails
                ' where "AB" passes.
                Dim regex_seria As New System.Text.RegularExpressions.Regex("^[A-Z]{" & dr_sf & "}$")
                v = regex_seria.IsMatch(t)
            Case "fnr", "rnr"
                Dim regex_seria As New System.Text.RegularExpressions.Regex("^\d{" & dr_sc & "}$")
                v = regex_seria.IsMatch(t)
            Case "femitent", "remitent"
                Dim regex_eliberat As New System.Text.RegularExpressions.Regex("^[\w\-\. ]{2,}$")
                v = regex_eliberat.IsMatch(t)
        End Select

        ' This runs after any field validates, not only after fcif does. For a 13-digit code the
        ' person represents themself: the representative fields copy the holder's name, address
        ' and code and become read-only.
        If v Then
            If fcif.Text.Length = 13 Then
                freprezentant.ReadOnly = True
                freprezentant.Text = fnume.Text
                ffunctie.ReadOnly = True
                ffunctie.Text = ""
                rdomiciliu.ReadOnly = True
                rdomiciliu.Text = fjudet.Text & ", " & flocalitate.Text & ", " & fadresa.Text
                rcnp.ReadOnly = True
                rcnp.Text = Me.fcif.Text
            Else
                freprezentant.ReadOnly = False
                ffunctie.ReadOnly = False
                rdomiciliu.ReadOnly = False
                rcnp.ReadOnly = False
            End If
        End If


        ' The icon is found by name, "v" plus the field name, searched recursively, and used only
        ' when exactly one control matches. Its Tag holds the hover text, for example "6,7
        ' caractere 0-9" for fnr with an identity card.
        Dim c As Control() = Me.Controls.Find("v" & n, True)

        If c.Length = 1 Then
            With CType(c(0), PictureBox)
                .Visible = Not v
                If n = "fseria" Or n = "rseria" Then
                    .Tag = dr_sf & " caractere A-Z"
                End If
                If n = "fnr" Or n = "rnr" Then
                    .Tag = dr_sc & " caractere 0-9"
                End If
            End With
        End If

        Return v
    End Function

    Private Sub ract_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ract.SelectedIndexChanged
        ' The CNP field is enabled only for the first five document types, indices 0 to 4.
        Me.rcnp.Enabled = sender.SelectedIndex <= 4
    End Sub

    ''' <summary>
    ''' Deletes the holder's GridFS file if one exists, removes the holder from the dictionary,
    ''' saves mySet and rebuilds the combo.
    ''' </summary>
    Private Sub deldoc_Click(sender As Object, e As EventArgs) Handles delconf.Click
        Dim mt As proces.oTitular = Form1.pr.mySet.titulari(Me.conf_nume.Text)
        Dim gf As New GridFSBucket(Form1.pr.db)
        Dim sy As IMongoCollection(Of proces.oSy) = Form1.pr.db.GetCollection(Of proces.oSy)("sy")
        If Not mt.file_PDF = Form1.pr.Object0 Then
            gf.Delete(mt.file_PDF)
        End If
        Form1.pr.mySet.titulari.Remove(Me.conf_nume.Text)
        sy.ReplaceOne(Builders(Of proces.oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)

        init()
        mt = Nothing
    End Sub

    Private Sub confbutton_Click(sender As Object, e As EventArgs) Handles confbutton.Click
        Dim ofd As New SaveFileDialog With {
            .CheckPathExists = True,
            .OverwritePrompt = True,
            .FileName = Me.conf_nume.Text & " confirmare.pdf",
            .Filter = "Fișier PDF|*.pdf",
            .Title = "Salvează documentul ca…"
        }
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim fn As String = ofd.FileName
            ' The file is closed inside the Using block so its contents are written before
            ' Explorer opens with the file selected.
            Using f As New FileStream(fn, FileMode.Create, FileAccess.Write)
                Dim gf As New GridFSBucket(Form1.pr.db)

                gf.DownloadToStream(Form1.pr.mySet.titulari(Me.conf_nume.Text).file_PDF, f)
                f.Close()
                Process.Start("explorer.exe", "/select,""" & fn & """")
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Download errors are ignored. An empty or partial stream then makes f150_docverif return
    ''' False and lock the form. The holder's saved identity-document data still refills the f
    ''' fields afterwards.
    ''' </summary>
    Private Sub conf_nume_SelectedIndexChanged(sender As Object, e As EventArgs) Handles conf_nume.SelectedIndexChanged
        Dim t As proces.oTitular = Form1.pr.mySet.titulari(Me.conf_nume.Text)
        Dim gf As New GridFSBucket(Form1.pr.db)
        Dim mt As New MemoryStream
        If Not t.file_PDF = Form1.pr.Object0 Then
            Try
                gf.DownloadToStream(t.file_PDF, mt)
            Catch ex As Exception
            End Try

        End If
        f150_docverif(mt)


        Me.fdomiciliu.Text = t.domiciliu
        Me.fact.Text = t.act
        Me.fseria.Text = t.seria
        Me.fnr.Text = t.nr
        Me.femitent.Text = t.emitent
        ' A default date means none was saved, and in that case the picker keeps its current
        ' value.
        If t.data <> Nothing Then
            Me.fdata.Value = t.data
        End If

        t = Nothing

        ' This line runs after f150_docverif, so it decides delconf's final state: deleting is
        ' allowed only when the name is not a key in Form1.pr.ces.
        Me.delconf.Enabled = Not Form1.pr.ces.ContainsKey(Me.conf_nume.Text)
    End Sub

    ''' <summary>
    ''' Shows the Tag text of the hovered warning icon as a tooltip that stays up for 15 seconds.
    ''' </summary>
    Private Sub vfcif_MouseHover(sender As Object, e As EventArgs) Handles vfcif.MouseHover, vfnume.MouseHover, vfjudet.MouseHover, vflocalitate.MouseHover, vfadresa.MouseHover, vfreprezentant.MouseHover, vffunctie.MouseHover, vrdomiciliu.MouseHover, vrseria.MouseHover, vrnr.MouseHover, vremitent.MouseHover, vrcnp.MouseHover, vfemitent.MouseHover, vfnr.MouseHover, vfseria.MouseHover, vfdomiciliu.MouseHover, vconf_notafter.MouseHover
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, sender.Tag)
    End Sub


    ''' <summary>
    ''' Runs every validator, saves the holder's document data and persists mySet. It then writes
    ''' the authorization PDF to the temp folder under the AppData path, named after the code, and
    ''' opens it.
    ''' </summary>
    Private Sub bimputernicire_Click(sender As Object, e As EventArgs) Handles bimputernicire.Click
        Dim v As Boolean
        Dim ecf As EventArgs = EventArgs.Empty

        'Validare forms
        v = fld_TextChanged(fcif, ecf) And fld_TextChanged(rcnp, ecf)
        v = v And fld_TextChanged(fnume, ecf) And fld_TextChanged(fjudet, ecf) And fld_TextChanged(flocalitate, ecf) And fld_TextChanged(fadresa, ecf)
        v = v And fld_TextChanged(freprezentant, ecf) And fld_TextChanged(ffunctie, ecf)
        v = v And fld_TextChanged(fdomiciliu, ecf) And fld_TextChanged(rdomiciliu, ecf)
        v = v And fld_TextChanged(fseria, ecf) And fld_TextChanged(rseria, ecf)
        v = v And fld_TextChanged(fnr, ecf) And fld_TextChanged(rnr, ecf)
        v = v And fld_TextChanged(femitent, ecf) And fld_TextChanged(remitent, ecf)

        If v Then
            Dim m As proces.oTitular = Form1.pr.mySet.titulari(Me.conf_nume.Text)
            With m
                .domiciliu = Me.fdomiciliu.Text
                .act = fact.Text
                .seria = Me.fseria.Text
                .nr = Me.fnr.Text
                .emitent = Me.femitent.Text
                .data = Me.fdata.Value
            End With
            Form1.pr.db.GetCollection(Of proces.oSy)("sy").ReplaceOne(Builders(Of proces.oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)

            Dim fn As String = Form1.pr.AppData & "temp\imputernicire_" & fcif.Text & ".pdf"

            Dim doc As New Document(PageSize.A4, 50.0, 50.0, 30.0, 30.0)
            Dim pw As PdfWriter
            Try
                ' If the file can't be created, the error is reported and the method exits before
                ' the document is opened. The holder's data has already been saved by then.
                pw = PdfWriter.GetInstance(doc, New FileStream(fn, FileMode.Create))
            Catch ex As Exception
                Form1.pr.probleme(ex.Message)
                Exit Sub
            End Try
            pw.PdfVersion = PdfWriter.VERSION_1_7
            doc.AddTitle("Imputernicire")
            doc.AddCreator("IxveBex")
            doc.Open()

            ' Registering the Windows font folder lets "Arial" resolve. Identity-H encoding lets
            ' the Romanian diacritics in the text render.
            iTextSharp.text.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            Dim fontT As Font = iTextSharp.text.FontFactory.GetFont("Arial", "Identity-H", 22)
            Dim fontP As Font = iTextSharp.text.FontFactory.GetFont("Arial", "Identity-H", 12)
            Dim t As String
            Dim p As Paragraph
            'antet companie
            t = Me.fnume.Text & Environment.NewLine
            ' The header shows "CNP" for a 13-digit code and "CIF" otherwise. A dotted blank
            ' replaces the registration number when regnr is empty.
            If Me.fcif.Text.Length = 13 Then
                t = t & "CNP"
            Else
                t = t & "CIF"
            End If
            t = t & " " & Me.fcif.Text & Environment.NewLine & "Nr. "
            If Me.regnr.Text <> "" Then
                t = t & Me.regnr.Text & " din " & Me.regdata.Value.ToString("dd.MM.yyyy")
            Else
                t = t & ".............."
            End If

            p = New Paragraph(t, fontP)
            p.SpacingAfter = 25
            doc.Add(p)

            p = New Paragraph("ÎMPUTERNICIRE", fontT)
            p.Alignment = Element.ALIGN_CENTER
            p.SpacingAfter = 25
            doc.Add(p)

            ' rm covers the holder and rf the representative: a first CNP digit of 2, 4, 6 or 8
            ' switches to the feminine forms. An fcnp starting with "2" gives "dna." and
            ' "domiciliată". rc is False for a 13-digit code, which gives first-person wording
            ' without the company clause.
            Dim rm As Boolean = True
            Dim rf As Boolean = True
            Dim rc As Boolean = True
            If Array.IndexOf({"2", "4", "6", "8"}, Me.fcnp.Text.Substring(0, 1)) >= 0 Then
                rm = False
            End If
            If Not Me.rcnp.Text = "" Then
                If Array.IndexOf({"2", "4", "6", "8"}, Me.rcnp.Text.Substring(0, 1)) >= 0 Then
                    rf = False
                End If
            End If
            If Me.fcif.Text.Length = 13 Then
                rc = False
            End If
            t = "Subsemnat"
            If rf Then
                t = t & "ul"
            Else
                t = t & "a"
            End If
            t = t & " " & Me.freprezentant.Text & ", domiciliat"
            If Not rf Then
                t = t & "ă"
            End If

            t = t & " în " & Me.rdomiciliu.Text & ", identificat"
            If Not rf Then
                t = t & "ă"
            End If
            t = t & " cu " & Me.ract.Text & " seria " & Me.rseria.Text & " nr. " & Me.rnr.Text & " emis de " & Me.remitent.Text & " la data de " & Me.rdata.Value.ToString("dd.MM.yyyy")
            If Me.rcnp.Text.Length = 13 Then
                t = t & ", CNP " & Me.rcnp.Text
            End If
            If rc Then
                t = t & ", în calitate de " & Me.ffunctie.Text & ", reprezentat legal al " & fnume.Text & ", cu sediul în " & fjudet.Text & ", " & flocalitate.Text & ", " & fadresa.Text & ", CIF " & fcif.Text
            End If

            t = t & ", în temeiul Art. 18 din Legea nr. 207/2015 privind Codul de procedură fiscală, prin prezenta împuternicesc pe "
            If rm Then
                t = t & "dl."
            Else
                t = t & "dna."
            End If
            t = t & " " & Me.fimputernicit.Text & ", domiciliat"
            If Not rm Then
                t = t & "ă"
            End If
            With m
                t = t & " în " & .domiciliu & ", identificat"
                If Not rm Then
                    t = t & "ă"
                End If
                t = t & " cu " & .act & " seria " & .seria & " nr. " & .nr & " emis de " & .emitent & " la data de " & .data.ToString("dd.MM.yyyy")
            End With

            If Me.fcnp.Text.Length = 13 Then
                t = t & ", CNP " & Me.fcnp.Text
            End If

            t = t & ", să "
            If rc Then
                t = t & "reprezinte societatea"
            Else
                t = t & "mă reprezinte"
            End If
            t = t & " cu depline puteri în relația cu Agenția Națională de Administrare Fiscală - ANAF și să îndeplinească toate formalitățile necesare pentru:" & Environment.NewLine
            ' Each checked box adds its own clause. The cspv clause also adds the validity
            ' sentence. With neither box checked, the paragraph ends at the colon.
            If Me.cdepunere.Checked Then
                t = t & "- semnarea electronică cu certificat digital calificat și depunerea declarațiilor fiscale prin mijloace electronice de transmitere la distanță" & Environment.NewLine
            End If
            If Me.cspv.Checked Then
                t = t & "- înregistrarea în ""Spațiul privat virtual"" - SPV, în conformitate cu Art.12 alin. (9) din Procedură la ORDIN ANAF 1090/2022, unde:" & Environment.NewLine
                t = t & "a) împuternicirea este generală pentru toate operațiunile din SPV;" & Environment.NewLine
                t = t & "b) împuternicirea conține acordul cu privire la accesul împuternicitului la informațiile referitoare la istoricul acțiunilor anterioare din SPV al persoanei reprezentate;" & Environment.NewLine
                t = t & "c) sunt acceptați termenii și condițiile de utilizare a SPV." & Environment.NewLine
                t = t & "Prezenta împuternicire este valabilă începând cu data prezentei și până la revocare."
            End If
            p = New Paragraph(t, fontP)
            p.Alignment = Element.ALIGN_JUSTIFIED
            p.SpacingAfter = 25
            doc.Add(p)

            ' For a company, the signature block shows the function and the representative's name.
            ' For an individual it shows the holder's name.
            If rc Then
                t = Me.ffunctie.Text & "," & Environment.NewLine & Me.freprezentant.Text
            Else
                t = fnume.Text
            End If
            p = New Paragraph(t & "," & Environment.NewLine & Environment.NewLine & Environment.NewLine & "__________", fontP)
            doc.Add(p)

            ' The signature field is added only when a registration number is filled in. It sits
            ' just above the current writing position: 120 points wide from the left margin,
            ' between 10 and 40 points above y.
            If Me.regnr.Text <> "" Then
                Dim yPosition = pw.GetVerticalPosition(True)
                Dim sig1 As PdfFormField = PdfFormField.CreateSignature(pw)
                sig1.SetWidget(New Rectangle(doc.LeftMargin, yPosition + 40, doc.LeftMargin + 120, yPosition + 40 - 30), PdfAnnotation.HighlightOutline)
                sig1.FieldName = "Signature1"
                sig1.Flags = PdfAnnotation.FLAGS_PRINT
                sig1.SetPage()
                pw.AddAnnotation(sig1)
            End If

            ' Closing the document writes the PDF, and only after that is the file opened with the
            ' default handler.
            doc.Close()

            Process.Start(fn)
            m = Nothing
        Else
            Form1.pr.probleme("Completați corect și complet formularul!")
        End If

    End Sub
End Class
