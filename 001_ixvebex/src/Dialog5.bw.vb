Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the worker thread and reverses exportPDF_bw. e.Argument is {proces, oSy}, and
    ''' sy.ie_folder is the folder picked in btnimportPDF_Click. Every PDF under it is sorted: a PDF
    ''' with a .spv file beside it is an SPV message, a PDF with the ANAF receipt text is a receipt,
    ''' and any other PDF is a declaration. A declaration and a receipt pair up when they lie in the
    ''' same folder and their names are equal up to the last "_", as the export templates write
    ''' them ("... {UID}_Declaratie" / "... {UID}_Recipisa"). Each progress report is the status
    ''' text followed by the nine counters n1..n9, and e.Result is the error text, "" when none.
    ''' </summary>
    Private Sub importPDF_bw(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim pr As proces = e.Argument(0)
        Dim sy As proces.oSy = e.Argument(1)

        Dim n1 As Integer = 0 ' fișiere PDF găsite
        Dim n2 As Integer = 0 ' declarații găsite
        Dim n3 As Integer = 0 ' recipise găsite
        Dim n4 As Integer = 0 ' perechi găsite
        Dim n5 As Integer = 0 ' perechi distincte
        Dim n6 As Integer = 0 ' perechi importate
        Dim n7 As Integer = 0 ' fișiere SPV găsite
        Dim n8 As Integer = 0 ' fișiere SPV distincte
        Dim n9 As Integer = 0 ' fișiere SPV importate
        Dim emesg As String = ""
        bgw.ReportProgress(0, {"Căutare...", n1, n2, n3, n4, n5, n6, n7, n8, n9})

        Dim bucket As New GridFSBucket(pr.db)
        Dim colDe As IMongoCollection(Of proces.oDe) = pr.db.GetCollection(Of proces.oDe)("de")
        Dim colSp As IMongoCollection(Of proces.oSp) = pr.db.GetCollection(Of proces.oSp)("sp")
        Dim colCf As IMongoCollection(Of proces.oCf) = pr.db.GetCollection(Of proces.oCf)("cf")

        ' ie_tip 0 imports every type, 1 only declarations, 2 only SPV messages.
        Dim cuDe As Boolean = sy.ie_tip = 0 Or sy.ie_tip = 1
        Dim cuSp As Boolean = sy.ie_tip = 0 Or sy.ie_tip = 2

        Dim fisiere As String() = {}
        Try
            fisiere = System.IO.Directory.GetFiles(sy.ie_folder, "*.pdf", System.IO.SearchOption.AllDirectories)
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try

        ' key = folder | name up to the last "_"; value = {declaration, receipt}
        Dim perechi As New Dictionary(Of String, String())
        Dim spvs As New List(Of String)
        For Each f As String In fisiere
            n1 += 1
            Dim nume As String = System.IO.Path.GetFileNameWithoutExtension(f)
            ' The side files of a declaration (".edit.pdf", ".vtva.pdf") are not imported.
            If nume.ToLower.EndsWith(".edit") Or nume.ToLower.EndsWith(".vtva") Then Continue For
            If System.IO.File.Exists(f.Substring(0, f.Length - 3) & "spv") Then
                If cuSp Then n7 += 1 : spvs.Add(f)
            ElseIf cuDe Then
                Dim text As String = ""
                Try
                    Dim rd As New PdfReader(f)
                    For pg As Integer = 1 To Math.Min(2, rd.NumberOfPages)
                        text &= PdfTextExtractor.GetTextFromPage(rd, pg, New LocationTextExtractionStrategy) & Environment.NewLine
                    Next
                    rd.Close()
                Catch ex As Exception
                    emesg &= " " & ex.Message & " (" & f & ")"
                    Continue For
                End Try
                Dim cheie As String = System.IO.Path.GetDirectoryName(f) & "|" & If(nume.LastIndexOf("_") > 0, nume.Substring(0, nume.LastIndexOf("_")), nume)
                If Not perechi.ContainsKey(cheie) Then perechi.Add(cheie, {"", ""})
                ' The same test analyse_de uses to recognise an ANAF receipt.
                If text.Contains("Index ") AndAlso text.Contains("i depus ") Then
                    n3 += 1
                    perechi(cheie)(1) = f
                Else
                    n2 += 1
                    perechi(cheie)(0) = f
                End If
            End If
            bgw.ReportProgress(0, {"Căutare...", n1, n2, n3, n4, n5, n6, n7, n8, n9})
            If bgw.CancellationPending Then e.Cancel = True : Exit Sub
        Next

        'declaratii + recipise
        Dim vazute As New List(Of Long)
        For Each kv As KeyValuePair(Of String, String()) In perechi
            If kv.Value(0) = "" Or kv.Value(1) = "" Then Continue For
            n4 += 1
            bgw.ReportProgress(0, {"Import...", n1, n2, n3, n4, n5, n6, n7, n8, n9})
            Try
                ' The receipt is read first through the program's own analysis, which fills index,
                ' date, type, period and CUI and moves the upload to file_recip.
                Dim rc As New proces.oDe With {._id = ObjectId.GenerateNewId, .filename = System.IO.Path.GetFileNameWithoutExtension(kv.Value(1)), .usn = pr.myUsername}
                Using fs As New System.IO.FileStream(kv.Value(1), System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    rc.file_PDF = bucket.UploadFromStream(rc._id.ToString & "_recip.pdf", fs)
                    fs.Close()
                End Using
                pr.analyse_de(rc)
                Dim idrecip As ObjectId = If(rc.file_recip <> pr.Object0, rc.file_recip, rc.file_PDF)
                Dim bun As Boolean = rc.stare_tip <> 10 AndAlso rc.recip_id > 0
                If Not bun Then emesg &= " " & rc.stare_text & " (" & kv.Value(1) & ")"
                ' The same selection as the export: months, CIFs and the receipt day.
                If bun Then bun = (rc.luna >= sy.ie_luna_start Or sy.ie_luna_start = "") AndAlso (rc.luna <= sy.ie_luna_stop Or sy.ie_luna_stop = "") AndAlso
                    (sy.ie_cifs.Count = 0 OrElse sy.ie_cifs.Contains(rc.cui)) AndAlso (sy.ie_data = Nothing OrElse rc.recip_data.toRomanianTime.Date = sy.ie_data.Date)
                ' A receipt index already in the database, or seen earlier in this folder, is not
                ' imported again.
                If bun Then bun = Not vazute.Contains(rc.recip_id) AndAlso colDe.CountDocuments(Builders(Of proces.oDe).Filter.Eq(Of Long)("recip_id", rc.recip_id)) = 0
                If Not bun Then
                    bucket.Delete(idrecip)
                    Continue For
                End If
                vazute.Add(rc.recip_id)
                n5 += 1

                ' The declaration is analysed as already filed (stare 20), so it fills type,
                ' period, payments and its XML files without entering the signing workflow.
                Dim de As New proces.oDe With {._id = ObjectId.GenerateNewId, .filename = System.IO.Path.GetFileNameWithoutExtension(kv.Value(0)), .usn = pr.myUsername, .stare_tip = 20}
                Using fs As New System.IO.FileStream(kv.Value(0), System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    de.file_PDF = bucket.UploadFromStream(de._id.ToString & "_decl.pdf", fs)
                    fs.Close()
                End Using
                pr.analyse_de(de)
                If de.stare_tip = 10 Or de.tip = "---" Or de.tip = "SIGN" Or de.file_PDF = pr.Object0 Then
                    ' Not readable as a declaration: the record keeps the receipt's data and the
                    ' PDF as it is.
                    If de.file_PDF = pr.Object0 Then
                        Using fs As New System.IO.FileStream(kv.Value(0), System.IO.FileMode.Open, System.IO.FileAccess.Read)
                            de.file_PDF = bucket.UploadFromStream(de._id.ToString & "_decl.pdf", fs)
                            fs.Close()
                        End Using
                    End If
                    de.tip = rc.tip : de.cui = rc.cui : de.luna = rc.luna : de.firma = rc.firma
                    de.stare_tip = rc.stare_tip : de.stare_text = rc.stare_text
                ElseIf de.cui <> rc.cui Or de.tip <> rc.tip Then
                    de.stare_tip = 32
                    de.stare_text = "Recipisa nu coincide cu declarația"
                Else
                    de.stare_tip = rc.stare_tip
                    de.stare_text = rc.stare_text
                    If rc.luna <> "" AndAlso rc.luna <> "????.??" Then de.luna = rc.luna
                End If
                de.file_recip = idrecip
                de.recip_id = rc.recip_id
                de.recip_data = rc.recip_data
                de.rect = rc.rect
                de.time_start = Nothing
                ' OK receipts never expire, as in analyse_de.
                If de.stare_tip = 20 Or de.stare_tip = 21 Then de.time_stop = Nothing Else de.time_stop = Date.Now.AddDays(30)
                colDe.InsertOne(de)
                n6 += 1
            Catch ex As Exception
                emesg &= " " & ex.Message & " (" & kv.Value(0) & ")"
            End Try
            bgw.ReportProgress(0, {"Import...", n1, n2, n3, n4, n5, n6, n7, n8, n9})
            If bgw.CancellationPending Then e.Cancel = True : Exit Sub
        Next

        'mesaje SPV, citite ca in upload_files
        Dim vazuteSp As New List(Of Long)
        For Each f As String In spvs
            Try
                Dim y As Object = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(System.IO.File.ReadAllText(f.Substring(0, f.Length - 3) & "spv"))
                Dim oRec As New proces.oSp With {._id = ObjectId.GenerateNewId(), .firma = "?", .stare_tip = 20, .stare_text = "Mesaj OK", .usn = pr.myUsername}
                If y.containskey("id") Then oRec.anafId = Long.Parse(y("id"))
                If y.containskey("data_creare") Then oRec.data = Date.ParseExact(y("data_creare").ToString.Substring(0, 10), "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Dim zi As Date = oRec.data
                oRec.data = TimeZoneInfo.ConvertTime(oRec.data, pr.ROtime, TimeZoneInfo.Utc)
                If y.containskey("detalii") Then oRec.detalii = y("detalii").ToString
                If y.containskey("cif") Then oRec.cui = Long.Parse(y("cif"))
                If y.containskey("id_solicitare") Then oRec.solicitare = y("id_solicitare").ToString
                If y.containskey("tip") Then oRec.tip = y("tip").ToString
                Dim luna As String = zi.ToString("yyyy.MM")
                Dim bun As Boolean = (luna >= sy.ie_luna_start Or sy.ie_luna_start = "") AndAlso (luna <= sy.ie_luna_stop Or sy.ie_luna_stop = "") AndAlso
                    (sy.ie_cifs.Count = 0 OrElse sy.ie_cifs.Contains(oRec.cui)) AndAlso (sy.ie_data = Nothing OrElse zi.Date = sy.ie_data.Date)
                ' A message already in the database, by its ANAF id, is not imported again.
                If bun AndAlso oRec.anafId > 0 Then bun = Not vazuteSp.Contains(oRec.anafId) AndAlso colSp.CountDocuments(Builders(Of proces.oSp).Filter.Eq(Of Long)("anafId", oRec.anafId)) = 0
                If bun Then
                    vazuteSp.Add(oRec.anafId)
                    n8 += 1
                    Dim cf = colCf.Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", oRec.cui)).FirstOrDefault
                    If Not IsNothing(cf) Then oRec.firma = cf.firma
                    Using fs As New System.IO.FileStream(f, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        oRec.file_PDF = bucket.UploadFromStream(oRec._id.ToString() & "_spv.pdf", fs)
                        fs.Close()
                    End Using
                    colSp.InsertOne(oRec)
                    n9 += 1
                End If
            Catch ex As Exception
                emesg &= " " & ex.Message & " (" & f & ")"
            End Try
            bgw.ReportProgress(0, {"Import...", n1, n2, n3, n4, n5, n6, n7, n8, n9})
            If bgw.CancellationPending Then e.Cancel = True : Exit Sub
        Next

        Dim one As New proces.oLg With {._id = ObjectId.GenerateNewId, .data = DateTime.Now, .cat = "FileSystem", .tip = 20, .des = "Import manual: " & n6 & " declarații, " & n9 & " mesaje SPV", .usn = pr.myUsername}
        pr.db.GetCollection(Of proces.oLg)("lg").InsertOne(one)
        bgw.ReportProgress(0, {"Gata", n1, n2, n3, n4, n5, n6, n7, n8, n9})
        e.Result = emesg.Trim
    End Sub

    ''' <summary>
    ''' Completion of both the manual import and the manual export: the form is unlocked, any error
    ''' is shown, and the main lists are redrawn so the imported records appear. The counts stay
    ''' in firez.
    ''' </summary>
    Private Sub importPDF_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        loading.Visible = False
        GroupManualEx.Enabled = True
        If Not IsNothing(e.Error) Then
            Form1.pr.probleme(e.Error.Message)
        ElseIf Not e.Cancelled AndAlso Not IsNothing(e.Result) AndAlso e.Result.ToString <> "" Then
            Form1.pr.probleme(e.Result.ToString)
        End If
        Form1.showtabel(False)
    End Sub

    ''' <summary>
    ''' Fills the message template grid of tab Mesaje. htm is loaded from mySy.htmsg only when
    ''' empty, so edits made in this dialog survive a refresh; savecf writes htm back to htmsg.
    ''' </summary>
    Public Sub showtabelhtm()
        If htm.Count = 0 Then
            htm = mySy.htmsg
        End If
        For Each r In gridrows(DataGridView1, htm.Select(Function(ht) New Object() {ht.Key, ht.Value.nume, ht.Value.cat}), "ht_id", "htnume", "htcat")
            ' Magenta text marks imp, as in the users grid.
            r.DefaultCellStyle.ForeColor = If(htm(r.Cells("ht_id").Value).imp, Color.Magenta, SystemColors.ControlText)
        Next
        DataGridView1.Sort(DataGridView1.Columns("htnume"), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    ''' <summary>
    ''' Fills the Signer models grid (DataGridView4) from acs, loaded from mySy.acsig only when
    ''' empty; savecf writes acs back to acsig.
    ''' </summary>
    Public Sub showtabelacs()
        If acs.Count = 0 Then
            acs = mySy.acsig
        End If
        gridrows(DataGridView4, acs.Select(Function(ac) New Object() {ac.Key, ac.Value.nume, ac.Value.signkey, ac.Value.emodel}), "ackey", "acnume", "acsign", "acemail")
    End Sub

    ''' <summary>
    ''' Writes one grid row per entry of vals (its values in the columns cols), reusing the rows the
    ''' grid has and removing those left over. Returns the rows written.
    ''' </summary>
    Private Function gridrows(dgv As DataGridView, vals As IEnumerable(Of Object()), ParamArray cols As String()) As List(Of DataGridViewRow)
        Dim l As New List(Of DataGridViewRow)
        Dim pos As Integer = 0
        For Each v In vals
            If pos >= dgv.Rows.Count Then
                dgv.Rows.Add()
            End If
            For c As Integer = 0 To cols.Length - 1
                dgv.Rows(pos).Cells(cols(c)).Value = v(c)
            Next
            l.Add(dgv.Rows(pos))
            pos += 1
        Next
        While dgv.Rows.Count > pos
            dgv.Rows.Remove(dgv.Rows(pos))
        End While
        Return l
    End Function
End Class
