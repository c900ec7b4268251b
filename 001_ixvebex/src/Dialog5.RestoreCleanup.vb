' Handles the maintenance side of this dialog: showing and resetting the status of the last
' automatic backup, restoring the whole database from a dump folder with the external mongorestore
' tool, deleting GridFS files that no record points to, and preparing an export of documents. The
' cleanup and export jobs run on a BackgroundWorker kept in the shared bgw field, and every
' progress message comes back through its ProgressChanged handler so that only the UI thread
' touches the controls. Settings are read from and written to the shared mySy object. Errors reach
' the user through Form1.pr.probleme.
Imports IO = System.IO
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports MongoDB.Driver.GridFS

Partial Public Class Dialog5
    Inherits Form

    Private Sub lastdump_Click(sender As Object, e As EventArgs) Handles lastdump.Click
        ' An empty dumperr means the last automatic backup succeeded, so clicking shows nothing in
        ' that case.
        If mySy.dumperr <> "" Then
            Form1.pr.probleme("Ultimul backup automat a eșuat cu eroarea: " & Environment.NewLine & mySy.dumperr)
        End If
    End Sub
    Private Sub resetlastdump_Click(sender As Object, e As EventArgs) Handles resetlastdump.Click

        ' The reset changes both the in-memory settings and the stored settings document with _id
        ' 0, so the cleared state survives a restart.
        mySy.lastdump = Date.MinValue
        mySy.dumperr = ""
        Form1.pr.db.GetCollection(Of proces.oSy)("sy").UpdateOne(Builders(Of proces.oSy).Filter.Eq(Of Integer)("_id", 0), Builders(Of proces.oSy).Update.[Set](Of Date)("lastdump", Date.MinValue).[Set](Of String)("dumperr", ""))
        folddump_free()
    End Sub
    Private Sub perddump_Click(sender As Object, e As EventArgs) Handles perddump.Click
        ' The dump folder chooser opens only while no dump folder is set yet.
        If folddump.Text = "" Then
            folddump_Click(sender, e)
        End If
    End Sub
    Private Sub btndbrestaurare_Click(sender As Object, e As EventArgs) Handles btndbrestaurare.Click
        If MessageBox.Show("Șterge baza de date existentă și o înlocuiește cu alta?",
            "IxveBex",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = vbNo Then
            Exit Sub
        End If

        Dim FD As New WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser()
        FD.Title = "Alege folderul de unde se restaurează"
        FD.RootFolder = folddump.Text
        If FD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim folder As String = FD.SelectedFolder
            ' mongorestore is given a root folder that must hold exactly one sub-folder with the
            ' dump files. If the chosen folder has no sub-folders, the user probably picked that
            ' inner folder, so the code moves one level up by cutting the path at its last
            ' backslash.
            Dim folderi() As IO.DirectoryInfo = New DirectoryInfo(folder).GetDirectories("*", SearchOption.TopDirectoryOnly)
            If folderi.Count = 0 Then 'poate a ales chiar folderul în care sunt datele ?
                folder = folder.Substring(0, folder.LastIndexOf("\"))
                folderi = New DirectoryInfo(folder).GetDirectories("*", SearchOption.TopDirectoryOnly)
            End If

            If folderi.Count <> 1 Then
                Form1.pr.probleme("Trebuie să conțină exact 1 sub-folder, cel selectat conține " & CStr(folderi.Count))
                Exit Sub
            Else
                ' Files are counted in all nested folders. The restore goes ahead only if there is
                ' at least one .bson or .json file and no file of any other extension. A file is
                ' skipped only when its attributes are exactly Hidden and nothing else.
                Dim files() As FileInfo = New IO.DirectoryInfo(folder).GetFiles("*.*", SearchOption.AllDirectories)
                Dim nbson As Integer = 0
                Dim njson As Integer = 0
                Dim nguxi As Integer = 0
                For Each fisier In files
                    If fisier.Attributes <> FileAttributes.Hidden Then
                        Select Case fisier.Extension
                            Case ".bson"
                                nbson = nbson + 1
                            Case ".json"
                                njson = njson + 1
                            Case Else
                                nguxi = nguxi + 1
                        End Select
                    End If
                Next

                If nbson = 0 And njson = 0 Then
                    Form1.pr.probleme("Trebuie să conțină cel puțin 1 fișier .bson sau .json")
                    Exit Sub
                ElseIf nguxi > 0 Then
                    Form1.pr.probleme("Trebuie să conțină doar fișiere .bson și .json")
                    Exit Sub
                End If


                ' The stored credentials are inserted right after the scheme separator, so
                ' MongoUrl can supply the user name, password and database name used for the
                ' command-line arguments below.
                Dim murl As New MongoDB.Driver.MongoUrl(connstring.Text.Replace("://", "://" & Form1.pr.myMongoAut))
                Dim startInfo As New ProcessStartInfo(mongopath & "\bin\mongorestore")
                ' --drop makes mongorestore drop each collection before restoring it, which
                ' replaces the existing data instead of merging with it. The URL's database name
                ' is used as the authentication database.
                startInfo.Arguments = "--host=""" & murl.Server.Host & """ --port=""" & murl.Server.Port & """ --username=""" & murl.Username & """ --password=""" & murl.Password & """ --authenticationDatabase=""" & murl.DatabaseName & """ --drop --dir=""" & folder & """"
                Try
                    Using p As Process = Process.Start(startInfo)
                        ' The dialog blocks until the restore finishes. dbconn reconnects
                        ' afterwards even when the exit code is non-zero, because the collections
                        ' may already have been dropped.
                        p.WaitForExit()
                        If p.ExitCode <> 0 Then Form1.pr.probleme("mongorestore s-a încheiat cu codul " & CStr(p.ExitCode))
                    End Using
                    dbconn()
                Catch ex As Exception
                    Form1.pr.probleme(ex.Message)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns the free-text list of numbers into Longs by stripping everything except digits and
    ''' commas and then splitting on commas. For example, "RO123, 45,,6" becomes "123,45,,6", which
    ''' gives 123, 45 and 6, because empty entries are dropped. Each piece is all digits, so
    ''' Long.Parse fails only when a piece is too large for a Long.
    ''' </summary>
    Private Function cifslist() As List(Of Long)
        Dim cifs As New List(Of Long)
        Dim cifs_ As String() = Regex.Replace(vcifs.Text, "[^\d\,]", "").Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
        For Each cif As String In cifs_
            cifs.Add(Long.Parse(cif))
        Next
        Return cifs
    End Function
    ''' <summary>
    ''' True only when all five file-name patterns are absolute paths, meaning a drive form such as
    ''' "C:\x" (characters 2–3 are ":\") or a UNC form starting with "\\". In that case the export
    ''' needs no separate target folder.
    ''' </summary>
    Private Function formtsabs()
        Return formdecl.Text.Length > 2 AndAlso (formdecl.Text.Substring(1, 2) = ":\" Or formdecl.Text.Substring(0, 2) = "\\") _
            AndAlso formrecp.Text.Length > 2 AndAlso (formrecp.Text.Substring(1, 2) = ":\" Or formrecp.Text.Substring(0, 2) = "\\") _
            AndAlso formspvf.Text.Length > 2 AndAlso (formspvf.Text.Substring(1, 2) = ":\" Or formspvf.Text.Substring(0, 2) = "\\") _
            AndAlso formfa.Text.Length > 2 AndAlso (formfa.Text.Substring(1, 2) = ":\" Or formfa.Text.Substring(0, 2) = "\\") _
            AndAlso formtr.Text.Length > 2 AndAlso (formtr.Text.Substring(1, 2) = ":\" Or formtr.Text.Substring(0, 2) = "\\")
    End Function
    Private Sub btncleanup_Click(sender As Object, e As EventArgs) Handles btncleanup.Click

        loading.Visible = True
        ' A new worker is created on each click and stored in the shared field. The worker thread
        ' reads bgw to report progress, so the field must not be replaced while a job is running.
        bgw = New BackgroundWorker
        AddHandler bgw.ProgressChanged, AddressOf cleanup_ProgressChanged
        AddHandler bgw.DoWork, AddressOf cleanup_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf cleanup_ready
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        ' The process object is passed inside an array, and cleanup_bw reads element 0.
        bgw.RunWorkerAsync(New proces() {Form1.pr})

    End Sub
    Sub cleanup_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        ierez.Text = e.UserState
    End Sub

    Private Sub cleanup_bw(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' This is a mark-and-sweep pass. It starts with every file id in fs.files and then removes
        ' each id that a record still refers to. Whatever remains is orphaned. Removing an id that
        ' is not in the list does nothing, so empty or shared references are harmless.
        Dim myProcess As proces = CType(e.Argument(0), proces)
        Dim toti As New List(Of ObjectId)
        Dim gridFS As New GridFSBucket(myProcess.db)
        ' Progress is always reported as 0 percent. Only the text in UserState is shown, by
        ' cleanup_ProgressChanged.
        bgw.ReportProgress(0, "Caută fișiere... ")
        Dim fs As List(Of GridFSFileInfo) = myProcess.db.GetCollection(Of GridFSFileInfo)("fs.files").Find(Builders(Of GridFSFileInfo).Filter.Empty).ToList
        For Each klz In fs
            toti.Add(klz.Id)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Activități... ")
        Dim listAc As List(Of proces.oAc) = myProcess.db.GetCollection(Of proces.oAc)("ac").Find(Builders(Of proces.oAc).Filter.Empty).ToList
        For Each klz As proces.oAc In listAc
            toti.Remove(klz.file_sol)
            toti.Remove(klz.file_ras)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Declarații... ")
        Dim listDe As List(Of proces.oDe) = myProcess.db.GetCollection(Of proces.oDe)("de").Find(Builders(Of proces.oDe).Filter.Empty).ToList
        For Each klz As proces.oDe In listDe
            toti.Remove(klz.file_PDF)
            toti.Remove(klz.file_XFA)
            toti.Remove(klz.file_XML)
            toti.Remove(klz.file_ZIP)
            toti.Remove(klz.file_edit)
            toti.Remove(klz.file_recip)
            toti.Remove(klz.file_vtva)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Email-uri... ")
        Dim listEt As List(Of proces.oEt) = myProcess.db.GetCollection(Of proces.oEt)("et").Find(Builders(Of proces.oEt).Filter.Empty).ToList
        ' An email holds file ids in two places: its body and each of its attachments.
        For Each klz As proces.oEt In listEt
            toti.Remove(klz.body)
            For Each Latt As proces.oAtt In klz.attas
                toti.Remove(Latt._id)
            Next
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Facturi... ")
        Dim listFa As List(Of proces.oFa) = myProcess.db.GetCollection(Of proces.oFa)("fa").Find(Builders(Of proces.oFa).Filter.Empty).ToList
        For Each klz As proces.oFa In listFa
            toti.Remove(klz.file_XML)
            toti.Remove(klz.file_ZIP)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Print... ")
        Dim oprn As List(Of proces.oPr) = myProcess.db.GetCollection(Of proces.oPr)("pr").Find(Builders(Of proces.oPr).Filter.Empty).ToList
        For Each klz As proces.oPr In oprn
            toti.Remove(klz.file_PDF)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămse. SPV... ")
        Dim listSp As List(Of proces.oSp) = myProcess.db.GetCollection(Of proces.oSp)("sp").Find(Builders(Of proces.oSp).Filter.Empty).ToList
        For Each klz As proces.oSp In listSp
            toti.Remove(klz.file_PDF)
            toti.Remove(klz.file_att)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Setări... ")

        ' The settings document also refers to files: signatures, holders and DOCX templates.
        ' Leaving any of these out would make their files look orphaned.
        Dim Sy As proces.oSy = myProcess.db.GetCollection(Of proces.oSy)("sy").Find(Builders(Of proces.oSy).Filter.Empty).FirstOrDefault()
        For Each klz As KeyValuePair(Of String, proces.oAcs) In Sy.acsig
            toti.Remove(klz.Value.file_PDF)
        Next
        For Each klz As KeyValuePair(Of String, proces.oTitular) In Sy.titulari
            toti.Remove(klz.Value.file_PDF)
        Next
        For Each klz As proces.oSab In Sy.sabs
            toti.Remove(klz.file_DOCX)
        Next
        bgw.ReportProgress(0, toti.Count & " fișiere rămase. Transporturi... ")
        Dim listTr As List(Of proces.oTr) = myProcess.db.GetCollection(Of proces.oTr)("tr").Find(Builders(Of proces.oTr).Filter.Empty).ToList
        For Each klz As proces.oTr In listTr
            toti.Remove(klz.file_XML)
        Next
        Dim nr As Integer = toti.Count
        bgw.ReportProgress(0, toti.Count & " fișiere orfane de șters.")
        ' Deletion starts only after every collection has been scanned. GridFSBucket.Delete
        ' removes both the file entry and its chunks.
        For Each fileId As ObjectId In toti
            gridFS.Delete(fileId)
        Next
        bgw.ReportProgress(0, nr & " fișiere orfane șterse.")
    End Sub
    Private Sub cleanup_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        loading.Visible = False
        ' An exception thrown inside cleanup_bw arrives here as e.Error and is shown to the user.
        If e.Error IsNot Nothing Then Form1.pr.probleme(e.Error.Message)
    End Sub
    Private Sub vtip_SelectedIndexChanged(sender As Object, e As EventArgs) Handles vtip.SelectedIndexChanged
        ' PDF import is allowed only for the first three types. A SelectedIndex of -1 (no
        ' selection) also enables the button.
        btnimportPDF.Enabled = vtip.SelectedIndex < 3
    End Sub
    Private Sub load_ie() 'citeste din form
        mySy.ie_tip = vtip.SelectedIndex
        mySy.ie_luna_start = vstart.Text
        mySy.ie_luna_stop = vstop.Text
        mySy.ie_data = vdata.Value
        mySy.ie_cifs = cifslist()
        mySy.formdecl = formdecl.Text
        mySy.formrecp = formrecp.Text
        mySy.formspvf = formspvf.Text
        mySy.formfa = formfa.Text
        mySy.formtr = formtr.Text
        mySy.extpdfs = extpdfs.Checked
        mySy.extxmls = extxmls.Checked
        mySy.extzips = extzips.Checked
        ' This must come after the vdata assignment. It overrides that value with Date.MinValue
        ' when the date option is unchecked.
        If vdtch.Checked = False Then mySy.ie_data = Date.MinValue
    End Sub

    Private Sub btnexportPDF_Click(sender As Object, e As EventArgs) Handles btnexportPDF.Click
        ' The field-check handlers are called directly and used as validators. With AndAlso, the
        ' first one that fails stops the chain. Months are compared as strings, and an empty end
        ' month means no upper limit.
        If Not (fld_TextChanged(vcifs, EventArgs.Empty) AndAlso formatexp_TextChanged(formdecl, EventArgs.Empty) AndAlso formatexp_TextChanged(formrecp, EventArgs.Empty) AndAlso formatexp_TextChanged(formspvf, EventArgs.Empty) AndAlso formatexp_TextChanged(formfa, EventArgs.Empty) AndAlso formatexp_TextChanged(formtr, EventArgs.Empty) AndAlso (vstart.Text <= vstop.Text Or vstop.Text = "")) Then
            Form1.pr.probleme("Completați corect și complet formularul!")
            Exit Sub
        ElseIf Not formtsabs() Then
            Dim FD As New WK.Libraries.BetterFolderBrowserNS.BetterFolderBrowser()
            FD.Title = "Alege folderul unde se face export fișiere"
            FD.RootFolder = mySy.ie_folder
            ' A target folder is requested only when a pattern is relative. The export is
            ' cancelled if the dialog is dismissed or isfolderpermission rejects the folder.
            If FD.ShowDialog(Me) <> Windows.Forms.DialogResult.OK OrElse Not Form1.pr.isfolderpermission(FD.SelectedFolder) Then
                Exit Sub
            End If
            mySy.ie_folder = FD.SelectedFolder
        End If
        GroupManualEx.Enabled = False
        loading.Visible = True
        ' The form values are copied into mySy before the worker starts, so the worker reads
        ' settings from mySy instead of from the controls.
        load_ie()
        bgw = New BackgroundWorker
        AddHandler bgw.ProgressChanged, AddressOf exportPDF_ProgressChanged
        AddHandler bgw.DoWork, AddressOf exportPDF_bw
        ' The export shares its completion handler with the import.
        AddHandler bgw.RunWorkerCompleted, AddressOf importPDF_ready
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(New Object() {Form1.pr, mySy})

    End Sub
    Sub exportPDF_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        ' UserState is expected to be an array: a status line at index 0, followed by six counts
        ' at indexes 1–6. Each count is parsed and padded to six characters so the numbers line up
        ' in the label.
        firez.Text = e.UserState(0) & Environment.NewLine & Integer.Parse(e.UserState(1)).ToString.PadLeft(6) & " declarații găsite" & Environment.NewLine & Integer.Parse(e.UserState(2)).ToString.PadLeft(6) & " recipise găsite" & Environment.NewLine & Integer.Parse(e.UserState(3)).ToString.PadLeft(6) & " perechi găsite" & Environment.NewLine & Integer.Parse(e.UserState(4)).ToString.PadLeft(6) & " perechi exportate" & Environment.NewLine & Integer.Parse(e.UserState(5)).ToString.PadLeft(6) & " SPV găsite" & Environment.NewLine & Integer.Parse(e.UserState(6)).ToString.PadLeft(6) & " SPV exportate" & Environment.NewLine
    End Sub

End Class
