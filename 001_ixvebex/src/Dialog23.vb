' A dialog that either creates a new record in the "ac" collection, when myAc.cui is 0, or lets
' the current user answer an existing one, when astrasp is set in Load. Load locks or fills the
' controls for the mode and lists the active "cf" documents in vfirma. Each selection feeds the
' next: choosing a firm fills vactivitate, choosing an activity resolves the contract and rate
' fields, and vcontract can override the contract. Drag-drop and the add buttons keep a single
' pending local file path in atta, zipping several files first. btnTrimite uploads that file to
' GridFS and inserts or replaces the record, then closes.
Imports IO = System.IO
Imports System.ComponentModel
Imports System.IO
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common.Zip
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports proces
Public Class Dialog23
    ''' <summary>
    ''' The record being created or answered; a cui of 0 marks create mode in every handler.
    ''' </summary>
    Public myAc As New oAc
    ''' <summary>
    ''' A preselection id; Load matches it, like myAc.cui, against the trailing id of each vfirma
    ''' entry.
    ''' </summary>
    Public cui As Long = 0
    ''' <summary>
    ''' Loaded documents keyed by _id, so a selected "firma · id" entry can be mapped back through
    ''' the id after the separator.
    ''' </summary>
    Dim cfs As New Dictionary(Of Long, oCf)
    Dim myCf As oCf
    ''' <summary>
    ''' Answer-mode flag, computed once in Load and read by every later handler.
    ''' </summary>
    Dim astrasp As Boolean = False
    ''' <summary>
    ''' Matched contract entry; the default pair, whose Key is Nothing, means no match, which later
    ''' code tests with IsNothing(myClickAb.Key).
    ''' </summary>
    Dim myClickAb As KeyValuePair(Of String, oAbo)
    Dim myClickAc As oAct
    ''' <summary>
    ''' Local path of the one pending attachment, empty when none; both attachment sides share it,
    ''' so only one file is pending at a time.
    ''' </summary>
    Dim atta As String = ""

    Private Sub Dialog23_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Answering needs an existing record, a stare_tip of at most 2, and res that is empty or
        ' equals the current user name; for example stare_tip 1 with res "" allows it, while
        ' stare_tip 20 leaves the dialog read-only.
        astrasp = myAc.cui > 0 AndAlso myAc.stare_tip <= 2 AndAlso (myAc.res = Form1.pr.myUsername Or myAc.res = "")

        vfirma.Enabled = myAc.cui = 0
        vactivitate.Enabled = myAc.cui = 0
        vsolicitare.Text = myAc.solicitare
        vsolicitare.ReadOnly = myAc.cui <> 0
        vrezolvata.Enabled = astrasp
        vrespinsa.Enabled = astrasp
        vraspuns.Text = myAc.raspuns
        vraspuns.ReadOnly = Not astrasp
        vcontract.Enabled = astrasp
        vcant.Enabled = astrasp
        vcant.Value = 1
        vtarif.Enabled = astrasp
        vtarif.Value = 0
        vmon.Enabled = astrasp
        vmon.SelectedIndex = 0
        vum.Enabled = astrasp
        vum.SelectedIndex = 0
        btnAddFilesSol.Enabled = myAc.cui = 0 Or (myAc.file_sol <> Form1.pr.Object0 AndAlso astrasp)
        btnAddFilesRas.Enabled = astrasp
        btnDelFilesSol.Visible = False
        btnDelFilesRas.Visible = False
        atta = ""

        ' Outside answer mode the lists get only the stored values, so nothing else can be chosen;
        ' in answer mode resolved is preselected instead.
        If Not astrasp Then
            vactivitate.Items.Clear()
            If myAc.activitate <> "" Then
                vactivitate.Items.Add(myAc.activitate)
                vactivitate.SelectedIndex = 0
            End If
            vcontract.Items.Clear()
            If myAc.contract <> "" Then
                vcontract.Items.Add(myAc.contract)
                vcontract.SelectedIndex = 0
            End If
            vcant.Value = myAc.cant
            vtarif.Value = myAc.tarif
            vmon.Text = myAc.mon
            vum.Text = myAc.um
            ' stare_tip 20 or 21 shows as resolved, 22 as rejected.
            vrezolvata.Checked = myAc.stare_tip = 20 Or myAc.stare_tip = 21
            vrespinsa.Checked = myAc.stare_tip = 22
        Else
            vrezolvata.Checked = True
        End If

        ' Only active documents whose _id isn't -1, sorted by firma; each entry is "firma · id",
        ' the format the selection handler parses.
        Dim lcf = Form1.pr.db.GetCollection(Of oCf)("cf").Find(
            Builders(Of oCf).Filter.And(Builders(Of oCf).Filter.Ne(Of Long)("_id", -1),
            Builders(Of oCf).Filter.Eq("activa", True))).Sort(
            Builders(Of oCf).Sort.Ascending("firma")).ToList()

        vfirma.Items.Clear()
        cfs.Clear()
        For Each itm In lcf
            cfs.Add(itm._id, itm)
            vfirma.Items.Add(itm.firma & " · " & itm._id.ToString)
        Next
        ' If entries match both ids, the later one in the list wins; setting Text raises
        ' SelectedIndexChanged, which fills the dependent fields.
        For Each vl In vfirma.Items
            If vl.ToString.EndsWith(" · " & myAc.cui) Or vl.ToString.EndsWith(" · " & cui) Then
                vfirma.Text = vl.ToString
            End If
        Next
        ' Without any active entry the dialog reports the problem and closes; otherwise it falls
        ' back to the first entry.
        If vfirma.Items.Count > 0 Then
            If vfirma.Text = "" Then vfirma.SelectedIndex = 0
        Else
            Form1.pr.probleme("Nicio activitate definită în Modifică Firma!")
            Me.Close()
        End If

        ' A stored attachment, any id other than Object0, turns the button into an opener in every
        ' mode.
        If myAc.file_sol <> Form1.pr.Object0 Then
            btnAddFilesSol.Enabled = True
            btnAddFilesSol.Text = "     Deschide atașament"
            btnAddFilesSol.Image = My.Resources.folder_pg
        End If
        If myAc.file_ras <> Form1.pr.Object0 Then
            btnAddFilesRas.Enabled = True
            btnAddFilesRas.Text = "     Deschide atașament"
            btnAddFilesRas.Image = My.Resources.folder_pg
        End If

        ' The label follows the mode: create, answer with notif set, or answer without it.
        btnTrimite.Enabled = myAc.cui = 0 Or astrasp
        If myAc.cui = 0 Then
            btnTrimite.Text = "Adaugă solicitare"
        ElseIf myAc.notif Then
            btnTrimite.Text = "Trimite răspuns"
        Else
            btnTrimite.Text = "Activitate finalizată"
        End If
    End Sub

    Private Sub vfirma_SelectedIndexChanged(sender As Object, e As EventArgs) Handles vfirma.SelectedIndexChanged
        Dim parts() = vfirma.Text.Split({" · "}, StringSplitOptions.None)
        ' Only text of the form "name · id" is handled; anything else leaves the fields unchanged.
        If parts.Length = 2 Then
            Dim _id As Long = Long.Parse(parts(parts.Length - 1))
            ' Current month as zero-padded "yyyy.MM", so plain string comparison with luna_start
            ' and luna_stop follows chronological order.
            Dim luna_as As String = Date.Today.ToString("yyyy.MM")

            myCf = cfs(_id)
            ' Only the first comma-separated phone number is shown.
            vtel.Text = myCf.tel.Split(","c)(0)
            vrep.Text = myCf.rep

            ' Create mode lists every activity of each contract active this month, or with an
            ' empty luna_stop, as "activity · contract key", sorted, after a blank first entry.
            If myAc.cui = 0 Then
                Dim nme As New List(Of String)
                For Each cnt As KeyValuePair(Of String, oAbo) In myCf.abos
                    If (cnt.Value.luna_start <= luna_as AndAlso cnt.Value.luna_stop >= luna_as) Or cnt.Value.luna_stop = "" Then
                        For Each ac As oAct In cnt.Value.acts
                            nme.Add(ac.nume & " · " & cnt.Key)
                        Next
                    End If
                Next
                nme.Sort()
                vactivitate.Items.Clear()
                vactivitate.Items.Add("")
                vactivitate.Items.AddRange(nme.ToArray)
                vactivitate.Text = ""

            Else
                ' For an existing record the same "activity · contract" text is rebuilt and the
                ' activity handler is called directly, so the contract and rate fields are
                ' resolved without a user click.
                If myAc.activitate <> "" Then
                    Dim pos As String = myAc.activitate & " · " & myAc.contract
                    If Not vactivitate.Items.Contains(pos) Then
                        vactivitate.Items.Add(pos)
                    End If
                    vactivitate.Text = pos
                    vactivitate_Changed(vactivitate, EventArgs.Empty)
                End If
            End If
        End If
    End Sub

    Private Sub vactivitate_Changed(sender As Object, e As EventArgs) Handles vactivitate.SelectedIndexChanged, vactivitate.TextChanged
        ' Acts only in create or answer mode once a firm is chosen; because TextChanged is handled
        ' too, it also runs on every typed character.
        If Not ((myAc.cui = 0 Or astrasp) And Not IsNothing(myCf)) Then Exit Sub

        Dim parts() = vactivitate.Text.Split({" · "}, StringSplitOptions.None)

        ' Dependent fields are reset before matching, so an activity that no longer matches leaves
        ' no stale contract or rate behind.
        vcontract.Enabled = False
        vcant.Enabled = astrasp
        vtarif.Enabled = astrasp
        vtarif.Value = 0
        vmon.Enabled = astrasp
        vmon.SelectedIndex = 0
        vum.Enabled = astrasp
        vum.SelectedIndex = 0

        vcontract.Items.Clear()
        myClickAb = Nothing
        myClickAc = Nothing

        ' parts(1) must equal a contract key and parts(0) an activity name; a full match fixes the
        ' currency and unit, and keeps tarif editable only in answer mode when the stored val is
        ' 0.
        If parts.Length = 2 Then
            For Each cnt As KeyValuePair(Of String, oAbo) In myCf.abos
                If parts(1) = cnt.Key Then
                    myClickAb = cnt
                    vcontract.Items.Add(cnt.Value.nume & " · " & cnt.Key)
                    vcontract.SelectedIndex = 0
                    For Each ac As oAct In cnt.Value.acts
                        If parts(0) = ac.nume Then
                            myClickAc = ac
                            vtarif.Value = ac.val
                            vtarif.Enabled = astrasp AndAlso ac.val = 0
                            vmon.Text = ac.mon
                            vmon.Enabled = False
                            vum.Text = ac.um
                            vum.Enabled = False
                        End If
                    Next
                End If
            Next
        End If

        ' In answer mode with no contract matched, every contract of the firm is offered for
        ' manual choice; if the firm has none, quantity and rate fields are locked.
        If astrasp AndAlso IsNothing(myClickAb.Key) Then
            If myCf.abos.Count > 0 Then
                For Each cnt In myCf.abos
                    vcontract.Items.Add(cnt.Value.nume & " · " & cnt.Key)
                Next
                vcontract.Enabled = True
                vcontract.SelectedIndex = 0
            Else
                vcant.Enabled = False
                vtarif.Enabled = False
                vmon.Enabled = False
                vum.Enabled = False
            End If
        End If
        ' Typed text matching no activity becomes a new activity carrying only that name, so a
        ' free-form request can still be sent; Split always returns at least one element, so
        ' parts(0) exists.
        If IsNothing(myClickAc) AndAlso parts(0) <> "" Then
            myClickAc = New oAct With {.nume = parts(0)}
        End If
    End Sub

    Private Sub vcontract_SelectedIndexChanged(sender As Object, e As EventArgs) Handles vcontract.SelectedIndexChanged
        If Not ((myAc.cui = 0 Or astrasp) And Not IsNothing(myCf)) Then Exit Sub

        ' Re-resolves myClickAb from the chosen "name · key" entry; the answer path stores it as
        ' contract and furnizor.
        Dim parts() = vcontract.Text.Split({" · "}, StringSplitOptions.None)

        myClickAb = Nothing
        If parts.Length = 2 Then
            For Each cnt As KeyValuePair(Of String, oAbo) In myCf.abos
                If parts(1) = cnt.Key Then
                    myClickAb = cnt
                End If
            Next
        End If
    End Sub

    Private Sub vcant_ValueChanged(sender As Object, e As EventArgs) Handles vcant.ValueChanged
        ' Negative quantities are shown in red.
        vcant.ForeColor = If(vcant.Value < 0, Color.Red, Color.Black)
    End Sub

    Private Sub fc_DragDrop(sender As Object, e As DragEventArgs) Handles MyBase.DragDrop
        If Not ((myAc.cui = 0 Or astrasp) And Not IsNothing(myCf)) Then Exit Sub

        Dim aa As New List(Of String)   ' aa - array with attachments files
        Try
            ' If the data isn't a file list, the exception is swallowed and aa stays empty, so
            ' nothing is attached.
            aa.AddRange(e.Data.GetData(DataFormats.FileDrop))
        Catch ex As Exception

        End Try
        fistart.Text = "Se încarcă fișierele"
        ' A single dropped .zip is attached as it is, as in the file dialog. Anything else is
        ' zipped first.
        If aa.Count = 1 AndAlso IO.Path.GetExtension(aa(0)).ToLower() = ".zip" Then
            attach(aa(0))
        ElseIf aa.Count > 0 Then
            attazip(aa)
        End If

        ' Hides the drop hint shown by DragEnter.
        fistart.Visible = False
    End Sub

    Private Sub fc_DragEnter(sender As Object, e As DragEventArgs) Handles MyBase.DragEnter
        If Not ((myAc.cui = 0 Or astrasp) And Not IsNothing(myCf)) Then Exit Sub

        ' The copy effect and hint appear only when file-drop data is actually present.
        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso Not IsNothing(e.Data.GetData(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
            fistart.Text = "Copiați fișierele aici"
            fistart.Visible = True
        End If
    End Sub

    Private Sub fc_DragLeave(sender As Object, e As EventArgs) Handles MyBase.DragLeave
        fistart.Visible = False
    End Sub

    Private Sub btnAddFilesSol_Click(sender As Object, e As EventArgs) Handles btnAddFilesSol.Click
        ' A stored attachment is passed to openfileObjectId with a name built from the record _id;
        ' otherwise a new file is picked.
        If myAc.file_sol <> Form1.pr.Object0 Then
            Form1.pr.openfileObjectId(myAc.file_sol, "solicitare_" & myAc._id.ToString & ".zip")
        Else
            attaform()
        End If
    End Sub

    Private Sub btnAddFilesRas_Click(sender As Object, e As EventArgs) Handles btnAddFilesRas.Click
        If myAc.file_ras <> Form1.pr.Object0 Then
            Form1.pr.openfileObjectId(myAc.file_ras, "raspuns_" & myAc._id.ToString & ".zip")
        Else
            attaform()
        End If
    End Sub

    Private Sub attaform()
        ' With a file already pending, the button opens that local file; otherwise a multi-select
        ' dialog applies the same single-zip rule as drag-drop.
        If atta = "" Then
            Dim myD As New OpenFileDialog With {.Title = "Adaugă atașamente", .Filter = "Orice fișiere|*.*", .Multiselect = True}
            If myD.ShowDialog = DialogResult.OK Then
                Dim aa As New List(Of String)   ' aa - array with attachments files
                aa.AddRange(myD.FileNames)
                If aa.Count = 1 AndAlso IO.Path.GetExtension(aa(0)).ToLower() = ".zip" Then
                    attach(aa(0))
                ElseIf aa.Count > 0 Then
                    attazip(aa)
                End If
            End If
        Else
            Process.Start(atta)
        End If
    End Sub

    Private Sub attach(f As String)
        ' Size in MiB, rounded to two decimals: 5,767,168 bytes / 1,048,576 = 5.50, accepted.
        ' Anything above 10 is refused and atta keeps its previous value.
        Dim MOne As Double = Math.Round(((New FileInfo(f)).Length / (1024 ^ 2)), 2)
        Dim ext As String = IO.Path.GetExtension(f).ToLower()
        If MOne > 10 Then
            Form1.pr.probleme("Dimensiunea fișierului (" & MOne.ToString("0.00") & "MB) depășește limita de 10MB")
        Else
            atta = f
            ' The file belongs to the request side in create mode and to the answer side
            ' otherwise.
            If myAc.cui = 0 Then
                btnAddFilesSol.Image = My.Resources.folder_pg
                btnAddFilesSol.Text = "      Atașament " & MOne.ToString("0.00") & "MB"
                btnDelFilesSol.Visible = True
            Else
                btnAddFilesRas.Image = My.Resources.folder_pg
                btnAddFilesRas.Text = "      Atașament " & MOne.ToString("0.00") & "MB"
                btnDelFilesRas.Visible = True
            End If
        End If
    End Sub

    Private Sub attazip(ff As List(Of String))
        Using archive = ZipArchive.Create
            ' Each file is read fully into memory and stored under its bare file name, without
            ' folders.
            For Each f In ff
                Dim stream = New MemoryStream(File.ReadAllBytes(f))
                archive.AddEntry(Path.GetFileName(f), stream)
            Next

            If archive.Entries.Count > 0 Then
                ' The zip gets a fresh ObjectId name under AppData's temp folder and then passes
                ' through attach, so the 10MB limit applies to the compressed size.
                Dim fa As String = Form1.pr.AppData & "temp/" & ObjectId.GenerateNewId.ToString & ".zip"
                Dim fs As New System.IO.FileStream(fa, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                archive.SaveTo(fs)
                fs.Close()
                attach(fa)
            End If
        End Using
    End Sub

    Private Sub btndel_Click(sender As Object, e As EventArgs) Handles btnDelFilesRas.Click, btnDelFilesSol.Click
        ' Only files under AppData, which is where generated zips are written, are deleted; a .zip
        ' the user picked directly stays on disk.
        If atta.StartsWith(Form1.pr.AppData) Then
            Try
                File.Delete(atta)
            Catch ex As Exception
            End Try
        End If
        atta = ""
        If myAc.cui = 0 Then
            btnAddFilesSol.Image = Nothing
            btnAddFilesSol.Text = "     Atașează fișiere"
            btnDelFilesSol.Visible = False
        Else
            btnAddFilesRas.Image = Nothing
            btnAddFilesRas.Text = "     Atașează fișiere"
            btnDelFilesRas.Visible = False
        End If
    End Sub

    Private Sub btnTrimite_Click(sender As Object, e As EventArgs) Handles btnTrimite.Click
        Dim coll_ac As IMongoCollection(Of oAc) = Form1.pr.db.GetCollection(Of oAc)("ac")

        ' Disabled to block a second submission; it is re-enabled only when validation fails.
        btnTrimite.Enabled = False
        If myAc.cui = 0 Then
            ' Create mode needs a firm and an activity, which may be the free-form one.
            If IsNothing(myCf) Or IsNothing(myClickAc) Then
                Form1.pr.probleme("Firmă / Activitate neselectată!")
                btnTrimite.Enabled = True
                Exit Sub
            Else
                ' lac - solicitare noua
                With myAc
                    ._id = ObjectId.GenerateNewId
                    .cui = myCf._id
                    .firma = myCf.firma
                    ' prioritate is 1 when the activity's val is zero or negative, 0 otherwise.
                    .prioritate = If(myClickAc.val <= 0, 1, 0)
                    .activitate = myClickAc.nume
                    If Not IsNothing(myClickAb.Key) Then .contract = myClickAb.Key
                    .tarif = vtarif.Value
                    .mon = vmon.Text
                    .um = vum.Text
                    .res = myCf.res
                    ' time_start is set seven days ahead of now.
                    .time_start = Date.Now.AddDays(7)
                    .solicitare = vsolicitare.Text
                    .stare_text = "Nouă"
                    .notif = True
                    .usn = Form1.pr.myUsername

                    ' The pending file is uploaded to GridFS under a generated name, and the
                    ' returned id is stored in file_sol.
                    If atta <> "" Then
                        Using f As FileStream = New FileStream(atta, FileMode.Open, FileAccess.Read)
                            Dim bucket As GridFSBucket = New GridFSBucket(Form1.pr.db)
                            .file_sol = bucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_solicitare.zip", f)
                            f.Close()
                        End Using
                    End If

                    ' With a matched contract, the activity is removed and re-added with ult_luna
                    ' set to this month, then the whole cf document is replaced by _id.
                    If Not IsNothing(myClickAb.Key) Then
                        myCf.abos(myClickAb.Key).acts.Remove(myClickAc)
                        myClickAc.ult_luna = Date.Today.ToString("yyyy.MM")
                        myCf.abos(myClickAb.Key).acts.Add(myClickAc)
                        Form1.pr.db.GetCollection(Of oCf)("cf").ReplaceOne(Builders(Of oCf).Filter.Eq("_id", myCf._id), myCf)
                    End If

                End With
            End If

            ' The record received a new _id above, so this inserts a new document.
            coll_ac.InsertOne(myAc)
        Else
            If astrasp Then
                If IsNothing(myCf) Then
                    Form1.pr.probleme("Firmă neselectată!")
                    btnTrimite.Enabled = True
                    Exit Sub
                Else
                    ' lac - raspuns solicitare
                    With myAc
                        ' Contract and furnizor are overwritten only when a contract was resolved.
                        If Not IsNothing(myClickAb.Key) Then
                            .contract = myClickAb.Key
                            .furnizor = myClickAb.Value.furnizor
                        End If
                        ' Answering sets prioritate 3, stamps data_final, clears time_start and
                        ' makes the current user the res.
                        .prioritate = 3
                        .data_final = Date.Now
                        .time_start = Nothing
                        .res = Form1.pr.myUsername
                        .raspuns = vraspuns.Text
                        .cant = vcant.Value
                        .tarif = vtarif.Value
                        .mon = vmon.Text
                        .um = vum.Text

                        ' The answer file goes to file_ras, so any file_sol stays untouched.
                        If atta <> "" Then
                            Using f As FileStream = New FileStream(atta, FileMode.Open, FileAccess.Read)
                                Dim bucket As GridFSBucket = New GridFSBucket(Form1.pr.db)
                                .file_ras = bucket.UploadFromStream(ObjectId.GenerateNewId.ToString & "_raspuns.zip", f)
                                f.Close()
                            End Using
                        End If

                        ' Resolved with a positive cant × tarif gives 21 (2 × 50 = 100); resolved
                        ' with 1 × 0 gives 20; not resolved gives 22 whatever the amounts.
                        If vrezolvata.Checked Then
                            If (.cant * .tarif) > 0 Then
                                .stare_tip = 21
                                .stare_text = "Finalizată, de facturat"
                            Else
                                .stare_tip = 20
                                .stare_text = "Finalizată"
                            End If
                        Else
                            .stare_tip = 22
                            .stare_text = "Respinsă"
                        End If
                        ' The email fields are reset to Object0 and 0 on every answer.
                        .email_ac_id = Form1.pr.Object0
                        .email_ac_stare = 0
                    End With
                End If

                ' The whole record is replaced by _id, and only in answer mode; Load disables the
                ' button in every other case.
                coll_ac.ReplaceOne(Builders(Of oAc).Filter.Eq("_id", myAc._id), myAc)
            End If
        End If
        ' Reached only after a successful write, since validation failures exit earlier.
        btnTrimite.Text = "Salvat"
        Me.Close()
    End Sub
End Class
