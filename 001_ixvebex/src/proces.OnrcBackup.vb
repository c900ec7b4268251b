' Runs three periodic jobs of the proces class: checking one company record at a time against the
' ONRC portal's signal search, dumping the MongoDB database with mongodump on a daily or weekly
' schedule, and refreshing the update and restart state shown on Form1. bgt_onrc stores its
' results in the "cf" collection and its status in the "up" document with _id "cf". bgt_backup
' keeps its schedule and last error in mySet, which it writes back to "sy". gui_belrilix schedules
' its own next run through nextseq after each pass, except when it hands control to a restart.
Imports System.ComponentModel
Imports System.Web
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.Text.RegularExpressions

Partial Public Class proces
    Public AppPath As String
    ''' <summary>
    ''' bgt_onrc searches this by value to map the text shown on the portal back to a key, and the
    ''' first matching entry wins, so values should be unique.
    ''' </summary>
    Public onrc_cod As Dictionary(Of String, String) 'cod,ORI
    Public ver_belrilix As DateTime
    Public upk As Integer
    Public myLimit As Integer
    ''' <summary>
    ''' The field is Shared, so every proces instance uses one container, and it is replaced before
    ''' each login attempt.
    ''' </summary>
    Private Shared onrcCooks As Net.CookieContainer

    Private Sub bgt_onrc()
        bgt.ReportProgress(0, {0, "Verificare ONRC"})
        ' Without credentials the status document is left untouched, so no error is recorded.
        If mySet.onrcuser = "" OrElse mySet.onrcpass = "" Then Return
        Dim OnCf As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim OnUp As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        Dim OnUpDo As oUp
        OnUpDo = OnUp.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "cf")).FirstOrDefault()
        ' An empty stare_text means the last pass succeeded or found nothing to do, so the job
        ' runs on every call. A stored error holds retries back until 20 minutes have passed since
        ' data.
        If OnUpDo.stare_text = "" Or (DateTime.Now.ToUniversalTime - OnUpDo.data).TotalMinutes >= 20 Then
            Dim rez As oCf
            ' Only one record is handled per pass: the one with the oldest semnal among records
            ' last checked more than a day ago, so records are visited in rotation.
            rez = OnCf.Find(Builders(Of oCf).Filter.And(Builders(Of oCf).Filter.Lt(Of Long)("_id", 61917364224), Builders(Of oCf).Filter.Lt(Of DateTime)("semnal", DateTime.Now.ToUniversalTime.AddDays(-1)))) _
                .Sort(Builders(Of oCf).Sort.Ascending("semnal")).FirstOrDefault
            Dim serr As String = ""
            If Not IsNothing(rez) Then
                ' This preset message remains the result unless a later step replaces or clears
                ' it.
                serr = "Autentificarea ONRC a eșuat."
                Dim ourl As String = "https://portal.onrc.ro/ONRCPortalWeb/appmanager/myONRC/wicket/?wicket:bookmarkablePage=:ro.romsys.onrc.portal.portlets.rc.publicitate.CautareSemnal"
                Dim mysir As New accesswebpage With {.url = ourl, .metoda = "GET"}
                If mysir.go = True Then

                    ' The login text appears only when the session is not active. Otherwise the
                    ' first response is expected to already show the logged-in page.
                    If mysir.raspuns.Contains("Autentificare") Then
                        onrcCooks = New Net.CookieContainer() 'reset 4 login
                        mysir.savecookies = True
                        mysir.url = "https://portal.onrc.ro/ONRCPortalWeb/CheckGdpr?j_username=" & HttpUtility.UrlEncode(mySet.onrcuser) & "&j_password=" & HttpUtility.UrlEncode(mySet.onrcpass)
                        mysir.metoda = "GET"
                        If mysir.go = True Then
                            If mysir.raspuns.Contains("Sunteți autentificat") Then
                                mysir.url = ourl
                                mysir.metoda = "GET"
                                ' The result of this call is not checked here. The test on
                                ' "Sunteți autentificat" below decides whether the search can go
                                ' on.
                                mysir.go()
                            ElseIf mysir.raspuns.Contains("eșuată") Then
                                serr = serr & " Utilizator neautorizat"
                            End If
                        Else
                            serr = serr & " " & mysir.err
                        End If
                    End If

                    ' This test covers both paths: a session that was already active and one that
                    ' was just opened.
                    If mysir.raspuns.Contains("Sunteți autentificat") Then
                        If mysir.raspuns.Contains("Criteriu") Then
                            'cautare=x&judet=&denumire=&cui=...&tipJ=&numarInmatriculare=&anInmatriculare=
                            mysir.url = Net.WebUtility.HtmlDecode(valueintre(mysir.raspuns, " action=""", """"))
                            mysir.metoda = "POST"
                            mysir.bytearray = {}
                            ' The record's numeric _id is sent as the cui field, and all other
                            ' criteria are left empty.
                            mysir.stringdata = "cautare=x&judet=&denumire=&cui=" & rez._id.ToString & "&tipJ=&numarInmatriculare=&anInmatriculare="
                            If mysir.go Then
                                serr = ""
                                Dim onrcse As String = ""
                                'semnale%3A1">1 semnal<
                                If mysir.raspuns.Contains("semnale%3A1") Then
                                    ' The marker includes the page's exact leading whitespace, so
                                    ' it matches only when the markup's indentation is unchanged.
                                    mysir.url = Net.WebUtility.HtmlDecode(valueintre(mysir.raspuns, "                                            <a href=""", """"))
                                    mysir.metoda = "GET"
                                    If mysir.go Then
                                        ' Each match is a row whose first cell is a number, and
                                        ' the group captures the text of the next div. Example:
                                        ' captures "A" and "B", where onrc_cod maps key "K" to
                                        ' "A", give "K,B," and then "K,B".
                                        Dim rens As New Regex("<td><div>\d+<\/div><\/td>.+?<div>([^<]+)<\/div>", RegexOptions.Singleline)
                                        Dim m As Match = rens.Match(mysir.raspuns)
                                        Do While m.Success
                                            Dim tip As String = m.Groups(1).Captures(0).Value
                                            Dim gasit As Boolean = False
                                            For Each kvp As KeyValuePair(Of String, String) In onrc_cod
                                                If kvp.Value = tip Then onrcse += kvp.Key & "," : gasit = True : Exit For
                                            Next
                                            If gasit = False Then onrcse += tip & ","
                                            m = m.NextMatch()
                                        Loop
                                        onrcse = onrcse.Trim(","c)
                                    End If
                                End If
                                ' A fresh semnal moves this record to the end of the ascending
                                ' order and excludes it for at least a day.
                                rez.semnal = Date.Now
                                rez.onrcse = onrcse
                                OnCf.ReplaceOne(Builders(Of oCf).Filter.Eq(Of Long)("_id", rez._id), rez)
                            Else
                                serr = serr & "Accesarea paginii ONRC Căutare Semnal a eșuat. " & mysir.err
                            End If
                        Else
                            serr = "Pagina ONRC Căutare Semnal nu a fost găsită"
                        End If
                    End If
                Else
                    serr = serr & " " & mysir.err
                End If
            End If
            ' The status is written on every pass past the throttle, including when no record was
            ' due, which leaves stare_text empty.
            OnUp.UpdateOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "cf"), Builders(Of oUp).Update _
                .Set(Of DateTime)("data", DateTime.Now) _
                .Set(Of String)("stare_text", serr))
        End If
    End Sub
    Private Sub bgt_backup()
        bgt.ReportProgress(0, {0, "Backup"})
        Dim xsy2 As IMongoCollection(Of oSy) = db.GetCollection(Of oSy)("sy")
        Dim mymongopath As String = getmongopath()
        Dim eroare As String = ""
        If mySet.folddump <> "" AndAlso mymongopath <> "" Then
            Dim makedump As Boolean = False
            ' A value of 8 means a daily dump, triggered once more than one full day has passed
            ' since lastdump.
            If mySet.perddump = 8 Then
                makedump = (DateTime.UtcNow - mySet.lastdump).TotalDays > 1
            Else
                Dim day As Integer = mySet.perddump
                ' Other values are compared with DayOfWeek, where Sunday is 0, so a setting of 7
                ' also selects Sunday.
                If day = 7 Then day = 0
                ' Example: lastdump is a Wednesday at 22:00 and perddump is 1. The loop starts on
                ' Thursday at 22:00 and stops on Monday at 22:00, and the dump runs once UtcNow
                ' reaches that point.
                Dim nextday As Date = mySet.lastdump.AddDays(1)
                Do Until nextday.DayOfWeek = day
                    nextday = nextday.AddDays(1)
                Loop
                makedump = nextday <= DateTime.UtcNow
            End If

            If makedump = True Then
                'setup variables
                Dim mydir As String = mySet.folddump & "\" & Date.Now.ToString("yyyy-MM-dd_HH-mm")
                ' The credential string is inserted after the scheme so MongoUrl can supply a
                ' username and password for the mongodump arguments.
                Dim myurl As New MongoUrl(myMongo.Replace("://", "://" & myMongoAut))
                Dim myprocess As ProcessStartInfo = New ProcessStartInfo(mymongopath & "\bin\mongodump.exe") With {
                    .Arguments = "--host=""" & myurl.Server.Host & """ --port=""" & myurl.Server.Port & """ --username=""" & myurl.Username & """ --password=""" & myurl.Password & """ --db=""" & myurl.DatabaseName & """ --out=""" & mydir & """",
                    .WindowStyle = ProcessWindowStyle.Hidden,
                    .CreateNoWindow = True
                    }
                'do backup
                Try
                    If mySet.daysdump > 0 Then
                        Dim myDateRegex As New Regex("^\d{4}-\d{2}-\d{2}_\d{2}-\d{2}$")
                        ' The names are zero-padded and fixed-width, so string order matches time
                        ' order. With daysdump 7, folders dated before the day seven days ago are
                        ' deleted, and folders from that day itself are kept.
                        Dim oldestDate As String = Date.Now.AddDays(-mySet.daysdump).ToString("yyyy-MM-dd_00-00")
                        If IO.Directory.Exists(mySet.folddump) = False Then IO.Directory.CreateDirectory(mySet.folddump)
                        For Each xdir As IO.DirectoryInfo In New IO.DirectoryInfo(mySet.folddump).GetDirectories("*", IO.SearchOption.TopDirectoryOnly)
                            If myDateRegex.IsMatch(xdir.Name) AndAlso xdir.Name < oldestDate Then IO.Directory.Delete(xdir.FullName, True)
                        Next
                    End If
                    ' lastdump is saved before mongodump starts, so a failed dump waits for the
                    ' next scheduled slot instead of repeating on every pass.
                    mySet.lastdump = Date.Now
                    mySet.dumperr = ""
                    xsy2.ReplaceOne(Builders(Of oSy).Filter.Eq(Of Integer)("_id", 0), mySet)
                    If IO.Directory.Exists(mydir) = False Then IO.Directory.CreateDirectory(mydir)
                    Using dumpproc As Process = Process.Start(myprocess)
                        ' The background pass blocks here until mongodump exits, and a non-zero
                        ' exit code is recorded as an error.
                        dumpproc.WaitForExit()
                        If dumpproc.ExitCode <> 0 Then eroare = "(" & myUsername & ") mongodump: " & dumpproc.ExitCode.ToString & Environment.NewLine & myprocess.FileName
                    End Using
                Catch ex As Exception
                    eroare = "(" & myUsername & ") " & ex.Message & Environment.NewLine &
                        myprocess.FileName
                End Try
                If eroare <> "" Then
                    mySet.dumperr = eroare
                    xsy2.ReplaceOne(Builders(Of oSy).Filter.Eq(Of Integer)("_id", 0), mySet)
                End If
            End If
        End If
        ' A stored error is shown only when no other message occupies the infobox, and it keeps
        ' showing on later passes until a dump succeeds.
        If mySet.dumperr <> "" AndAlso myInfobox = "" Then myInfobox = "Backup eșuat: " & mySet.dumperr
        ' Only a message this method set itself, recognized by its prefix, is cleared.
        If mySet.dumperr = "" AndAlso myInfobox.StartsWith("Backup eșuat") = True Then myInfobox = ""
    End Sub

    Public Sub gui_belrilix()
        set_load_db()
        ' This evaluates as (WindowState = Minimized) = False, so the block runs only while the
        ' form is not minimized.
        If Form1.WindowState = FormWindowState.Minimized = False Then
            Form1.showtabel(False)

            ' While upk is positive, each call in the first five seconds of a minute decrements
            ' it, and autoupdate runs once it is zero or below. Once upk is negative, both steps
            ' happen on every call.
            If Date.Now.Second <= 5 Or upk < 0 Then
                If upk <= 0 Then autoupdate(True)
                upk -= 1
            End If

            ' A last-write time that differs from myExeDate means the executable on disk has been
            ' replaced since startup.
            If myExeDate <> New IO.FileInfo(AppPath & "ixvebex.exe").LastWriteTimeUtc Then
                ' upx is set only once, so repeated passes count down toward a single deadline
                ' five minutes away.
                If upx = Nothing Then upx = Date.Now.AddMinutes(5)
                Form1.btn_update.Text = "Repornește"
                Form1.iver.Text = "BelriLix va reporni în " & Math.Ceiling((upx - Date.Now).TotalMinutes) & " minute pentru a finaliza actualizarea"
                Form1.btn_update.Visible = True
                Form1.iver.Visible = True
                ' Cancelling both workers before scheduling "restart" stops any background pass
                ' still running. Exit Sub skips rescheduling gui_belrilix.
                If (upx - Date.Now).TotalMinutes <= 0 Then
                    If Not IsNothing(Form1.pr.bgt) Then Form1.pr.bgt.CancelAsync()
                    If Not IsNothing(Form1.pr.bgt_pr) Then Form1.pr.bgt_pr.CancelAsync()
                    nextseq("restart", 1000)
                    Exit Sub
                End If
            Else
                If myExeDate < ver_belrilix Then
                    Form1.btn_update.Text = "Actualizează"
                    Form1.iver.Text = "Este disponibilă o nouă versiune a aplicației BelriLix din " & ver_belrilix.ToLocalTime.ToString("dd.MM.yyyy HH:mm")
                    Form1.btn_update.Visible = True
                    Form1.iver.Visible = True
                Else
                    Form1.btn_update.Visible = False
                    Form1.iver.Visible = False
                End If
            End If

            If modpasiv = 2 Then updateprogress("Pasiv")
        End If

        ' Example: a myLimit of 12400 rounds to 12 and gives 17000. Math.Round rounds halves to
        ' even, so 2500 gives 2 and then 7000.
        Dim cx As Double = (Math.Round(myLimit / 1000) + 5) * 1000
        nextseq("gui_belrilix", CInt(cx))
    End Sub
End Class
