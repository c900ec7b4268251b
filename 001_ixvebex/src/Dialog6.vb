Imports IO = System.IO
Imports SharpCompress
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common
Imports SharpCompress.Common.Zip
Imports SharpCompress.Readers
Imports SharpCompress.Writers
Imports System.IO
Imports System.Windows.Forms.DataGridView
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices.Marshal
Imports System.Web.HttpUtility
Imports DnsClient
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.ComponentModel
Imports proces

Public Class Dialog6
    ''' <summary>
    ''' Active records keyed by _id, in the main form's filter and sort order; gen_bw walks all of
    ''' them and writes a file only for keys found in sels.
    ''' </summary>
    Dim cfs As New Dictionary(Of Long, oCf)
    ''' <summary>
    ''' Holds the fixed placeholder names plus every vars key found in any record, inactive ones
    ''' included; verif rejects a template that uses a name outside this list.
    ''' </summary>
    Dim av As New List(Of String) 'available variables
    ''' <summary>
    ''' Template being added, edited, shown or generated; the worker handlers read it from this
    ''' field, so it is set before RunWorkerAsync is called.
    ''' </summary>
    Dim mySab As oSab
    ''' <summary>
    ''' Keeps the worker of the latest edit or generate run so that closing the form can request its
    ''' cancellation.
    ''' </summary>
    Dim bgw As BackgroundWorker
    ''' <summary>
    ''' Ids of the ticked rows, read from column 0 and rebuilt on each recalcul call.
    ''' </summary>
    Dim sels As New List(Of Long)
    ''' <summary>
    ''' Row index i counts only the rows added for active records, so it can fall behind the
    ''' position in cl.
    ''' </summary>
    Private Sub Dialog6_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'trebuie clienti
        pgr.Value = 0
        sta.Text = ""
        cfs.Clear()
        Dim i As Integer = 0
        DataGridView1.Rows.Clear()
        Dim cl As List(Of oCf) = Form1.pr.db.GetCollection(Of oCf)("cf").Find(Form1.myFiltersCf).Sort(Form1.mySortCf).ToList
        For Each co As oCf In cl
            If co.activa Then
                cfs.Add(co._id, co)
                DataGridView1.Rows.Add()
                DataGridView1.Rows(i).Cells("id").Value = co._id.ToString
                DataGridView1.Rows(i).Cells("sel").Value = True
                DataGridView1.Rows(i).Cells("firma").Value = co.firma
                DataGridView1.Rows(i).Cells("res").Value = co.res
                i += 1
            End If
        Next
        av.Clear()
        ' Fixed placeholder names; the loop below adds the vars keys from every record, skipping
        ' duplicates, so each name appears once.
        av.AddRange({"FIRMA", "ROTVA", "CIF", "REGCOM", "ADRESA", "CODPOSTAL", "JUDET", "LOCALITATE", "STRADA", "NUMAR", "BLOC", "SCARA", "ETAJ", "APARTAMENT", "TELEFON", "EMAIL", "IBAN", "BANCA", "DATA", "AAAA", "LL", "ZZ", "IBANTREZ", "BANCATREZ", "NUME", "PRENUME", "INITIALA", "REPREZENTANT", "FUNCTIE", "GRUPA", "RESPONSABIL", "CERTIFICAT", "CAEN", "CAENDES"})
        cl = Form1.pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Empty).ToList
        For Each co As oCf In cl
            For Each ss In co.vars
                If Not av.Contains(ss.Key) Then
                    av.Add(ss.Key)
                End If
            Next
        Next
        ' The blank first entry stands for all rows: choosing it ticks every row in
        ' resp_SelectedIndexChanged.
        resp.Items.Clear()
        resp.Items.Add("")
        For Each u In Form1.pr.mySet.users
            resp.Items.Add(u.Key)
        Next
        recalcul()

        ' The timer clears the typed search prefix once no key has been pressed for 3000 ms.
        AddHandler stim.Tick, Sub() stick()
        stim.Enabled = True
        stim.Interval = 3000
    End Sub
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        DataGridView1.Width = Me.Width - 306
        DataGridView1.Height = Me.Height - 90
    End Sub

    Dim searchs As String = ""
    Dim stim As New Timer
    ''' <summary>
    ''' Incremental search: each key adds to searchs, and the first row with any visible cell
    ''' starting with the prefix is scrolled to the top. For example, typing "a" then "c" searches
    ''' "ac", and NumPad5 adds "5". Setting j and i past their limits ends both loops at the first
    ''' match.
    ''' </summary>
    Private Sub Dialog_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Back Then
            If searchs.Length > 0 Then
                searchs = searchs.Substring(0, searchs.Length - 1)
            End If
        Else
            searchs &= New KeysConverter().ConvertToString(e.KeyCode).ToLower.Replace("numpad", "")
            For i = 0 To DataGridView1.Rows.Count - 1
                ' Starts at 2 to skip the hidden id column and the check box.
                For j = 2 To DataGridView1.ColumnCount - 1
                    If DataGridView1.Rows(i).Cells(j).Value.ToString.ToLower.StartsWith(searchs) Then
                        DataGridView1.FirstDisplayedScrollingRowIndex = i
                        j = DataGridView1.ColumnCount
                        i = DataGridView1.Rows.Count
                    End If
                Next
            Next
        End If
        ' Turning the timer off and on restarts the 3 second countdown on every key press.
        stim.Enabled = False
        stim.Enabled = True
        sskey.Visible = True
    End Sub
    ''' <summary>
    ''' Runs when the timer fires: it drops the prefix and hides the indicator, so the next key
    ''' starts a new search.
    ''' </summary>
    Sub stick()
        searchs = "" : stim.Enabled = False
        sskey.Visible = False
    End Sub
    ''' <summary>
    ''' CancelAsync only raises a flag: gen_bw checks it after each record, while edit_bw does not
    ''' check it.
    ''' </summary>
    Private Sub Dialog6_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not IsNothing(bgw) Then
            If bgw.IsBusy Then
                bgw.CancelAsync()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A click from the indeterminate state moves to checked, and a click from checked moves to
    ''' unchecked; the new value is copied to every row before recalcul resets the header from the
    ''' counts.
    ''' </summary>
    Private Sub headcb_Click(sender As Object, e As EventArgs) Handles headcb.Click
        If headcb.CheckState = CheckState.Checked Then
            headcb.CheckState = CheckState.Unchecked
        Else
            headcb.CheckState = CheckState.Checked
        End If
        For i = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(i).Cells("sel").Value = sender.Checked
        Next
        recalcul()
    End Sub
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim myHR As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If myHR.Type = DataGridViewHitTestType.Cell Then
                ' Column 1 is the tick box, so only clicks on it toggle the row.
                If myHR.ColumnIndex = 1 Then
                    DataGridView1.Rows(myHR.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(myHR.RowIndex).Cells("sel").Value
                    recalcul()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The tooltip is updated only when the pointer enters a different cell. Header rows (RowIndex
    ''' -1) leave ntext empty, which removes the tooltip.
    ''' </summary>
    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim ntext As String = ""
        Dim newcell As New Point(e.RowIndex, e.ColumnIndex)
        If newcell <> lastcell Then
            If e.RowIndex >= 0 Then

                Dim mytext As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                ntext = Form1.dgvtext(mytext)
            End If
            If ntext = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ToolTip1.SetToolTip(sender, ntext)
            End If
            lastcell = newcell
        End If
    End Sub

    ''' <summary>
    ''' Starts at (-1, -1) so the first cell entered always counts as a change.
    ''' </summary>
    Dim lastcell As New Point(-1, -1)
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Clears any selection so that rows show only their tick state, never a highlight.
        sender.ClearSelection()
    End Sub

    Private Sub resp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles resp.SelectedIndexChanged
        For i = 0 To DataGridView1.Rows.Count - 1
            ' The comparison is evaluated first, then Or. With "X" chosen, rows whose res is "X"
            ' are ticked and all others unticked; with the blank entry every row is ticked.
            DataGridView1.Rows(i).Cells("sel").Value = DataGridView1.Rows(i).Cells("res").Value = resp.Text Or resp.Text = ""
        Next
        recalcul()
    End Sub
    ''' <summary>
    ''' Refills the template combo from the list and keeps the typed or selected name, then counts
    ''' the ticked rows into sels and sets the header box and buttons from that count.
    ''' </summary>
    Private Sub recalcul()
        Dim cursab As String = fsablon.Text
        fsablon.Items.Clear()
        For Each s In Form1.pr.mySet.sabs
            fsablon.Items.Add(s.name)
        Next
        fsablon.Text = cursab
        sels.Clear()
        Dim sel As Integer = 0
        For i = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(i).Cells("sel").Value Then
                sel += 1
                sels.Add(DataGridView1.Rows(i).Cells(0).Value)
            End If
        Next
        ' Three-state header: with 3 rows and 2 ticked, neither equality holds and the box becomes
        ' Indeterminate; with no rows it is left as it was.
        If DataGridView1.Rows.Count > 0 Then
            If sel = DataGridView1.Rows.Count Then
                If headcb.CheckState <> CheckState.Checked Then
                    headcb.CheckState = CheckState.Checked
                End If
            End If
            If sel = 0 Then
                If headcb.CheckState <> CheckState.Unchecked Then
                    headcb.CheckState = CheckState.Unchecked
                End If
            End If
            If sel > 0 AndAlso sel < DataGridView1.Rows.Count Then
                headcb.CheckState = CheckState.Indeterminate
            End If
        End If
        If fsablon.Items.Count > 0 Then
            ' Selecting index 0 raises SelectedIndexChanged, which downloads that template and
            ' colours the variable list.
            If fsablon.SelectedIndex = -1 Then
                fsablon.SelectedIndex = 0
            End If
            btndel.Enabled = True
            btnedt.Enabled = True
        Else
            btndel.Enabled = False
            btnedt.Enabled = False
        End If
        ' Generating needs at least one ticked row and at least one template.
        btngen.Enabled = sel > 0 AndAlso fsablon.Items.Count > 0
    End Sub

    ''' <summary>
    ''' The chosen file is copied under AppData\temp, read into memory and checked. Only a valid
    ''' file is uploaded under a fresh ObjectId-based name, added to the list, which is then sorted
    ''' by name, and saved to settings document 0. The temp file is deleted in both cases.
    ''' </summary>
    Private Sub btnadd_Click(sender As Object, e As EventArgs) Handles btnadd.Click
        Dim oFD As FileDialog = New OpenFileDialog
        oFD.CheckFileExists = True
        oFD.CheckPathExists = True
        oFD.Filter = "Fișier Word|*.docx"
        oFD.Title = "Adaugă șablon"
        If oFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            mySab = New oSab With {.name = IO.Path.GetFileNameWithoutExtension(oFD.FileName)}
            Dim tempfile As String = Form1.pr.AppData & "temp\" & mySab.name & ".docx"
            IO.File.Copy(oFD.FileName, tempfile, True)
            Dim sr As New MemoryStream
            Using mys As New System.IO.FileStream(tempfile, IO.FileMode.Open, IO.FileAccess.Read)
                mys.Position = 0
                mys.CopyTo(sr)
            End Using
            Dim rez = verif(sr)
            If rez = "" Then
                Dim fbucket As GridFSBucket = New GridFSBucket(Form1.pr.db)
                ' The upload reads sr from its current position, which verif left at 0 after a
                ' successful read.
                mySab.file_DOCX = fbucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_template.docx", sr)
                Form1.pr.mySet.sabs.Add(mySab)
                Form1.pr.mySet.sabs.Sort(Function(x, y) x.name.CompareTo(y.name))
                Form1.pr.db.GetCollection(Of oSy)("sy").ReplaceOne(Builders(Of oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)
                recalcul()
            Else
                ' An invalid template is reported and nothing is uploaded or saved.
                Form1.pr.probleme(rez)
            End If
            sr.Close()
            IO.File.Delete(tempfile)
        End If
    End Sub
    ''' <summary>
    ''' Returns "" for a valid template and an error message otherwise. All document, header and
    ''' footer parts are joined into one string and searched for names made only of capital letters
    ''' in braces. For example, "{FIRMA} {XYZ}" with XYZ not in av gives "Variabile nerecunoscute:
    ''' {XYZ}, ". A template with no match at all also fails. A bad zip fails through the exception
    ''' message.
    ''' </summary>
    Private Function verif(ByRef sb As MemoryStream, Optional display As Boolean = True)
        Dim rez As String = ""
        Dim vrez As New List(Of String)
        Dim di As String = ""
        Try
            sb.Position = 0
            Using arch As ZipArchive = ZipArchive.Open(sb)
                Dim [of] As New MemoryStream
                For Each e As ZipArchiveEntry In arch.Entries
                    If Not e.IsDirectory Then
                        If e.Key.StartsWith("word/document") Or e.Key.StartsWith("word/header") Or e.Key.StartsWith("word/footer") Then
                            Dim zsr = e.OpenEntryStream
                            Dim os As New MemoryStream
                            zsr.CopyTo(os)
                            zsr.Close()
                            os.Position = 0
                            Dim oSrc As New StreamReader(os)
                            di &= oSrc.ReadToEnd
                        End If
                    End If
                Next
            End Using
            ' Rewinds the stream so that the caller can upload it from the start.
            sb.Position = 0
        Catch ex As Exception
            rez = ex.Message
        End Try


        If rez = "" Then
            ' Only [A-Z]+ is matched, so names with digits, lowercase letters or spaces are never
            ' seen as placeholders.
            Dim rx As New Regex("{([A-Z]+)}", RegexOptions.Singleline)
            Dim m As Match = rx.Match(di)
            If m.Success Then
                While m.Success
                    Dim k As String = m.Groups.Item(1).Value
                    If Not av.Contains(k) Then
                        rez &= "{" & k & "}, "
                    Else
                        vrez.Add(k)
                    End If
                    m = m.NextMatch
                End While
                If rez <> "" Then rez = "Variabile nerecunoscute: " & rez
            Else
                rez = "Nu conține nicio variabilă"
            End If
        End If
        'afis
        If display Then
            ' Writes every known name in light gray, then colours green the names the template
            ' uses.
            vars.Text = ""
            vars.ForeColor = Drawing.Color.LightGray
            For Each s In av
                vars.Text &= "{" & s & "} "
            Next
            For Each s In av
                vars.Find("{" & s & "} ")
                If vrez.Contains(s) Then
                    vars.SelectionColor = Drawing.Color.Green
                End If
            Next

        End If

        Return rez
    End Function
    ''' <summary>
    ''' Locks the template controls and runs edit_bw with the worker argument; edit_ready unlocks
    ''' them.
    ''' </summary>
    Private Sub btnedt_Click(sender As Object, e As EventArgs) Handles btnedt.Click
        mySab = Form1.pr.mySet.sabs(fsablon.SelectedIndex)

        pgr.Style = ProgressBarStyle.Marquee
        sta.Text = "Salvați fișierul Word și închideți-l"
        fsablon.Enabled = False
        btnadd.Enabled = False
        btnedt.Enabled = False
        btndel.Enabled = False
        btngen.Enabled = False
        bgw = New BackgroundWorker
        AddHandler bgw.DoWork, AddressOf edit_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf edit_ready
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    Private Sub edit_ready(sender As Object, e As RunWorkerCompletedEventArgs)

        ' Any error string is reported. Success, an empty result and cancellation all fall through
        ' to the Else branch.
        If Not e.Cancelled AndAlso e.Result <> "" Then
            Form1.pr.probleme(e.Result)
        Else

            ' Stores mySab, whose file_DOCX may have been replaced by edit_bw, back at the
            ' selected index and saves settings document 0.
            Form1.pr.mySet.sabs(fsablon.SelectedIndex) = mySab

            Form1.pr.db.GetCollection(Of oSy)("sy").ReplaceOne(Builders(Of oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)
        End If

        fsablon.Enabled = True
        btnadd.Enabled = True
        btnedt.Enabled = True
        btndel.Enabled = True
        btngen.Enabled = True
        sta.Text = "Gata"
        pgr.Style = ProgressBarStyle.Blocks
        ' Calling the selection handler reloads the template, so the colouring matches the stored
        ' file.
        fsablon_SelectedIndexChanged(fsablon, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Downloads the template over the temp file, opens it with the shell, waits, and uploads it
    ''' again only if the file's write time moved forward. The outcome is returned in e.Result: ""
    ''' for success or no change, otherwise an error message.
    ''' </summary>
    Private Sub edit_bw(sender As Object, e As DoWorkEventArgs)
        Dim pr As proces = e.Argument
        'reopen selectat
        Dim tempfile As String = Form1.pr.AppData & "temp\" & mySab.name & ".docx"
        Dim rez As String = ""

        Dim fbucket As GridFSBucket = New GridFSBucket(pr.db)

        Try

            Dim myt As Date
            Using mys As New System.IO.FileStream(tempfile, IO.FileMode.Create, IO.FileAccess.Write)
                fbucket.DownloadToStream(mySab.file_DOCX, mys)
                mys.Close()
            End Using
            ' Baseline write time, taken right after the download, for the change check below.
            myt = New System.IO.FileInfo(tempfile).LastWriteTime
            ' Blocks the worker until the process opened for the document exits, or until the
            ' user confirms when the document was handed to an already running instance.
            Dim wp As Process = Process.Start(tempfile)
            If wp IsNot Nothing Then
                wp.WaitForExit()
            Else
                MessageBox.Show("Salvați fișierul Word, închideți-l și apăsați OK", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            Dim myf As New System.IO.FileInfo(tempfile)
            ' A file that was only opened and closed keeps its write time, so no upload takes
            ' place.
            If (myf.LastWriteTime - myt).TotalSeconds > 0 Then 'modif
                Dim sr As New MemoryStream
                Using mys As New System.IO.FileStream(tempfile, IO.FileMode.Open, IO.FileAccess.Read)
                    mys.Position = 0
                    mys.CopyTo(sr)
                End Using

                ' display is False because this runs off the UI thread and must not touch the
                ' RichTextBox.
                rez = verif(sr, False)
                If rez = "" Then
                    ' The new file is uploaded before the old one is deleted, so a failed upload
                    ' leaves the stored reference valid.
                    Dim oldDocx = mySab.file_DOCX
                    mySab.file_DOCX = fbucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_template.docx", sr)
                    fbucket.Delete(oldDocx)
                End If

                sr.Close()
            End If

            ' The temp file is removed only when no exception was thrown before this point.
            IO.File.Delete(tempfile)

        Catch ex As Exception
            rez = ex.Message
        End Try

        e.Result = rez
    End Sub


    ''' <summary>
    ''' After confirmation, the GridFS file is deleted first, then the list entry, and the settings
    ''' document is saved.
    ''' </summary>
    Private Sub btndel_Click(sender As Object, e As EventArgs) Handles btndel.Click
        If MessageBox.Show("Șterge șablonul " & fsablon.Text & "?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim oSb As oSab = Form1.pr.mySet.sabs(fsablon.SelectedIndex)
            Dim fbucket As GridFSBucket = New GridFSBucket(Form1.pr.db)
            fbucket.Delete(oSb.file_DOCX)
            Form1.pr.mySet.sabs.Remove(oSb)
            Form1.pr.db.GetCollection(Of oSy)("sy").ReplaceOne(Builders(Of oSy).Filter.Eq(Of Integer)("_id", 0), Form1.pr.mySet)
            recalcul()
        End If
    End Sub
    Private Sub help_Click(sender As Object, e As EventArgs) Handles help.Click
        Process.Start("https://www.ghid-documente.example/ghid#2_6_1_3")
    End Sub

    ''' <summary>
    ''' Locks every input, the grid included, so that sels and the ticks cannot change while gen_bw
    ''' reads them.
    ''' </summary>
    Private Sub btngen_Click(sender As Object, e As EventArgs) Handles btngen.Click
        mySab = Form1.pr.mySet.sabs(fsablon.SelectedIndex)
        fsablon.Enabled = False
        btnadd.Enabled = False
        btnedt.Enabled = False
        btndel.Enabled = False
        btngen.Enabled = False
        DataGridView1.Enabled = False
        headcb.Enabled = False
        resp.Enabled = False
        bgw = New BackgroundWorker
        AddHandler bgw.DoWork, AddressOf gen_bw
        AddHandler bgw.RunWorkerCompleted, AddressOf gen_ready
        AddHandler bgw.ProgressChanged, AddressOf gen_ProgressChanged
        bgw.WorkerReportsProgress = True
        bgw.WorkerSupportsCancellation = True
        bgw.RunWorkerAsync(Form1.pr)
    End Sub
    ''' <summary>
    ''' Runs on the UI thread with the percentage computed in gen_bw.
    ''' </summary>
    Public Sub gen_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        pgr.Value = e.ProgressPercentage
        ' UserState is {style, text}.
        pgr.Style = e.UserState(0)
        sta.Text = e.UserState(1)
    End Sub
    ''' <summary>
    ''' Downloads the selected template and runs verif only to colour the variable list; the
    ''' returned message is ignored.
    ''' </summary>
    Private Sub fsablon_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fsablon.SelectedIndexChanged
        If fsablon.Items.Count > 0 Then
            mySab = Form1.pr.mySet.sabs(fsablon.SelectedIndex)
            Dim fbucket As GridFSBucket = New GridFSBucket(Form1.pr.db)
            Dim sr As New MemoryStream
            fbucket.DownloadToStream(mySab.file_DOCX, sr)
            verif(sr, True)
            sr.Close()
        End If
    End Sub
    ''' <summary>
    ''' e.Error is set when gen_bw throws; a non-empty e.Result is shown only if the run was not
    ''' cancelled. The controls are unlocked in every case.
    ''' </summary>
    Private Sub gen_ready(sender As Object, e As RunWorkerCompletedEventArgs)

        If e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
        ElseIf Not e.Cancelled AndAlso e.Result <> "" Then
            Form1.pr.probleme(e.Result)
        End If

        fsablon.Enabled = True
        btnadd.Enabled = True
        btnedt.Enabled = True
        btndel.Enabled = True
        btngen.Enabled = True
        DataGridView1.Enabled = True
        headcb.Enabled = True
        resp.Enabled = True
    End Sub
    ''' <summary>
    ''' Writes into the output folder plus the template name, creating it if needed. The template is
    ''' downloaded once and reopened as a zip for each ticked record.
    ''' </summary>
    Private Sub gen_bw(sender As Object, e As DoWorkEventArgs)
        Dim pr As proces = e.Argument
        Dim outf As String = pr.outfolder(False) & mySab.name & "\"
        If Not IO.Directory.Exists(outf) Then IO.Directory.CreateDirectory(outf)
        Dim fbucket As GridFSBucket = New GridFSBucket(pr.db)
        Dim sr As New MemoryStream

        fbucket.DownloadToStream(mySab.file_DOCX, sr)
        Dim i = 0
        Dim tot = cfs.Count
        For Each co In cfs
            ' Progress is reported for every record, ticked or not, before i grows: with 4 records
            ' the second reports (1 / 4) * 100 = 25.
            bgw.ReportProgress((i / tot) * 100, {ProgressBarStyle.Blocks, co.Value.firma})
            If sels.Contains(co.Key) Then
                ' The shared stream is rewound because each record opens the template again from
                ' the start.
                sr.Position = 0
                Dim v2v As New Dialog22.vars2vals(pr, co.Value)

                Using arch As ZipArchive = ZipArchive.Open(sr)
                    Dim [of] As New MemoryStream
                    For Each ze As ZipArchiveEntry In arch.Entries
                        If Not ze.IsDirectory Then
                            If ze.Key.StartsWith("word/document") Or ze.Key.StartsWith("word/header") Or ze.Key.StartsWith("word/footer") Then
                                Dim zsr = ze.OpenEntryStream
                                Dim os As New MemoryStream
                                zsr.CopyTo(os)
                                zsr.Close()
                                os.Position = 0
                                Dim text As String = New StreamReader(os).ReadToEnd
                                ' The part text goes through the vars2vals built for this record,
                                ' and the returned text becomes the new content.
                                text = v2v.replace(text, True)
                                Dim byteArray As Byte() = Encoding.UTF8.GetBytes(text)
                                [of] = New MemoryStream(byteArray)
                                ' The entry is removed and added again under the same key with the
                                ' new UTF-8 bytes, so the part keeps its path in the package.
                                arch.RemoveEntry(ze)
                                [of].Position = 0
                                arch.AddEntry(ze.Key, [of])
                            End If
                        End If
                    Next
                    ' The name is the sanitised firma plus the record id, so two records with the
                    ' same firma write different files: "A/B" with id 12 gives "A_B 12.docx".
                    Using fs As New IO.FileStream(outf & numeFisier(co.Value.firma) & " " & co.Value._id.ToString & ".docx", IO.FileMode.Create, IO.FileAccess.Write)
                        arch.SaveTo(fs, New WriterOptions(CompressionType.Deflate))
                    End Using
                End Using

            End If
            i += 1
            ' Cancellation is checked after each record, so files already written are kept and the
            ' final report and folder opening are skipped.
            If bgw.CancellationPending Then
                e.Cancel = True
                Return
            End If
        Next
        bgw.ReportProgress(100, {ProgressBarStyle.Blocks, "Gata"})
        ' Opens the output folder once every record has been processed.
        Process.Start(outf)
    End Sub
    ''' <summary>
    ''' Replaces each character that is invalid in a file name with "_"; for example "A:B" becomes
    ''' "A_B".
    ''' </summary>
    Private Function numeFisier(s As String) As String
        For Each c As Char In IO.Path.GetInvalidFileNameChars
            s = s.Replace(c, "_"c)
        Next
        Return s
    End Function

End Class
