' Approves invoice records for one company, kept in the MongoDB collection "fa". On load it
' gathers records with myFa's cui and stare_tip 1 and proposes a starting invoice number. The user
' then approves only myFa or every gathered record. The click handler validates the number field,
' locks the inputs and starts a BackgroundWorker whose aprob_bw can renumber each record
' (rewriting cbc:ID in its GridFS-stored XML) and moves it to stare_tip 2. Completion reports any
' error through Form1.pr and closes the dialog.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Public Class Dialog24
    Public myFa As proces.oFa
    ''' <summary>
    ''' Filled in Load and cut down to myFa alone by the single-approval button; aprob_bw walks this
    ''' list, so its contents decide what gets approved.
    ''' </summary>
    Dim fas As List(Of proces.oFa)
    Private Sub Dialog24_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim fid As String = ""
        ' Starting at Long.MaxValue lets the first parsed value win; after that the loop keeps the
        ' smallest candidate.
        Dim maxfid As Long = Long.MaxValue

        Dim flds As IMongoCollection(Of proces.oFa) = Form1.pr.db.GetCollection(Of proces.oFa)("fa")
        fas = flds.Find(Builders(Of proces.oFa).Filter.And(
                                                        Builders(Of proces.oFa).Filter.Eq("cui", myFa.cui),
                                                        Builders(Of proces.oFa).Filter.Eq("stare_tip", 1)
                                                        )).ToList
        For Each fl As proces.oFa In fas
            ' Takes the rightmost digit run. For example, "F12" and "F7" give 13 and 8, so 8 is
            ' kept and fid becomes "F7", the id itself rather than the incremented number. If no
            ' fact_id has digits, fid stays empty.
            Dim m As Match = Regex.Match(fl.fact_id, "\d+", RegexOptions.RightToLeft)
            If m.Success Then
                Dim i As Long = Long.Parse(m.Groups(0).Captures(0).Value) + 1
                If i < maxfid Then
                    maxfid = i
                    fid = fl.fact_id
                End If
            End If
        Next
        Text = "IxveBex - Aprobă facturi " & myFa.firma
        Me.fid.Text = fid
        oldfid = Me.fid.Text
        btnaproba.Text &= myFa.fact_id
        btnaprobatoate.Text &= fas.Count & " facturi"
    End Sub
    ''' <summary>
    ''' As an event handler it updates the warning icon, and btnaproba_Click also calls it directly
    ''' to decide whether to proceed. Only fid with renumbering on is checked, and it needs at least
    ''' one digit. The icon is the control named "v" plus the sender's name, and it is ignored
    ''' unless exactly one such control is found.
    ''' </summary>
    Private Function fld_TextChanged(sender As Object, e As EventArgs) Handles fid.TextChanged, chnum.CheckedChanged
        Dim v As Boolean = True
        Dim sn As Object = sender.Name
        Dim st As String = sender.Text
        If sn = "fid" AndAlso Me.chnum.Checked Then
            Dim re As New Regex("\d+")
            v = re.IsMatch(st)
        End If
        Dim vfld() As Control = Me.Controls.Find("v" & sn, True)
        If vfld.Length = 1 Then
            DirectCast(vfld(0), PictureBox).Visible = Not v
        End If
        Return v
    End Function
    Private Sub vfld_MouseHover(sender As Object, e As EventArgs) Handles vfid.MouseHover
        ToolTip1.AutoPopDelay = 15000
        ' The tooltip text comes from the icon's Tag and stays up for 15 seconds.
        ToolTip1.SetToolTip(sender, sender.Tag)
    End Sub
    Dim oldfid = ""
    Private Sub btnaproba_Click(sender As Object, e As EventArgs) Handles btnaproba.Click, btnaprobatoate.Click
        If fld_TextChanged(Me.fid, EventArgs.Empty) Then
            If sender.Name = "btnaproba" Then
                fas.Clear()
                fas.Add(myFa)
            End If
            ' The inputs are never re-enabled, because aprob_ready closes the form.
            Me.btnaproba.Enabled = False
            Me.btnaprobatoate.Enabled = False
            Me.chnum.Enabled = False
            Me.fid.Enabled = False

            Me.pgr.Visible = True
            bgw = New BackgroundWorker
            AddHandler bgw.DoWork, AddressOf aprob_bw
            AddHandler bgw.RunWorkerCompleted, AddressOf aprob_ready
            AddHandler bgw.ProgressChanged, AddressOf aprob_ProgressChanged
            bgw.WorkerReportsProgress = True
            bgw.WorkerSupportsCancellation = True
            ' aprob_bw uses Form1.pr, passed here, for all database and GridFS access.
            bgw.RunWorkerAsync(Form1.pr)
            Return
        Else
            Return
        End If

    End Sub
    Private bgw As BackgroundWorker
    Public Sub aprob_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Me.pgr.Value = CInt(e.ProgressPercentage)
    End Sub
    Private Sub aprob_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        'CleanUp On Form
        Me.pgr.Visible = False
        ' The dialog closes either way, so a failure part-way leaves the records already processed
        ' saved.
        If e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
        End If
        Me.Close()
    End Sub
    Private Sub chnum_CheckedChanged(sender As Object, e As EventArgs) Handles chnum.CheckedChanged
        fid.Enabled = chnum.Checked
    End Sub
    Private Sub aprob_bw(sender As Object, e As DoWorkEventArgs)
        Me.bgw.ReportProgress(0)
        Dim pr As proces = e.Argument
        Dim origfid As String = Me.fid.Text
        Dim fidnum As String = ""
        Dim newfid As String = origfid
        Dim baseid As Long = 0
        Dim loc As Integer = 0
        Dim ii As Integer = 0
        ' If the typed id has no digits, the worker returns before touching any record.
        If Me.chnum.Checked Then
            Dim m As Match = Regex.Match(origfid, "\d+", RegexOptions.RightToLeft)
            If Not m.Success Then
                Exit Sub
            End If
            fidnum = m.Groups(0).Captures(0).Value
            baseid = Long.Parse(fidnum)
            loc = origfid.LastIndexOf(fidnum)
        End If
        For Each fa As proces.oFa In fas
            If Me.chnum.Checked Then
                Dim doc As New XmlDocument
                Dim fs As New GridFSBucket(pr.db)
                Using ms As New MemoryStream
                    fs.DownloadToStream(fa.file_XML, ms)
                    ms.Position = 0
                    doc.Load(ms)
                End Using

                Dim root As XmlElement = doc.DocumentElement
                Dim nt As New XmlNamespaceManager(doc.NameTable)
                Dim rootname As String = root.Name.ToLower
                nt.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
                nt.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
                ' Only the root-level cbc:ID is rewritten, and the first record gets the typed id
                ' unchanged.
                Dim znd As XmlNode = root.SelectSingleNode("cbc:ID", nt)
                znd.InnerText = newfid

                Using ms As New MemoryStream
                    ' The XML is written back as UTF-8 without a byte-order mark, indented.
                    Dim xws As New XmlWriterSettings() With {
                            .Encoding = New UTF8Encoding(False),
                            .Indent = True
                        }
                    Using xw As XmlWriter = XmlWriter.Create(ms, xws)
                        doc.WriteTo(xw)
                    End Using
                    ms.Position = 0
                    ' The new file is uploaded before the old one is deleted, and the record then
                    ' points to the new file.
                    Dim oldXml = fa.file_XML
                    fa.file_XML = fs.UploadFromStream(fa._id.ToString & "_fact.xml", ms)
                    fs.Delete(oldXml)
                    fa.file_hash = pr.gethash(ms)
                End Using


                fa.fact_id = newfid
                baseid += 1
                ' The digit run is replaced in place. For example, "FA-0099" gives loc 3 and
                ' baseid 99, so the records get "FA-0099", "FA-100", "FA-101", because the Long is
                ' inserted without leading zeros.
                newfid = origfid.Remove(loc, fidnum.Length).Insert(loc, baseid)
            End If
            ' Each record, renumbered or not, moves to stare_tip 2 with time_stop one day ahead.
            ' The whole document is then replaced, matched on _id.
            fa.stare_text = "Așteaptă verificarea"
            fa.stare_tip = 2
            fa.time_stop = DateTime.Now().AddDays(1)
            pr.db.GetCollection(Of proces.oFa)("fa").ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", fa._id), fa)
            ii += 1
            ' Reports percent done; for example, 1 of 3 gives CInt(33.3) = 33.
            Me.bgw.ReportProgress(CInt(ii / Me.fas.Count * 100))
        Next
    End Sub
End Class
