' Loads and saves per-user settings and window layout in an XML file under AppData, and runs the
' startup update check. Certificate filtering leads into a background request to the update
' server, and its parsed reply fills version strings, polling intervals and a clock offset. The
' completion handler acts on a numeric result code carried in an oAu object: it can report a
' failed last update, show a connection message or terminate the process. BackgroundWorker pairs
' also launch the external updater and the document and install steps. MongoDB queries add
' per-certificate counts and server statistics to the update request.
Imports IO = System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Bson.Serialization.IdGenerators
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports System.Threading

Partial Public Class proces


    ''' <summary>
    ''' Read from /belrilix/proxy and written back unchanged on save.
    ''' </summary>
    Private Shared myProxy As String
    ''' <summary>
    ''' Setting /belrilix/hosts: when set (e.g. http://127.0.0.1:8480), web requests go to that
    ''' address with the original host as the first part of the path (see webhost); empty, they go
    ''' to the hosts themselves.
    ''' </summary>
    Private Shared myHosts As String = ""
    Public Shared Function webhost(url As String) As String
        Return If(myHosts = "", url, RegularExpressions.Regex.Replace(url, "^https?://", myHosts.TrimEnd("/"c) & "/"))
    End Function
    ''' <summary>
    ''' Filled from the metr node of the update reply in autoupdate_bw; it stays 0 until a reply
    ''' containing that node arrives.
    ''' </summary>
    Public INTERVAL_ETR As Integer
    ''' <summary>
    ''' This field and the next two hold raw version text from the update reply and are not parsed
    ''' here.
    ''' </summary>
    Public ver_java As String
    Public ver_mongo As String
    Public ver_adobe As String

    ''' <summary>
    ''' Text of the modificari node from the update reply, replaced on each successful check.
    ''' </summary>
    Public myModificari As String

    ''' <summary>
    ''' Restores settings saved by set_save_user. Any exception, such as malformed XML or a
    ''' non-numeric attribute, ends loading silently at that point, so only the settings read before
    ''' it take effect. A missing file leaves every value unchanged.
    ''' </summary>
    Public Sub set_load_user()
        Dim myFile As String = AppData & "myset.xml"
        If IO.File.Exists(myFile) = False Then Exit Sub
        Dim xml As New System.Xml.XmlDocument
        Try
            xml.Load(myFile)
            Dim rn As System.Xml.XmlNode
            rn = xml.SelectSingleNode("/belrilix/proxy")
            If IsNothing(rn) = False Then myProxy = rn.InnerText
            rn = xml.SelectSingleNode("/belrilix/hosts")
            If IsNothing(rn) = False Then myHosts = rn.InnerText
            rn = xml.SelectSingleNode("/belrilix/mongo")
            If IsNothing(rn) = False Then myMongo = rn.InnerText
            rn = xml.SelectSingleNode("/belrilix/printer")
            If IsNothing(rn) = False Then
                myPrint = rn.InnerText
                Dim at As System.Xml.XmlAttribute = rn.Attributes("server")
                ' The server flag is true only for the exact text "1"; any other value makes it
                ' false.
                If IsNothing(at) = False Then myPrintOnSrv = at.Value = "1"
            End If
            rn = xml.SelectSingleNode("/belrilix/limit")
            If IsNothing(rn) = False Then myLimit = rn.InnerText
            rn = xml.SelectSingleNode("/belrilix/win")
            If IsNothing(rn) = False Then
                Dim na As String = rn.InnerText
                ' Size, position and tab are applied only when the saved state is 0, which is
                ' FormWindowState.Normal. set_save_user writes those attributes only in that
                ' state.
                If na = 0 Then
                    Dim at As System.Xml.XmlAttribute = rn.Attributes("t")
                    ' The check is a string comparison against "5", not a numeric one.
                    If IsNothing(at) = False AndAlso at.Value <= "5" Then Form1.DotNetBarTabcontrol1.SelectedIndex = at.Value
                    Dim aw As System.Xml.XmlAttribute = rn.Attributes("w")
                    Dim ah As System.Xml.XmlAttribute = rn.Attributes("h")
                    Dim ax As System.Xml.XmlAttribute = rn.Attributes("x")
                    Dim ay As System.Xml.XmlAttribute = rn.Attributes("y")
                    If IsNothing(aw) = False AndAlso IsNothing(ah) = False AndAlso IsNothing(ax) = False AndAlso IsNothing(ay) = False Then
                        Form1.Width = aw.Value
                        Form1.Height = ah.Value
                        Form1.Location = New Point(ax.Value, ay.Value)
                    End If
                End If
                ' The state is applied after size and location, so a maximized or minimized window
                ' still keeps its saved normal bounds.
                Form1.WindowState = na
            End If
            Dim xnl As System.Xml.XmlNodeList = xml.SelectNodes("/belrilix/tbl/c")
            For Each an As Object In xnl
                Dim aw As Object = an.Attributes("w")
                Dim av As Object = an.Attributes("v")
                If IsNothing(aw) = False AndAlso IsNothing(av) = False Then
                    ' Passes the column name, its width and a visibility flag that is true when v
                    ' equals 1.
                    tbl_col(an.InnerText, aw.Value, av.Value = 1)
                End If
            Next
            xnl = xml.SelectNodes("/belrilix/fsearch/c")
            ' Both dictionaries are cleared before refilling, so keys missing from the file are
            ' dropped rather than kept from an earlier load.
            Form1.myfsearch.Clear()
            For Each an As Object In xnl
                Dim aw As Object = an.Attributes("w")
                If IsNothing(aw) = False Then
                    Form1.myfsearch.Add(aw.Value.ToString, an.InnerText.ToString)
                End If
            Next
            xnl = xml.SelectNodes("/belrilix/fsort/c")
            Form1.myfsort.Clear()
            For Each an As Object In xnl
                Dim aw As Object = an.Attributes("w")
                Dim av As Object = an.Attributes("v")
                If IsNothing(aw) = False AndAlso IsNothing(av) = False Then
                    Form1.myfsort.Add(aw.Value.ToString, New Form1.oFsort With {.col = an.InnerText.ToString, .ord = av.Value.ToString})
                End If
            Next
            ' Touches the file's timestamp after a load that succeeded.
            IO.File.SetLastWriteTime(myFile, Date.Now)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the whole file on each save. A read-only attribute is cleared first so that the
    ''' writer can open it. Exceptions are swallowed, so a failed save leaves no trace.
    ''' </summary>
    Public Sub set_save_user()
        Dim myFile As String = AppData & "myset.xml"
        Try
            If IO.File.Exists(myFile) Then IO.File.SetAttributes(myFile, IO.FileAttributes.Normal)
            Dim xml As New System.Xml.XmlTextWriter(myFile, System.Text.Encoding.UTF8)
            With xml
                .Formatting = System.Xml.Formatting.Indented
                .WriteStartDocument()
                .WriteStartElement("belrilix", "")
                .WriteElementString("versiune", versiune.ToString)
                .WriteElementString("proxy", myProxy)
                ' The hosts element is written only when a value is set, and load then leaves
                ' myHosts at its empty default.
                If myHosts <> "" Then .WriteElementString("hosts", myHosts)
                .WriteElementString("mongo", myMongo)
                .WriteStartElement("printer", "")
                Dim nr As Integer = 1
                If myPrintOnSrv = False Then nr = 0
                .WriteAttributeString("server", nr)
                .WriteString(myPrint)
                .WriteEndElement()
                .WriteElementString("limit", myLimit)
                .WriteStartElement("win", "")
                ' The Normal state is the same condition under which set_load_user reads these
                ' attributes back.
                If Form1.WindowState = FormWindowState.Normal Then
                    .WriteAttributeString("t", Form1.DotNetBarTabcontrol1.SelectedIndex)
                    .WriteAttributeString("w", Form1.Width)
                    .WriteAttributeString("h", Form1.Height)
                    .WriteAttributeString("x", Form1.Location.X)
                    .WriteAttributeString("y", Form1.Location.Y)
                End If
                .WriteString(Form1.WindowState)
                .WriteEndElement()
                .WriteStartElement("tbl", "")
                For Each dg As DataGridView In {Form1.DataGridView1, Form1.DataGridView2, Form1.DataGridView3, Form1.DataGridView4, Form1.DataGridView5, Form1.DataGridView6}
                    ' Starts at index 1, so the first column of each of the six grids is never
                    ' saved.
                    For i As Integer = 1 To dg.ColumnCount - 1
                        .WriteStartElement("c", "")
                        .WriteAttributeString("w", dg.Columns(i).Width)
                        Dim ni As Integer = 1
                        If dg.Columns(i).Visible = False Then ni = 0
                        .WriteAttributeString("v", ni)
                        .WriteString(dg.Columns(i).Name)
                        .WriteEndElement()
                    Next
                Next
                .WriteEndElement()
                .WriteStartElement("fsearch", "")
                ' The same nine keys are used for search and sort. Entries under any other key are
                ' not persisted.
                For Each k As String In {"de", "fa", "tr", "sp", "ac", "fi", "em", "et", "lg"}
                    ' Skips the placeholder text and empty filters, so only real search terms are
                    ' stored.
                    If Form1.myfsearch.ContainsKey(k) AndAlso Form1.myfsearch(k) <> "Caută..." AndAlso Form1.myfsearch(k) <> "" Then
                        .WriteStartElement("c", "")
                        .WriteAttributeString("w", k)
                        .WriteString(Form1.myfsearch(k))
                        .WriteEndElement()
                    End If
                Next
                .WriteEndElement()
                .WriteStartElement("fsort", "")
                For Each k As String In {"de", "fa", "tr", "sp", "ac", "fi", "em", "et", "lg"}
                    ' A sort with an empty column or an ord of 0 means no sort and is not stored.
                    If Form1.myfsort.ContainsKey(k) AndAlso Form1.myfsort(k).col <> "" AndAlso Form1.myfsort(k).ord <> 0 Then
                        .WriteStartElement("c", "")
                        .WriteAttributeString("w", k)
                        .WriteAttributeString("v", Form1.myfsort(k).ord)
                        .WriteString(Form1.myfsort(k).col)
                        .WriteEndElement()
                    End If
                Next
                .WriteEndElement()
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A tip of 2 also drops cached certificates and the current selection before the update check
    ''' is queued through nextseq.
    ''' </summary>
    Public Sub modp(ByVal tip As Integer)
        modpasiv = tip
        If tip = 2 Then
            csCerts.Clear()
            myCurrentCert = ""
        End If
        nextseq("checkupdate", 100)
    End Sub
    ''' <summary>
    ''' Keeps only certificates whose va flag is set, one per su value. When two share the same su,
    ''' the one with the greater ex wins. csCerts is then emptied, the info text is reset, and the
    ''' background update check starts before start2 runs.
    ''' </summary>
    Public Sub checkupdate()
        myCerts.Clear()
        For Each k As KeyValuePair(Of String, oCert) In csCerts
            If k.Value.va Then
                If Not myCerts.ContainsKey(k.Value.su) Then
                    myCerts.Add(k.Value.su, k.Value)
                Else
                    If myCerts(k.Value.su).ex < k.Value.ex Then myCerts(k.Value.su) = k.Value
                End If
            End If
        Next
        csCerts.Clear()
        myInfobox = ""
        autoupdate()
        start2()
    End Sub
    Public Sub autoupdate(Optional ByVal silent As Boolean = True)
        ' upk is set before the worker starts, and silent mode flags a background check instead of
        ' showing progress.
        upk = 60
        If silent Then
            updbg = True
        Else
            updateprogress("Verifică actualizări")
        End If
        Dim bw As New System.ComponentModel.BackgroundWorker
        AddHandler bw.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf autoupdate_bw)
        AddHandler bw.RunWorkerCompleted, New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf autoupdate_ready)
        ' The oAu object travels to the worker as e.Argument and comes back in e.Result with rez
        ' filled in.
        Dim an As New oAu
        an.silent = silent
        bw.RunWorkerAsync(an)
    End Sub
    Private Sub autoupdate_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim an As oAu = e.Argument
        Dim sfx As String = "N"
        Dim os As String = ""
        ' Both loops walk myCerts in the same order, so the nth entry of sns lines up with the nth
        ' count in cus. For two certificates this gives "&sns=A,B&cus=3,0". Each Substring call
        ' removes the trailing comma.
        If myCerts.Count > 0 Then
            os &= "&sns="
            For Each k As KeyValuePair(Of String, oCert) In myCerts
                os &= k.Value.sn & ","
            Next
            os = os.Substring(0, os.Length - 1)
            Dim mycc = db.GetCollection(Of oCf)("cf")
            os &= "&cus="
            For Each k As KeyValuePair(Of String, oCert) In myCerts
                ' Counts cf documents that are active, have spv true and reference this
                ' certificate key.
                Dim cf As Long = mycc.CountDocuments(Builders(Of oCf).Filter.And(
                                Builders(Of oCf).Filter.Eq("activa", True),
                                Builders(Of oCf).Filter.Eq(Of String)("spv", True),
                                Builders(Of oCf).Filter.Eq("cert", k.Key)
                            ))
                os &= cf & ","
            Next
            os = os.Substring(0, os.Length - 1)
        End If
        If Environment.Is64BitOperatingSystem Then sfx = "Y"

        Try
            Dim q As BsonDocument = New BsonDocument().Add("buildInfo", 1)
            ' A failure here, such as a lost connection, only omits the mg parameter.
            os &= "&mg=" & db.RunCommand(Of BsonDocument)(q).GetElement("version").Value.ToString
        Catch ex As Exception

        End Try
        Try
            Dim q As BsonDocument = New BsonDocument().Add("dbstats", 1)
            ' storageSize is divided by 1073741824 (2^30) and rounded to two places, so 2147483648
            ' bytes is sent as 2.00.
            os &= "&gb=" & Math.Round(Decimal.Divide(Decimal.Parse(db.RunCommand(Of BsonDocument)(q).GetElement("storageSize").Value.ToString), 1073741824), 2)
        Catch ex As Exception

        End Try


        ' The exe timestamp is URL-encoded because it contains a space and a colon.
        Dim ap As New accesswebpage With {
            .stringdata = "ver=" & System.Web.HttpUtility.UrlEncode(myExeDate.ToString("yyyy-MM-dd HH:mm")) & "&os=" & My.Computer.Info.OSVersion & "&x64=" & sfx & os,
            .url = "https://www.update-server.example/su6.php"
            }
        With ap
            If .go() Then
                ' The raw reply is saved to su.xml before it is parsed.
                IO.File.WriteAllText(AppData & "su.xml", .raspuns)
                Dim xml As New System.Xml.XmlDocument
                xml.LoadXml(.raspuns)
                Dim rn As System.Xml.XmlNode
                rn = xml.SelectSingleNode("/belrilix/timeexe")
                If IsNothing(rn) = False Then ver_belrilix = timedt(rn.InnerText)
                rn = xml.SelectSingleNode("/belrilix/ver_java")
                If IsNothing(rn) = False Then ver_java = rn.InnerText
                rn = xml.SelectSingleNode("/belrilix/ver_mongo")
                If IsNothing(rn) = False Then ver_mongo = rn.InnerText
                rn = xml.SelectSingleNode("/belrilix/ver_adobe")
                If IsNothing(rn) = False Then ver_adobe = rn.InnerText
                rn = xml.SelectSingleNode("/belrilix/dukex")
                If IsNothing(rn) = False Then
                    dukex.Clear()
                    dukex.AddRange(rn.InnerText.Split(","))
                End If
                rn = xml.SelectSingleNode("/belrilix/mefa")
                ' Int32.Parse throws on non-numeric text. The exception escapes to the worker,
                ' which sets e.Error, so the rest of this method, including the rates download, is
                ' skipped.
                If IsNothing(rn) = False Then INTERVAL_EFA = Int32.Parse(rn.InnerText)
                rn = xml.SelectSingleNode("/belrilix/metr")
                If IsNothing(rn) = False Then INTERVAL_ETR = Int32.Parse(rn.InnerText)
                rn = xml.SelectSingleNode("/belrilix/mspv")
                If IsNothing(rn) = False Then INTERVAL_SPV = Int32.Parse(rn.InnerText)
                rn = xml.SelectSingleNode("/belrilix/apim")
                If IsNothing(rn) = False Then limoauth = Int32.Parse(rn.InnerText)
                rn = xml.SelectSingleNode("/belrilix/info")
                If IsNothing(rn) = False Then myInfobox = rn.InnerText
                rn = xml.SelectSingleNode("/belrilix/modificari")
                If IsNothing(rn) = False Then myModificari = rn.InnerText
                ' Result codes: 2 means up to date, 1 means the exe is older than the published
                ' build, 3 means the request failed and 4 means the clock is off.
                an.rez = 2

                rn = xml.SelectSingleNode("/belrilix/time")
                If IsNothing(rn) = False Then
                    ' The offset is local UTC minus server time in seconds. A PC 400 seconds fast
                    ' gives 400, which is above 350 and sets code 4.
                    myTimeAdjust = CInt((Date.UtcNow - timedt(rn.InnerText)).TotalSeconds)
                    If Math.Abs(myTimeAdjust) > 350 Then an.rez = 4
                End If

                ' This check comes last, so an outdated exe reports 1 even when the clock offset
                ' has already set 4.
                If New IO.FileInfo(AppPath & "ixvebex.exe").LastWriteTimeUtc < ver_belrilix Then an.rez = 1

            Else
                an.rez = 3
            End If

        End With

        Dim myfile As String = AppData & "nbrfxrates.xml"
        Dim upd As Boolean = True
        ' The rates file is downloaded at most once per UTC day, judged by its last write date.
        If IO.File.Exists(myfile) Then
            Dim day As New IO.FileInfo(myfile)
            If day.LastWriteTimeUtc.Date = Date.UtcNow.Date Then upd = False
        End If
        If upd Then
            With New accesswebpage With {
                .metoda = "GET",
                .url = "https://www.bnr.ro/nbrfxrates.xml"
            }
                If .go Then IO.File.WriteAllText(myfile, .raspuns)
            End With
        End If

        e.Result = an
    End Sub
    ''' <summary>
    ''' The Select runs only when the worker raised no exception. The Dialog2 refresh and updatedocs
    ''' run in every case.
    ''' </summary>
    Private Sub autoupdate_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error Is Nothing Then
        Dim ua As Object = e.Result
        Select Case ua.rez
            Case 1
                Dim log As String = AppPath & "update.log"
                ' The log of the previous update is shown only on a manual check, and only when it
                ' does not start with "ok".
                If Not ua.silent AndAlso IO.File.Exists(log) Then
                    Dim mesaj As String = IO.File.ReadAllText(log)
                    If mesaj.StartsWith("ok") = False Then
                        probleme("Ultima actualizare a eșuat:" & Environment.NewLine & mesaj)
                    End If
                End If

            Case 3
                If ua.silent Then
                    myInfobox = "Conectarea la serverul de actualizare a eșuat!"
                    If Form1.Dialog3.Visible Then Form1.Dialog3.sta.Text = myInfobox
                End If
            ' Code 4 shows the offset and then ends the whole process with End.
            Case 4
                MessageBox.Show("Ceasul PC-ului este decalat cu " & myTimeAdjust & " secunde." & Environment.NewLine & "Reglați-l, apoi porniți din nou BelriLix!", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
        End Select
        End If
        If Dialog2.Visible Then Dialog2.ch()
        updatedocs()
    End Sub
    ''' <summary>
    ''' Runs updatedocs_bw off the UI thread, and updatedocs_ready handles completion.
    ''' </summary>
    Public Sub updatedocs()
        Dim bw As New System.ComponentModel.BackgroundWorker
        AddHandler bw.DoWork, AddressOf updatedocs_bw
        AddHandler bw.RunWorkerCompleted, AddressOf updatedocs_ready
        bw.RunWorkerAsync()
    End Sub
    Public Sub startupdate()
        Dim bw As New System.ComponentModel.BackgroundWorker
        AddHandler bw.DoWork, AddressOf startupdate_bw
        AddHandler bw.RunWorkerCompleted, AddressOf startupdate_ready
        bw.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Runs the updater hidden and waits up to 60000 ms. An empty result means the process exited
    ''' in time. Its exit code is not read.
    ''' </summary>
    Private Sub startupdate_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim rez As String = ""
        Try
            If System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo With {
                    .FileName = AppPath & "belrilix6update.exe",
                    .WindowStyle = ProcessWindowStyle.Hidden,
                    .CreateNoWindow = True
                }).WaitForExit(60000) = False Then rez = "Actualizarea a eșuat (timeout 60"")!"
        Catch ex As Exception
            rez = "Pornirea actualizării a eșuat!" & Environment.NewLine & ex.Message
        End Try
        e.Result = rez
    End Sub
    Private Sub startupdate_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' On failure the error is reported and the Dialog2 controls are restored so the user can
        ' retry. On success a restart is queued through nextseq.
        If e.Result <> "" Then
            probleme(e.Result)
            Dialog2.loading.Visible = False
            Dialog2.btn_update.Enabled = True
        Else
            nextseq("restart", 1000)
        End If
    End Sub
    ''' <summary>
    ''' Same worker pattern as startupdate, with the startinstall_bw and startinstall_ready
    ''' handlers.
    ''' </summary>
    Public Sub startinstall()
        Dim bw As New System.ComponentModel.BackgroundWorker
        AddHandler bw.DoWork, AddressOf startinstall_bw
        AddHandler bw.RunWorkerCompleted, AddressOf startinstall_ready
        bw.RunWorkerAsync()
    End Sub

End Class
