Imports IO = System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports WK.Libraries.BetterFolderBrowserNS
Imports MongoDB.Bson
Imports MongoDB.Driver

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on a BackgroundWorker thread. e.Argument holds the proces object and the connection
    ''' string. Every result written to e.Result is a three-item array {success flag, elapsed text
    ''' or 0, report or error text}, which dbconn_ready unpacks.
    ''' </summary>
    Private Sub dbconn_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim pr As proces = e.Argument(0)
        Dim connstring As String = e.Argument(1)
        Dim myerror As String = ""
        Dim ver As String = ""
        Dim rez As String = ""
        Dim TestIP As String = ""

        Dim dresp As String = ""

        Dim TestUri As Uri = Nothing
        Dim myIP As System.Net.IPAddress = Nothing
        Dim myStopwatch As New Stopwatch

        e.Result = {False, 0, ""}

        ' Parsing as a Uri rejects malformed strings before any network work, and the exception
        ' message becomes the reported error.
        Try
            TestUri = New Uri(connstring)
        Catch ex As Exception
            myerror = ex.Message
        End Try
        If myerror = "" AndAlso TestUri.Scheme <> "mongodb" Then
            myerror = "Protocolul «" & TestUri.Scheme & "» este invalid"
        End If

        If myerror = "" Then
            Try
                myStopwatch = Stopwatch.StartNew()
                ' mongo_connect signals failure with a string starting with "!". Any other return
                ' value is kept in dresp, which is the connection string used for the statistics
                ' below, and myerror is cleared.
                myerror = pr.mongo_connect(connstring)
                myStopwatch.Stop()
                If myerror.StartsWith("!") = False Then
                    dresp = myerror
                    myerror = ""
                End If
            Catch ex As Exception
                myerror = ex.Message
            End Try
            ' After a failed connect to a host other than localhost, the host is resolved. If an
            ' address is found, the connect error is kept; a literal IP in the string counts as
            ' resolved.
            If myerror <> "" AndAlso TestUri.Host <> "localhost" Then
                Try
                    If System.Net.IPAddress.TryParse(TestUri.Host, myIP) = True Then
                        TestIP = myIP.ToString
                    End If
                    If TestIP = "" Then
                        Dim myReply As DnsClient.IDnsQueryResponse = New DnsClient.LookupClient().Query(TestUri.Host, DnsClient.QueryType.A, DnsClient.QueryClass.IN)
                        ' With several A records, the loop keeps the last address, since only
                        ' whether one exists matters.
                        For Each ipinfo As DnsClient.Protocol.ARecord In myReply.Answers.ARecords
                            TestIP = ipinfo.Address.ToString
                        Next
                    End If
                    ' The AAAA lookup is tried only when no IPv4 address was found.
                    If TestIP = "" Then
                        Dim myReply As DnsClient.IDnsQueryResponse = New DnsClient.LookupClient().Query(TestUri.Host, DnsClient.QueryType.AAAA, DnsClient.QueryClass.IN)
                        For Each ipinfo As DnsClient.Protocol.AaaaRecord In myReply.Answers.AaaaRecords
                            TestIP = ipinfo.Address.ToString
                        Next
                    End If
                Catch ex As Exception
                    myerror = "Găsirea IP-ului a eșuat: " & ex.Message
                End Try
                ' An empty TestIP after both lookups replaces any earlier message, including the
                ' connect error and a lookup exception.
                If TestIP = "" Then myerror = "Găsirea IP-ului pentru «" & TestUri.Host & "» a eșuat"
            End If
        End If

        If myerror = "" Then  ' totul ok!
            ' dresp is the string returned by mongo_connect, not the user's input, so the database
            ' name comes from that string.
            Dim MyMongoUrl As New MongoUrl(dresp)
            Dim MyMongoClient As New MongoClient(dresp)
            Dim db As IMongoDatabase = MyMongoClient.GetDatabase(MyMongoUrl.DatabaseName)
            Try
                ' The version is framed as "v. X.Y.Z,". dbconn_ready extracts the text between "v.
                ' " and "," with valueintre, so this framing must stay.
                ver = ver & "v. " & db.RunCommand(Of BsonDocument)(New BsonDocument().Add("buildInfo", 1)).GetElement("version").Value.ToString & "," & Environment.NewLine
            Catch ex As Exception
                ver = ver & "ERR_version " & ex.Message & Environment.NewLine
            End Try
            Try
                ' storageSize is in bytes, and dividing by 1073741824 (2^30) gives GiB rounded to
                ' 2 decimals; for example, 5368709120 bytes becomes 5.00. mongo_gb drives the
                ' colouring in folddump_free and is reset to 0 on error, which turns that
                ' colouring off.
                mongo_gb = Math.Round(Decimal.Parse(db.RunCommand(Of BsonDocument)(New BsonDocument().Add("dbstats", 1)).GetElement("storageSize").Value.ToString) / 1073741824, 2)
                ver = ver & mongo_gb.ToString("N2").PadLeft(6) & " GB" & Environment.NewLine
            Catch ex As Exception
                ver = ver & "ERR_storageSize " & ex.Message & Environment.NewLine
                mongo_gb = 0
            End Try
            Try
                ' Sorting makes the report list collections in alphabetical order of their short
                ' names.
                Dim nmcol As List(Of String) = db.ListCollectionNames.ToList
                nmcol.Sort()

                ver = ver & Environment.NewLine

                For Each mycol As String In nmcol
                    Dim nm As String = ""
                    Dim gr As Long = 0
                    ' Only the listed short names are reported; any other collection leaves nm
                    ' empty and is skipped.
                    Select Case mycol
                        Case "ac"
                            nm = "Activități"
                        Case "cf"
                            nm = "Firme"
                            ' "cf" starts at -1, so its displayed count is one less than its
                            ' document count; for example, 11 documents show as 10.
                            gr = gr - 1
                        Case "de"
                            nm = "Declarații"
                        Case "em"
                            nm = "Email-uri primite"
                        Case "et"
                            nm = "Email-uri trimise"
                        Case "fa"
                            nm = "Facturi"
                        Case "pr"
                            nm = "În tipărire"
                        Case "rz"
                            nm = "Rapoarte Z"
                        Case "sp"
                            nm = "Mesaje SPV"
                        Case "tr"
                            nm = "Transporturi"
                        Case "tx"
                            nm = "Căutări salvate"
                    End Select
                    If nm <> "" Then
                        Dim filecol As IMongoCollection(Of BsonDocument) = db.GetCollection(Of BsonDocument)(mycol)
                        ' The empty filter counts every document in the collection.
                        gr = gr + filecol.CountDocuments(Builders(Of BsonDocument).Filter.Empty)
                        ver = ver & gr.ToString.PadLeft(6) & " " & nm & Environment.NewLine
                    End If
                Next
            Catch ex As Exception
                ver = ver & "ERR_ListCollectionNames " & ex.Message & Environment.NewLine
            End Try
            ' The elapsed time covers only the mongo_connect call, not the statistics queries that
            ' follow it.
            e.Result = {True, myStopwatch.ElapsedMilliseconds & " ms", ver}
        Else
            e.Result = {False, 0, myerror}
        End If

        ' în cazul în care serviciul este oprit!
        If ver = "" AndAlso connstring.Contains("localhost") = True Then
            Dim proc = Process.Start(New ProcessStartInfo With {
                                     .FileName = "sc",
                                     .Arguments = "query MongoDB",
                                     .UseShellExecute = False,
                                     .RedirectStandardOutput = True,
                                     .RedirectStandardError = True,
                                     .WindowStyle = ProcessWindowStyle.Hidden,
                                     .CreateNoWindow = True})
            ' Both output streams are read to the end before the process is disposed.
            Dim myerr As String = proc.StandardOutput.ReadToEnd & proc.StandardError.ReadToEnd
            proc.Dispose()

            ' Output containing "MongoDB" is taken to mean the service exists, and it is reported
            ' only if the text contains STOPPED; otherwise ver stays empty and the earlier error
            ' stands. When the name is absent, the message depends on whether mongopath is set.
            If myerr.Contains("MongoDB") Then
                If myerr.Contains("STOPPED") Then
                    ver = "Serviciul MongoDB este oprit."
                End If
            Else
                If mongopath <> "" Then
                    ver = "Serviciul MongoDB nu este instalat."
                Else
                    ver = "Baza de date MongoDB nu este instalată pe acest PC."
                End If
            End If
            ' The earlier result is overridden only when a diagnosis was produced.
            If ver <> "" Then
                e.Result = {False, 0, ver}
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on the UI thread after dbconn_bw. An exception thrown in the worker arrives as e.Error
    ''' and is converted to the same three-item failure shape.
    ''' </summary>
    Private Sub dbconn_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim res As Object = If(e.Error Is Nothing, e.Result, {False, 0, e.Error.Message})
        btnconnverify.Enabled = True
        loading.Visible = False
        If res(0) Then
            connrez.Text = "OK (" & res(1) & ")"

            ierez.Text = res(2)
            ' For a localhost connection, this builds a second string that other PCs can use by
            ' swapping "localhost" for an address of this machine.
            If connstring.Text.Contains("localhost") = True Then
                Dim AllNetworks = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                Dim hostName As String
                ' The host name is the fallback when no statically addressed adapter is found.
                hostName = System.Net.Dns.GetHostName

                For Each aN As System.Net.NetworkInformation.NetworkInterface In AllNetworks
                    If (aN.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Wireless80211 Or aN.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Ethernet) AndAlso aN.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up Then
                        If IsNothing(aN.GetIPProperties.GetIPv4Properties) = False AndAlso aN.GetIPProperties.GetIPv4Properties.IsDhcpEnabled = False Then
                            For Each ipUN As System.Net.NetworkInformation.UnicastIPAddressInformation In aN.GetIPProperties.UnicastAddresses
                                If ipUN.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then hostName = ipUN.Address.ToString
                            Next
                        End If
                    End If
                Next
                connet.Text = connstring.Text.Replace("localhost", hostName)

                Label2.Visible = True
                connet.Visible = True
                conncopy.Visible = True
            End If


            ' Takes the version number that dbconn_bw wrapped between "v. " and ",".
            Dim verintreg As String = Form1.pr.valueintre(res(2), "v. ", ",")

            Try
                ' The comparison runs only when ver_mongo is set. Equal or newer shows green and
                ' older shows orange. Text that Version cannot parse, such as an "ERR_version"
                ' report, lands in the Catch and is shown in red.
                If Form1.pr.ver_mongo <> "" Then
                    If (New Version(verintreg)) >= (New Version(Form1.pr.ver_mongo)) Then
                        connrez.Text = connrez.Text & ", este cea mai recentă versiune."
                        connrez.ForeColor = System.Drawing.Color.Green
                    Else
                        connrez.Text = connrez.Text & ", este o versiune mai veche."
                        connrez.ForeColor = System.Drawing.Color.Orange
                    End If
                End If
            Catch ex As Exception
                connrez.Text = "Versiunea nu a putut fi determinată (" & verintreg & ")."
                connrez.ForeColor = System.Drawing.Color.Red
            End Try
        Else
            connrez.Text = res(2)
            connrez.ForeColor = System.Drawing.Color.Red
            ' The help link appears only for the exact stopped-service message produced by
            ' dbconn_bw.
            Linkms.Visible = (res(2) = "Serviciul MongoDB este oprit.")
        End If

        ' The key icon, backup group and dump-folder display are refreshed only when the
        ' connection text equals connstring_old.
        If connstring_old = connstring.Text Then
            ' myMongoAut is inserted right after "://", so its credentials are part of the URL
            ' before Username is read; no user name selects the key_off icon.
            Dim MyMongoUrl As New MongoUrl(connstring.Text.Replace("://", "://" & Form1.pr.myMongoAut))
            If MyMongoUrl.Username = "" Then
                connsec.Image = My.Resources.key_off
            Else
                If MyMongoUrl.Username = "belrilix6u" Then
                    connsec.Image = My.Resources.key_blu
                Else
                    connsec.Image = My.Resources.key
                End If
            End If

            ' Backups need mongopath, because mongodump is started from its bin folder.
            GroupDB.Enabled = (mongopath <> "")
            set_loadforms()
            folddump_free()
        End If
    End Sub

    Private Sub Linkms_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Linkms.LinkClicked
        Dim myurl As String = "https://www.help-center.example/ghid#5_5"
        System.Diagnostics.Process.Start(myurl)
    End Sub
    ''' <summary>
    ''' Drops every user of the database returned by mongo_am. Returns "" on success or the
    ''' exception message.
    ''' </summary>
    Private Function remusmongo() As String
        Dim myerror As String = ""
        Dim MyMongoClient As IMongoDatabase = Form1.pr.mongo_am(connstring.Text)

        Try
            MyMongoClient.RunCommand(Of BsonDocument)(New BsonDocument().Add("dropAllUsersFromDatabase", 1))
        Catch ex As Exception
            myerror = ex.Message
        End Try

        Return (myerror)
    End Function
    ''' <summary>
    ''' Rebuilds the database's users from usi. The current user is added or flagged with vre, all
    ''' users are dropped, and then each flagged user is recreated with readWrite on this database.
    ''' Returns "" or the first error message; users created before a failure remain.
    ''' </summary>
    Private Function addusmongo() As String
        Dim myerror As String = ""
        Dim MyMongoClient As IMongoDatabase = Form1.pr.mongo_am(connstring.Text)

        If usi.ContainsKey(Form1.pr.myUsername) = False Then
            usi.Add(Form1.pr.myUsername, New proces.oUser With {
                    .nume = Form1.pr.myUsername})
        Else
            usi.Item(Form1.pr.myUsername).vre = True
        End If

        If myerror = "" Then
            Try
                MyMongoClient.RunCommand(Of BsonDocument)(New BsonDocument().Add("dropAllUsersFromDatabase", 1))
                For Each usk As KeyValuePair(Of String, proces.oUser) In usi
                    If usk.Value.vre = True Then
                        Dim myhash As String
                        Dim sah As System.Security.Cryptography.HashAlgorithm
                        sah = System.Security.Cryptography.HashAlgorithm.Create("SHA256")
                        ' The password is derived from the user name with SHA-256. BitConverter
                        ' writes uppercase hex pairs joined by dashes, and removing the dashes
                        ' leaves 64 characters.
                        myhash = BitConverter.ToString(sah.ComputeHash(System.Text.Encoding.UTF8.GetBytes("t" & usk.Key))).Replace("-", "")

                        MyMongoClient.RunCommand(Of BsonDocument)(New BsonDocument().Add("createUser", usk.Key).Add("pwd", myhash).Add("roles", New BsonArray().Add(New BsonDocument().Add("role", "readWrite").Add("db", MyMongoClient.DatabaseNamespace.DatabaseName))))
                    End If
                Next
            Catch ex As Exception
                myerror = ex.Message
            End Try
        End If

        Return (myerror)
    End Function

    ''' <summary>
    ''' Lets the user pick a writable folder, runs mongodump into a timestamped subfolder, records
    ''' the time on success, and then calls dbconn.
    ''' </summary>
    Private Sub btndbbackup_Click(sender As Object, e As EventArgs) Handles btndbbackup.Click
        Dim myfolder As New BetterFolderBrowser With {
            .Title = "Alege folderul unde se efectuează backup-ul",
            .RootFolder = folddump.Text}
        If myfolder.ShowDialog(Me) = DialogResult.OK Then
            If Form1.pr.isfolderpermission(myfolder.SelectedFolder) Then
                Dim MyMongoUrl As New MongoUrl(connstring.Text.Replace("://", "://" & Form1.pr.myMongoAut))
                ' The subfolder name follows the yyyy-MM-dd_HH-mm pattern that folddump_Click
                ' accepts as a backup. Two backups in the same minute share one folder.
                Dim dumpfolder As String = myfolder.SelectedFolder & "\" & Date.Now.ToString("yyyy-MM-dd_HH-mm")

                Dim prmg As New ProcessStartInfo(mongopath & "\bin\mongodump")
                ' Double quotes inside the user name and password are escaped with a backslash, so
                ' each value stays one quoted argument.
                prmg.Arguments = "--host=""" & MyMongoUrl.Server.Host & """ " &
                    "--port=""" & MyMongoUrl.Server.Port & """ " &
                    "--username=""" & If(MyMongoUrl.Username, "").Replace("""", "\""") & """ " &
                    "--password=""" & If(MyMongoUrl.Password, "").Replace("""", "\""") & """ " &
                    "--db=""" & MyMongoUrl.DatabaseName & """ " &
                    "--out=""" & dumpfolder & """"
                Try
                    Using dp As Process = Process.Start(prmg)
                        ' Blocks the UI thread until mongodump exits. A non-zero exit code becomes
                        ' an exception, so lastdump is not updated and the message goes to
                        ' probleme.
                        dp.WaitForExit()
                        If dp.ExitCode <> 0 Then Throw New Exception("mongodump a returnat codul " & dp.ExitCode)
                    End Using
                    ' Stores the backup time in the sy document whose _id is 0.
                    Form1.pr.db.GetCollection(Of proces.oSy)("sy").UpdateOne(Builders(Of proces.oSy).Filter.Eq(Of Integer)("_id", 0), Builders(Of proces.oSy).Update.Set(Of Date)("lastdump", Date.Now))
                    dbconn()
                Catch ex As Exception
                    Form1.pr.probleme(ex.Message)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Choosing a folder is refused when modpasiv is above 1. The chosen folder must be writable,
    ''' not start with AppPath, differ from tfolder, and hold only subfolders named like
    ''' yyyy-MM-dd_HH-mm. Later checks overwrite earlier messages, so only the last failing rule is
    ''' shown.
    ''' </summary>
    Private Sub folddump_Click(sender As Object, e As EventArgs) Handles folddump.Click
        If Form1.pr.modpasiv > 1 Then
            Form1.pr.probleme("Opțiune indisponibilă în Mod Pasiv")
            Exit Sub
        End If
        Dim myfolder As New BetterFolderBrowser With {
            .Title = "Alege folderul unde se salvează backup-ul",
            .RootFolder = folddump.Text}
        If myfolder.ShowDialog(Me) = DialogResult.OK Then
            Dim myfold As String = myfolder.SelectedFolder
            Dim myerror As String = ""
            If Form1.pr.isfolderpermission(myfold) = False Then myerror = "Utilizatorul nu are drepturi de scriere în folderul selectat."
            If (myfold & "\").StartsWith(Form1.pr.AppPath) Then myerror = "Trebuie să fie diferit de folderul de instalare al BelriLix."
            If myfold = tfolder.Text Then myerror = "Trebuie să fie diferit de folderul de rapoarte."
            If myerror = "" Then
                ' An example of a name that passes is 2024-03-05_14-30; any other top-level
                ' subfolder is listed in the error.
                Dim r As Regex = New Regex("^\d{4}-\d{2}-\d{2}_\d{2}-\d{2}$")
                Dim nmf As String = ""
                For Each innerFolder As IO.DirectoryInfo In (New IO.DirectoryInfo(myfolder.SelectedPath)).GetDirectories("*", IO.SearchOption.TopDirectoryOnly)
                    If r.IsMatch(innerFolder.Name) = False Then
                        nmf = nmf & innerFolder.Name & Environment.NewLine
                    End If
                Next
                If nmf <> "" Then
                    myerror = "Trebuie să conțină doar backup-uri, însă au fost găsite și alte foldere:" & Environment.NewLine & nmf
                End If
            End If
            If myerror = "" Then
                folddump.Text = myfolder.SelectedFolder
            Else
                Form1.pr.probleme(myerror)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the free space on the dump folder's drive and colours it against mongo_gb. It
    ''' then styles the last-backup label from mySy.lastdump, the perddump choice and dumperr.
    ''' </summary>
    Private Sub folddump_free()
        Dim myfolder As String = folddump.Text
        folddump_gb = 0
        freesp.Text = ""
        If myfolder <> "" Then
            ' The trailing backslash gives GetDiskFreeSpaceEx a directory path.
            If myfolder.EndsWith("\") = False Then myfolder = myfolder & "\"
            Dim FreeBytesAvailableToCaller As Int64 = 0
            Dim TotalNumberOfBytes As Int64 = 0
            Dim TotalNumberOfFreeBytes As Int64 = 0
            If GetDiskFreeSpaceEx(myfolder, FreeBytesAvailableToCaller, TotalNumberOfBytes, TotalNumberOfFreeBytes) Then
                ' Uses the bytes available to the calling user, converted to GiB. The value is
                ' stored with 3 decimals but shown with 2.
                folddump_gb = Math.Round(FreeBytesAvailableToCaller / 1073741824, 3)
                freesp.Text = folddump_gb.ToString("N2") & " GB Liber"
            End If
        End If

        freesp.ForeColor = System.Drawing.Color.DarkTurquoise
        ' More than 3× the database size free is green, more than 2× is orange, more than 1× is
        ' orange-red, and less is red; for example, a 2 GB database with 5 GB free is orange.
        ' Colouring is skipped when either value is 0.
        If folddump_gb > 0 AndAlso mongo_gb > 0 Then
            If (mongo_gb * 3) < folddump_gb Then
                freesp.ForeColor = System.Drawing.Color.Green
            ElseIf (mongo_gb * 2) < folddump_gb Then
                freesp.ForeColor = System.Drawing.Color.Orange
            ElseIf mongo_gb < folddump_gb Then
                freesp.ForeColor = System.Drawing.Color.OrangeRed
            Else
                freesp.ForeColor = System.Drawing.Color.Red
            End If
        End If


        lastdump.BackColor = Nothing
        resetlastdump.Visible = False
        ' Any date before 2011, such as an unset Date, counts as no backup.
        If mySy.lastdump < #2011-01-01# Then
            lastdump.Text = "Niciun backup!"
            lastdump.ForeColor = Color.Red
        Else
            lastdump.Text = mySy.lastdump.ToLocalTime.ToString("dd.MM.yyyy HH:mm")
            ' A backup older than 8 days is orange-red whatever the schedule.
            If mySy.lastdump.ToLocalTime < Date.Now.AddDays(-8) Then
                lastdump.ForeColor = Color.OrangeRed
            Else
                ' Index 0 keeps the neutral colour. Index 8 turns green only for a backup under 24
                ' hours old. Indexes 1–7 are compared with DayOfWeek, with 7 mapped to 0 (Sunday).
                Dim zi As Integer = perddump.SelectedIndex
                If zi > 0 Then
                    lastdump.ForeColor = Color.Orange
                    If zi = 8 Then
                        If (Date.Now - mySy.lastdump.ToLocalTime).TotalDays < 1 Then lastdump.ForeColor = Color.Green
                    Else
                        If zi = 7 Then zi = 0
                        ' Walks forward from the day after the last backup to the first day
                        ' matching zi, ending within 7 steps. For example, with a Monday 10:00
                        ' backup and zi 3, lsub is Wednesday 10:00, and the label stays green
                        ' until then.
                        Dim lsub As Date = mySy.lastdump.ToLocalTime.AddDays(1)
                        Do
                            If lsub.DayOfWeek = zi Then Exit Do
                            lsub = lsub.AddDays(1)
                        Loop
                        If lsub > Date.Now Then lastdump.ForeColor = Color.Green
                    End If

                    ' A stored dumperr overrides the colours with white on red and shows
                    ' resetlastdump.
                    If mySy.dumperr <> "" Then
                        lastdump.BackColor = Color.Red
                        lastdump.ForeColor = Color.White
                        resetlastdump.Visible = True
                    End If
                Else
                    lastdump.ForeColor = Color.DarkTurquoise
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any change to the folder text, including the one made by folddump_Click, refreshes the
    ''' free-space and last-backup display.
    ''' </summary>
    Private Sub folddump_TextChanged(sender As Object, e As EventArgs) Handles folddump.TextChanged
        folddump_free()
    End Sub

End Class
