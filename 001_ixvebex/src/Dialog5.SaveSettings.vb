' Saves the settings dialog into the shared mySy object and the MongoDB database, and validates
' input fields as they change. savecf copies control values into mySy and Form1.pr, deletes the
' GridFS files queued in dels, replaces the "sy" settings document and may switch network access
' through addusmongo or remusmongo. fld_TextChanged checks one field, chosen by the sender's name,
' and shows the matching "v"-prefixed PictureBox when the value fails. vfld_MouseHover shows that
' marker's Tag as a tooltip.
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports proces
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Proceeds only when the connection result text begins with "OK". Returns True and sets dr to
    ''' OK when the save completes. Returns False with dr set to Cancel when there is no connection
    ''' or the access change reports an error. Settings are not copied or written while mySy.pasvcui
    ''' is set and modpasiv is nonzero, but set_save_user still runs.
    ''' </summary>
    Private Function savecf()
        If connrez.Text.StartsWith("OK") Then
            Form1.pr.myMongo = connstring.Text
            If Not mySy.pasvcui Or Form1.pr.modpasiv = 0 Then
                load_ie()
                mySy.pasvcui = pasvcui.Checked
                mySy.perddump = perddump.SelectedIndex
                mySy.folddump = folddump.Text
                mySy.daysdump = daysdump.SelectedIndex
                ' daysdump keeps the raw index for the first two entries and a day count for the
                ' others. For example, index 3 stores 30 and index 1 stores 1.
                Select Case daysdump.SelectedIndex
                    Case 2 : mySy.daysdump = 10
                    Case 3 : mySy.daysdump = 30
                    Case 4 : mySy.daysdump = 90
                End Select
                mySy.autoexpf = autoexpf.Checked
                mySy.anyeamef = anyeamef.Checked
                mySy.noeaprob = noeaprob.Checked
                mySy.replamef = replamef.Checked
                mySy.trexart = trexart.Checked
                mySy.sfolder = sfolder.Text
                mySy.tfolder = tfolder.Text
                mySy.iofolder = iofolder.Text
                mySy.verifde = verifde.Checked
                mySy.verif394 = verif394.Checked
                mySy.savedit = savedit.Checked
                mySy.delayuz = delayuz.Checked
                mySy.delderr = delderr.Checked
                mySy.thepr = thepr.Checked
                mySy.theprmm = theprmm.Value
                mySy.firecip = firecip.Checked
                mySy.etcumul = etcumul.SelectedIndex
                mySy.lsngtva = lsngtva.Checked
                mySy.vtvaeml = vtvaeml.Checked
                mySy.plluna = plluna.Checked
                mySy.plnozero = plnozero.Checked
                mySy.fistrict = fistrict.Checked
                mySy.onrcuser = fonrcuser.Text
                mySy.onrcpass = fonrcpass.Text
                mySy.users = usi
                mySy.acsig = acs
                mySy.htmsg = htm
                Form1.pr.myPrintOnSrv = fsrvprint.Checked
                Form1.pr.myPrint = fprinter.Text
                Form1.pr.myLimit = elimit.Value
                ' The database writes need an open db handle; without one, the mySy changes above
                ' stay only in memory.
                If Not IsNothing(Form1.pr.db) Then
                    Dim bucket As New GridFSBucket(Form1.pr.db, Nothing)
                    For Each ia In dels
                        bucket.Delete(ia)
                    Next
                    ' The old flag is compared before the assignment below, so the date fields on
                    ' every "cf" document are reset only when the test checkbox actually changes.
                    If mySy.efatest <> efatest.Checked Then
                        Form1.pr.db.GetCollection(Of oCf)("cf").UpdateMany(Builders(Of oCf).Filter.Empty,
                        Builders(Of oCf).Update.Set("efa_try", Date.MinValue).Set("efa_ult", Date.MinValue).Set("etr_ult", Date.MinValue).Set("etr_ult", Date.MinValue))
                    End If
                    mySy.efatest = efatest.Checked
                    Dim colu As IMongoCollection(Of oSy) = Form1.pr.db.GetCollection(Of oSy)("sy")
                    Dim colu2 As IMongoCollection(Of oUp) = Form1.pr.db.GetCollection(Of oUp)("up")
                    ' The settings live in the single document with _id 0, which is replaced whole
                    ' by mySy.
                    colu.ReplaceOne(Builders(Of oSy).Filter.Eq("_id", 0), mySy)
                    colu2.UpdateOne(Builders(Of oUp).Filter.Eq("_id", "cf"),
                        Builders(Of oUp).Update.Set("stare_text", ""))
                End If
                ' Access is reapplied when the checkbox changed since it was loaded, or when it
                ' stays on and the user list changed. Running background workers are cancelled
                ' first and the pending operation is cleared.
                If retres.Enabled AndAlso ((retres.Checked <> retres_old) Or (retres.Checked And usi_changed)) Then
                    If Not IsNothing(Form1.pr.bgt) Then Form1.pr.bgt.CancelAsync()
                    If Not IsNothing(Form1.pr.bgt_pr) Then Form1.pr.bgt_pr.CancelAsync()
                    Form1.pr.nextoperation = ""
                    Dim tst As String = ""
                    If retres.Checked Then
                        tst = addusmongo()
                    Else
                        tst = remusmongo()
                    End If
                    ' addusmongo and remusmongo report success with an empty string. Any other
                    ' text is the error shown to the user, and the save stops with Cancel.
                    If tst = "" Then
                        mdb_changed = True
                    Else
                        Form1.pr.probleme("Setarea accesului limitat în rețea a eșuat:" + Environment.NewLine + tst)
                        dr = DialogResult.Cancel
                        Return False
                    End If
                End If
            End If
            Form1.pr.set_save_user()
            dr = DialogResult.OK
            Return True
        Else
            Form1.pr.probleme("Fără conexiune la MongoDB, setările nu pot fi salvate.")
            dr = DialogResult.Cancel
            Return False
        End If
    End Function
    ''' <summary>
    ''' Validates the sender field by its Name and returns True when the value is acceptable. bd
    ''' starts as True, so a name with no case passes. The result toggles the control named "v" plus
    ''' the field name, searched recursively and used only when exactly one match exists. For
    ''' example, femail drives vfemail, which becomes visible when the value is invalid.
    ''' </summary>
    Private Function fld_TextChanged(sender As Object, e As EventArgs) Handles femailuser.TextChanged, fadrsbcc.TextChanged,
            femail.TextChanged, fimapport.TextChanged, fimap.TextChanged, femailpass.TextChanged,
            fsmtp.TextChanged, femailnume.TextChanged, fsmtpport.TextChanged, freplyto.TextChanged,
            fuserid.TextChanged, tfolder.TextChanged
        Dim bd = True
        Dim num = sender.name
        Dim txt As String = sender.text
        Select Case num
            Case "sfolder"
                Dim calis0 = txt.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                For Each iman In calis0
                    If iman.StartsWith("ftp://") Then
                        Try
                            Dim uri As New System.Uri(iman)
                            Dim ftpR As FtpWebRequest = WebRequest.Create(iman)
                            ftpR.Timeout = 20000
                            ftpR.Method = WebRequestMethods.Ftp.ListDirectory
                            Using ftprsp As FtpWebResponse = ftpR.GetResponse
                                Using rsp As StreamReader = New StreamReader(ftprsp.GetResponseStream)
                                    Dim lista As New List(Of String)
                                    rsp.ReadToEnd()
                                End Using
                            End Using
                        Catch sendEx As Exception
                            bd = False
                            vsfolder.Tag = iman + ":" + Environment.NewLine + sendEx.Message
                        End Try
                    Else
                        Try
                            If Not Directory.Exists(iman) Then
                                vsfolder.Tag = iman + ":" + Environment.NewLine + "Folder inexistent / fără permisiuni de scriere"
                                bd = False
                                Continue For
                            ElseIf Not Form1.pr.isfolderpermission(iman) Then
                                vsfolder.Tag = iman + ":" + Environment.NewLine + "Folder inexistent / fără permisiuni de scriere"
                                bd = False
                                Continue For
                            ElseIf Directory.GetFiles(iman, "*.*", SearchOption.AllDirectories).Length > 10000 Then
                                vsfolder.Tag = iman + ":" + Environment.NewLine + "Folderul conține >10.000 fișiere"
                                bd = False
                                Continue For
                            End If
                        Catch dirEx As Exception
                            vsfolder.Tag = iman + ":" + Environment.NewLine + dirEx.Message
                            bd = False
                        End Try
                    End If
                Next

            Case "tfolder"
                bd = txt = "" OrElse Directory.Exists(tfolder.Text)
            Case "vcifs"
                ' Everything except digits and commas is stripped before splitting, so "RO123,
                ' 456" yields 123 and 456. Every code must pass verif_cif, and an empty list
                ' leaves bd True.
                Dim calis0 = Regex.Replace(txt, "[^\d\,]", "").Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                For Each iman In calis0
                    bd = bd And Form1.pr.verif_cif(iman)
                Next
            Case "fuserid"
                ' Accepts one to 128 word characters, hyphens, backslashes or spaces.
                bd = New Regex("^[\w\-_\\ ]{1,128}$").IsMatch(txt)
            Case "femailnume"
                bd = New Regex("^.{1,255}$").IsMatch(txt)
            Case "femailuser"
                ' Clearing the text raises TextChanged again with an empty value, which passes, so
                ' this field is never marked invalid.
                If txt <> "" AndAlso femail.Text = txt Then femailuser.Text = "" : Form1.pr.probleme("Dacă User = Adresă email, câmpul nu trebuie completat.")
            Case "femailpass"
                ' For these providers the password must be exactly 16 lowercase letters or digits;
                ' other addresses accept any value.
                If femail.Text.Contains("@gmail.com") Or femail.Text.Contains("@yahoo.") Then
                    bd = New Regex("^[a-z0-9]{16}$").IsMatch(txt)
                End If
            Case "femail"
                bd = txt = "" Or New Regex("^([^\s\@]+)\@([a-z\d\-\.]+)\.([a-z\d\-]+)$").IsMatch(txt)
            Case "freplyto", "fadrsbcc"
                bd = txt = "" Or New Regex("^([^\s\@]+)\@([a-z\d\-\.]+)\.([a-z\d\-]+)$").IsMatch(txt)
                ' This check runs for both fields, but only freplyto is cleared when it equals the
                ' sender address.
                If femail.Text <> "" AndAlso femail.Text = freplyto.Text Then freplyto.Text = "" : Form1.pr.probleme("Dacă Răspuns la = Adresă email, câmpul nu trebuie completat.")
            Case "fsmtp", "fimap"
                bd = txt = "" Or New Regex("^([a-z\d\-\.]+)\.([a-z]+)$").IsMatch(txt)
            Case "fsmtpport", "fimapport"
                ' Accepts one to five digits, for example 587 or 65535.
                bd = txt = "" Or New Regex("^\d{1,5}$").IsMatch(txt)
            Case "fsmssender"
                ' Accepts three to eleven letters or digits, in either case.
                bd = txt = "" Or New Regex("^[a-zA-Z0-9]{3,11}$").IsMatch(txt)
        End Select
        Dim vf = Me.Controls.Find("v" & num, True)
        If vf.Length = 1 Then CType(vf(0), PictureBox).Visible = Not bd
        Return bd
    End Function
    Private Sub vfld_MouseHover(sender As Object, e As EventArgs) Handles vvcifs.MouseHover, vfuserid.MouseHover,
        vfemailnume.MouseHover, vfemail.MouseHover, vfadrsbcc.MouseHover, vfreplyto.MouseHover,
        vfsmtp.MouseHover, vfimap.MouseHover, vfimapport.MouseHover,
        vfsmtpport.MouseHover, vfemailpass.MouseHover
        ' Keeps the tooltip up for 15 seconds so the multi-line messages stored in Tag stay
        ' readable. The text shown is whatever Tag holds when the pointer hovers.
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, sender.Tag)
    End Sub
End Class
