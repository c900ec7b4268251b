Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports MongoDB.Driver
Imports MongoDB.Bson

Partial Public Class proces
    Public versiune As Version
    Public mgpa() As String, modpasiv As Integer, myMongo As String, myMongoAut As String
    Dim csCerts As SortedDictionary(Of String, oCert)
    Dim myparamID As Object
    Public myExeDate As Date, upx As Date, mySet As oSy, myUsername As String, db As IMongoDatabase
    Public mySkip As Boolean, myInfobox As String, myIP As String
    ''' <summary>
    ''' Drives the authorization dialog (Dialog3) for a state code: 0 token not recognized, 2 server
    ''' connection failed, 3 no licensed certificate, 4 and 5 authorized. Most paths reschedule
    ''' themselves through nextseq("initc", dp) after dp milliseconds, and Dialog3.ct counts those
    ''' passes down. Nothing runs when modpasiv is 2.
    ''' </summary>
    Private Sub initr(stare As Integer)
        If modpasiv <> 2 Then
            ' Default delay between passes is 2000 ms; it becomes 20000 ms while a failed
            ' connection is being retried.
            Dim dp = 2000
            Dialog3.Label2.Visible = (stare = 0 Or stare = 2)
            Dialog3.Label3.Enabled = Not stare = 2
            Dialog3.codsh.Enabled = Not stare = 2

            If stare = 0 Then
                Dialog3.Label2.Text = "Dacă aveți certificat digital și ați introdus token-ul în USB, acesta nu este recunoscut de Windows. Instalați din nou driver-ul token-ului."
            ElseIf stare = 2 Then
                If myIP = "N/A" Then
                    Dialog3.Label2.Text = "Conexiunea la Internet nu a putut fi realizată: " & myInfobox
                Else
                    Dialog3.Label2.Text = "Conexiunea între PC-ul dvs (" & myIP & ") și serverul www.authserver.example nu a putut fi realizată: " & myInfobox
                    If myInfobox.Contains("timed out") Then Dialog3.Label2.Text &= ". Dați restart la PC, la WiFi/router sau schimbați rețeaua (folosiți datele mobile în loc de linia fixă)."
                End If
                If New Version(My.Computer.Info.OSVersion) < New Version("10.0.19045.0") Then Dialog3.Label2.Text &= Environment.NewLine & "Sistemul dvs de operare (" & My.Computer.Info.OSVersion & ") este neactualizat."
                ' Retry window: the text shows 10 minus the rounded minutes since upx. For
                ' example, 3.4 minutes elapsed rounds to 3, so it shows 7 minutes. Once 10 or more
                ' minutes have passed, the process ends. A "Forbidden" message or a non-empty
                ' myparamID skips the window.
                If myparamID = "" AndAlso Not myInfobox.Contains("Forbidden") Then
                    dp = 20000
                    Dialog3.Label2.Text &= Environment.NewLine & Environment.NewLine & "BelriLix va reîncerca conectarea timp de " & 10 - Math.Round((Date.Now - upx).TotalMinutes) & " minute."
                    If (Date.Now - upx).TotalMinutes >= 10 Then End
                End If
            End If
            Dialog3.PanelProxy.Visible = (stare = 2)
            Dialog3.btnkill.Visible = False
            Dialog3.dr = Windows.Forms.DialogResult.Cancel
            Dialog3.Cancel_Button.Text = "Renunță"
            ' Shows the version and the stored executable date, which is labelled UTC.
            Dialog3.ed.Text = versiune.ToString & " / " & myExeDate.ToString("yyyy-MM-dd HH:mm:ss") & " UTC"
            Dialog3.btncumpara.Enabled = False

            ' The grid appears only when certificates exist and the state is not a connection
            ' failure. Rows are reused by index, so cell values from the previous pass stay
            ' readable below.
            If csCerts.Count > 0 And stare <> 2 Then
                Dialog3.DataGridView1.Visible = True
                Dim ir = 0
                For Each ik In csCerts
                    ' A row is added only once the existing rows run out. This keeps the previous
                    ' pass's "ser" and "sel" values in place for comparison.
                    If ir >= Dialog3.DataGridView1.Rows.Count Then Dialog3.DataGridView1.Rows.Add()
                    Dim stareCert As String = "", ser As String = ik.Value.sn, ci = Drawing.Color.White, cf = SystemColors.ControlText
                    ' Status order, last match wins: valid (blue if the issuer is "OAuth"),
                    ' otherwise unlicensed, then no private key, then issuer not accepted, and
                    ' finally expired for non-OAuth certificates. A certificate lacking both a
                    ' private key and an accepted issuer ends as "Emitent neacceptat"; if it is
                    ' also past NotAfter, it shows "Expirat".
                    If ik.Value.va Then
                        stareCert = "Valid" : ci = Drawing.Color.PaleGreen : If ik.Value.ii = "OAuth" Then ci = Drawing.Color.DeepSkyBlue
                    Else
                        stareCert = "Fără licență BelriLix" : ci = Drawing.Color.Tomato : If Not ik.Value.pk Then stareCert = "Fără private key" : ci = Drawing.Color.Yellow
                        If Not ik.Value.ca Then stareCert = "Emitent neacceptat" : ci = Drawing.Color.IndianRed
                    End If
                    If ik.Value.ii <> "OAuth" AndAlso ik.Value.cert.NotAfter < Date.Now Then stareCert = "Expirat" : ci = Drawing.Color.HotPink
                    ' An unlicensed row is ticked automatically only when its slot held a
                    ' different serial before. Refreshing the same certificate therefore keeps the
                    ' user's choice. Every other status is unticked on each pass.
                    If stareCert = "Fără licență BelriLix" Then
                        If Dialog3.DataGridView1.Rows(ir).Cells("ser").Value <> ser Then Dialog3.DataGridView1.Rows(ir).Cells("sel").Value = True
                    Else
                        Dialog3.DataGridView1.Rows(ir).Cells("sel").Value = False
                    End If
                    Dialog3.DataGridView1.Rows(ir).Cells("nume").Value = ik.Value.su
                    Dialog3.DataGridView1.Rows(ir).Cells("emit").Value = ik.Value.ii
                    Dialog3.DataGridView1.Rows(ir).Cells("exp").Value = If(ik.Value.ii = "OAuth", "", ik.Value.cert.NotAfter.ToString("dd.MM.yyyy"))
                    Dialog3.DataGridView1.Rows(ir).Cells("stare").Value = stareCert
                    Dialog3.DataGridView1.Rows(ir).Cells("ser").Value = ser
                    Dialog3.DataGridView1.Rows(ir).DefaultCellStyle.BackColor = ci
                    ' White text is used only on the blue OAuth background; every other row uses
                    ' the system control text color.
                    If ci = Drawing.Color.DeepSkyBlue Then cf = Drawing.Color.White
                    Dialog3.DataGridView1.Rows(ir).DefaultCellStyle.ForeColor = cf
                    ir += 1
                Next
                ' Removes rows left over from a pass that had more certificates.
                While Dialog3.DataGridView1.Rows.Count > ir
                    Dialog3.DataGridView1.Rows.Remove(Dialog3.DataGridView1.Rows(ir))
                End While
            Else
                Dialog3.DataGridView1.Visible = False
                Dialog3.btncumpara.Enabled = False
            End If
            ' The purchase button is enabled when at least one row is ticked.
            For i = 0 To Dialog3.DataGridView1.Rows.Count - 1
                If Dialog3.DataGridView1.Rows(i).Cells("sel").Value Then
                    Dialog3.btncumpara.Enabled = True
                End If
            Next

            ' With mySkip set and state below 5, reads document "nn" from collection "up". If its
            ' stare_tip is below 2 and its date, converted to local time, is less than 10 minutes
            ' old, the dialog closes with OK and modp(2) takes over. For example, data at 12:00
            ' and now 12:08 gives 12:10 > 12:08, so the dialog is skipped.
            If stare < 5 AndAlso mySkip Then
                Dim d0 = db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "nn")).FirstOrDefault
                If IsNothing(d0) = False AndAlso d0.stare_tip < 2 AndAlso d0.data.ToLocalTime.AddMinutes(10) > Date.Now Then
                    If Dialog3.Visible Then Dialog3.dr = Windows.Forms.DialogResult.OK : Dialog3.Close()
                    modp(2)
                    Exit Sub
                End If
            End If

            Select Case stare
                Case 0
                    ' States 0, 2 and 3 reset the countdown to 10 and schedule another pass.
                    Dialog3.ct = 10 : nextseq("initc", dp)
                    Dialog3.sta.Text = "Introduceți token-ul în portul USB al computerului."
                Case 2
                    Dialog3.ct = 10 : nextseq("initc", dp)
                    ' The stored proxy is copied into the field only while the dialog is hidden,
                    ' so text the user is typing is not overwritten.
                    If myProxy <> "" AndAlso Not Dialog3.Visible Then Dialog3.fproxy.Text = myProxy
                    Dim aipp As New Regex("^((25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.){3}(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?):([0-9]{1,4}|[1-5][0-9]{4}|6[0-4][0-9]{3}|65[0-4][0-9]{2}|655[0-2][0-9]|6553[0-5])$")
                    Dim pt = Dialog3.fproxy.Text
                    ' An empty or valid entry is stored in myProxy. An invalid one is highlighted
                    ' yellow, and myProxy keeps its previous value.
                    If pt = "" Or aipp.IsMatch(pt) Then
                        Dialog3.fproxy.BackColor = Drawing.Color.Empty : myProxy = pt
                    Else
                        Dialog3.fproxy.BackColor = Drawing.Color.Yellow
                    End If
                    Dialog3.sta.Text = "Conectarea la serverul de autorizare a eșuat."
                Case 3
                    Dialog3.ct = 10 : nextseq("initc", dp)
                    Dialog3.sta.Text = "Nu aveți licență pentru niciun certificat."
                Case 4, 5
                    Dim cnt As Integer = 0
                    ' Counts "ixvebex" processes whose session user, as returned by
                    ' sysu.GetUsername, equals myUsername. These processes can be in other
                    ' sessions.
                    For Each p As Process In Process.GetProcessesByName("ixvebex")
                        If sysu.GetUsername(p.SessionId, True) = myUsername Then cnt += 1
                    Next
                    ' With duplicates, stare becomes 1, so the dialog is still shown below. ct
                    ' drops by one each pass and stops at -1, so the automatic kill click at 0
                    ' fires on one pass only.
                    If cnt > 1 Then
                        stare = 1
                        Dialog3.btnkill.Visible = True
                        Dialog3.sta.Text = "Sunt pornite " & cnt & " instanțe de către " & myUsername
                        If Dialog3.ct = 0 Then
                            Dialog3.btnkill.PerformClick()
                        Else
                            Dialog3.btnkill.Text = "Oprește restul [ " & Dialog3.ct.ToString() & " ]"
                        End If
                        If Dialog3.ct >= 0 Then Dialog3.ct -= 1
                        nextseq("initc", dp)
                    Else
                        SSProgress("Autorizat")
                        Dialog3.sta.Text = "Autorizat"
                        Dialog3.dr = Windows.Forms.DialogResult.OK
                        ' With the dialog open, ct counts down only when mySkip is set. Without
                        ' it, the user must press "Continuă" unless ct is already 0 or less.
                        If Dialog3.Visible Then
                            If Dialog3.ct <= 0 Then
                                Dialog3.Close()
                            ElseIf mySkip Then
                                Dialog3.Cancel_Button.Text = "Continuă [ " & Dialog3.ct.ToString() & " ]"
                            Else
                                Dialog3.Cancel_Button.Text = "Continuă"
                            End If
                            If Dialog3.ct >= 0 AndAlso mySkip Then Dialog3.ct -= 1
                            nextseq("initc", dp)
                        Else
                            ' With the dialog hidden, ct is not decremented here. State 4 hands
                            ' over to modp(1) and state 5 to modp(0) once ct is 0 or less.
                            If Dialog3.ct <= 0 Then
                                If (stare = 4) Then
                                    modp(1)
                                Else
                                    modp(0)
                                End If
                                Exit Sub
                            Else
                                nextseq("initc", dp)
                            End If
                        End If
                    End If
            End Select
            ' Shows the dialog modally when it is not already open and the state is below 5 or
            ' mySkip is off. The splash screen is hidden through Invoke because it runs on its own
            ' thread. Cancel ends the process, and upx is cleared after the dialog closes.
            If (stare < 5 Or Not mySkip) AndAlso Not Dialog3.Visible Then
                If Not IsNothing(My.Application.SplashScreen) Then My.Application.SplashScreen.Invoke(New MethodInvoker(AddressOf SplashScreen1.Hide))
                If Dialog3.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    End
                End If
                upx = Nothing
            End If
        End If
    End Sub
    Function mongo_am(url As String) As IMongoDatabase
        Dim mu = New MongoUrl(url)
        ' If the URL already has a query string, "&" is used; otherwise "?".
        Dim m = url & If(url.IndexOf("?") > 0, "&", "?") & "ServerSelectionTimeout=5s&MaxConnectionIdleTime=60s&SocketTimeout=60s&ConnectTimeout=60s"
        m = m.Replace("/" & mu.DatabaseName & "?", "/admin?").Replace("://", "://" & mgpa(0) & ":" & mgpa(1) & "@")
        Return (New MongoClient(m)).GetDatabase(mu.DatabaseName)
    End Function
    ''' <summary>
    ''' An empty url connects with myMongo and sets db, mySet and myMongoAut; the result is "" on
    ''' success. A given url returns the working connection string, or "!" followed by the error
    ''' message.
    ''' </summary>
    Function mongo_connect(Optional url As String = "") As String
        Dim res = "", ms As String = "", au = New List(Of String())
        Dim murl = url, fin As Boolean = False
        If murl = "" Then murl = myMongo
        ' The second mgpa entry is replaced by the Base64 of its UTF-8 bytes unless it is exactly
        ' 40 characters long.
        If mgpa(1).Length <> 40 Then mgpa(1) = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(mgpa(1)))
        Dim mu = New MongoUrl(murl)
        Dim mf = murl & If(murl.IndexOf("?") > 0, "&", "?") & "ServerSelectionTimeout=5s&MaxConnectionIdleTime=60s&SocketTimeout=60s&ConnectTimeout=60s"
        ' When the URL has no user name, two credential pairs are tried first. The first is the
        ' current user with the uppercase hex SHA-256 of "t" plus the user name (64 characters
        ' once BitConverter's hyphens are removed). The second is a fixed account. The anonymous
        ' entry is always last.
        If IsNothing(mu.Username) Then
            Dim pass = BitConverter.ToString(HashAlgorithm.Create("SHA256").ComputeHash(Text.Encoding.UTF8.GetBytes("t" & myUsername))).Replace("-", "")
            au.Add({myUsername, pass})
            au.Add({"belrilix6u", "YOUR_DB_PASSWORD"})
        End If
        au.Add({"", ""})
        Do
            Dim cli As MongoClient = Nothing, temp As IMongoDatabase = Nothing, xc = 0
            fin = False : res = "NoConn"
            ' res starts as "NoConn" so the loop runs. Authentication errors move on to the next
            ' pair. Any other error sets xc to 10, which ends the loop without trying further
            ' pairs.
            While xc < au.Count And res <> ""
                Try
                    ms = mf
                    If au(xc)(0) <> "" Then ms = ms.Replace("://", "://" & System.Web.HttpUtility.UrlEncode(au(xc)(0)) & ":" & au(xc)(1) & "@")
                    cli = New MongoClient(ms)
                    temp = cli.GetDatabase(mu.DatabaseName)
                    ' Reading the first "sy" document proves the connection and credentials. An
                    ' empty collection yields a default oSy.
                    Dim teme As oSy = temp.GetCollection(Of oSy)("sy").Find(Builders(Of oSy).Filter.Empty).FirstOrDefault
                    If IsNothing(teme) Then teme = New oSy()
                    If url = "" Then mySet = teme
                    res = ""
                Catch ex As Exception
                    res = ex.Message
                    If res.Contains("authenticat") Or res.Contains("authorized") Then
                        xc += 1
                    Else
                        xc = 10
                    End If
                End Try
            End While
            If res = "" AndAlso url = "" Then
                db = temp
                ' The anonymous pair has an empty name, so myMongoAut changes only when a named
                ' pair succeeded.
                If au(xc)(0) <> "" Then myMongoAut = System.Web.HttpUtility.UrlEncode(au(xc)(0)) & ":" & au(xc)(1) & "@"
            ElseIf xc = 3 Then
                Try
                    cli.GetDatabase("admin").RunCommand(Of BsonDocument)(New BsonDocument From {{"createUser", mgpa(0)}, {"pwd", mgpa(1)},
                        {"roles", New BsonArray From {New BsonDocument From {{"role", "userAdminAnyDatabase"}, {"db", "admin"}},
                        New BsonDocument From {{"role", "readWriteAnyDatabase"}, {"db", "admin"}}, New BsonDocument From {{"role", "dbAdminAnyDatabase"}, {"db", "admin"}}}}})
                    res = ""
                Catch ex As Exception
                    res = ex.Message
                End Try
                Try
                    ' As administrator, creates the fixed account with readWrite on the target
                    ' database. This happens only if the database has no users yet, or if myMongo
                    ' is a localhost URL and the process runs as a Windows administrator.
                    Dim td2 = mongo_am(murl)
                    If td2.RunCommand(Of BsonDocument)(New BsonDocument("usersInfo", 1)).GetElement("users").Value.AsBsonArray.Count = 0 OrElse
                      (myMongo.StartsWith("mongodb://localhost/") AndAlso New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)) Then
                        td2.RunCommand(Of BsonDocument)(New BsonDocument From {{"createUser", au(1)(0)}, {"pwd", au(1)(1)},
                            {"roles", New BsonArray From {New BsonDocument From {{"role", "readWrite"}, {"db", td2.DatabaseNamespace.DatabaseName}}}}})
                        res = ""
                    Else
                        res = "Utilizatorul " & myUsername & " nu are permisiune de acces la baza de date!"
                    End If
                Catch ex As Exception
                    res = ex.Message
                End Try
                ' Success repeats the whole credential loop, so the newly created account gets
                ' tried.
                If res = "" Then fin = True
            End If
        Loop While fin
        If res = "" Then
            If url <> "" Then res = ms
        ElseIf url <> "" Then
            res = "!" & res
        Else
            ' For the main connection, a failure shows Dialog5; Cancel ends the process. OK
            ' retries through a recursive call that sets db and mySet itself, while this call
            ' still returns its own error text.
            If Not IsNothing(My.Application.SplashScreen) Then My.Application.SplashScreen.Invoke(New MethodInvoker(AddressOf SplashScreen1.Hide))
            If Not Dialog5.Visible Then
                If Dialog5.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    End
                Else
                    mongo_connect()
                End If
            End If
        End If
        Return res
    End Function
End Class
