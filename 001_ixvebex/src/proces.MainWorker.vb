' Runs the app's background work loop and its helpers. Several instances coordinate through the
' "nn" record in the "up" collection, and only the instance whose username is stored there runs
' the task sequence. That sequence runs once per cycle, with the signing, transmission and SPV
' steps limited to modpasiv = 0, and a few steps throttled by their own timestamps. Each cycle
' ends with a five-second pause that can be cancelled. The helpers throttle use of the current
' certificate, pick a certificate from the "cf" collection, and relay progress to Form1.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Threading
Imports MongoDB.Driver

Partial Public Class proces
    ''' <summary>
    ''' bg_ready reads this after the worker stops: when True it closes the form instead of showing
    ''' the pause state.
    ''' </summary>
    Public closing As Boolean
    ''' <summary>
    ''' Sliding-window limiter for myCurrentCert, returning True when the certificate is saturated.
    ''' It prunes timestamps older than 5 minutes, counts those from the last minute, and records a
    ''' new use only when the count is below limoauth. Example with limoauth = 3 and entries at -6
    ''' min, -30 s, -20 s and -10 s: the first entry is removed, the count is 3, so the call returns
    ''' True and adds nothing.
    ''' </summary>
    Private Function spike() As Boolean
        Dim locIdxExpired As Integer = -1, locIdxLastExpired As Integer = -1, exp5min As DateTime, dtExpired As DateTime, locNrUsage As Integer
        exp5min = DateTime.Now.AddMinutes(-5)
        dtExpired = DateTime.Now.AddMinutes(-1)
        locNrUsage = 0
        If Not qrs.ContainsKey(myCurrentCert) Then qrs.Add(myCurrentCert, New List(Of DateTime))
        For Each liRunX In qrs(myCurrentCert)
            locIdxExpired += 1
            If liRunX < exp5min Then locIdxLastExpired = locIdxExpired
            If liRunX >= dtExpired Then locNrUsage += 1
        Next

        ' Times are appended with DateTime.Now, so expired entries form a prefix, and removing up
        ' to the last expired index drops them all.
        If locIdxLastExpired >= 0 Then qrs(myCurrentCert).RemoveRange(0, locIdxLastExpired + 1)
        If locNrUsage >= limoauth Then
            spike = True
        Else
            qrs(myCurrentCert).Add(DateTime.Now)
            spike = False
        End If
    End Function
    ''' <summary>
    ''' An empty result means either a non-OAuth certificate was selected or no cf record or
    ''' certificate exists, in which case myCurrentCert is left unchanged. For an OAuth certificate,
    ''' myCurrentCert is still switched but a message is returned.
    ''' </summary>
    Private Function SetCurrentCertByCUI(ByRef cui As Long) As String
        Dim cf = db.GetCollection(Of oCf)("cf")
        Dim mes As String = ""
        Dim myCf = cf.Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault()
        If Not IsNothing(myCf) AndAlso myCf.cert <> "" Then
            If myCerts.ContainsKey(myCf.cert) Then
                myCurrentCert = myCf.cert
                If myCerts(myCf.cert).ii = "OAuth" Then mes = "OAuth"
            Else
                mes = "Inexistent"
            End If
        End If
        ' mes is only set when myCf was found, so myCf.cert is always available here. The message
        ' lists every non-OAuth certificate key, separated by ", " with the trailing separator
        ' removed.
        If mes <> "" Then
            Dim lips As String = ""
            For Each kvp In myCerts
                If kvp.Value.ii <> "OAuth" Then
                    lips = lips & kvp.Key & ", "
                End If
            Next
            If lips.Length > 0 Then lips = lips.Substring(0, lips.Length - 2)
            mes = mes & ": Token-ul aferent certificatului «" & myCf.cert & "» nu este introdus în PC. Există doar: " & lips
        End If
        ' Runs on every path, including when the certificate was not switched.
        SetCurrentCertPin()
        Return mes
    End Function
    Private Sub SetCurrentCertPin()
        ' Builds an RSA provider from the token's cspp for the current certificate. It does this
        ' only in modpasiv 0 and only when both the certificate and its token are known. Any
        ' exception is discarded.
        If modpasiv = 0 AndAlso myCerts.ContainsKey(myCurrentCert) Then
            If myTokens.ContainsKey(myCerts(myCurrentCert).sn) Then
                Try
                    Dim rsa As New RSACryptoServiceProvider(myTokens(myCerts(myCurrentCert).sn).cspp)
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' UserState is a two-element array holding the progress bar style and the status text. A
    ''' percentage of 0 hides the bar, as in the "Idle" report each cycle.
    ''' </summary>
    Public Sub bgt_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Form1.pgr.Visible = (e.ProgressPercentage > 0)
        Form1.pgr.Value = e.ProgressPercentage
        Form1.pgr.Style = e.UserState(0)
        updateprogress(e.UserState(1))
    End Sub
    Private Sub bg_belrilix(sender As Object, e As DoWorkEventArgs)
        Dim ups = db.GetCollection(Of oUp)("up")
        ' Starting at DateTime(0) makes the e-mail, certificate and backup steps due on the first
        ' cycle. Reporting instead waits its first 1200 s.
        Dim recsEmail As DateTime = New DateTime(0)
        Dim recsBkp As DateTime = New DateTime(0)
        Dim recsCerts As DateTime = New DateTime(0)
        Dim recsReporting As DateTime = DateTime.Now
        If modpasiv < 2 Then folder_clear(AppData & "temp\", DateTime.Now.AddMonths(-1))

        Do Until bgt.CancellationPending
            Dim mypasive As Boolean = False
            Dim mypassed As Boolean = False
            ' A missing "nn" record means no lease is taken and no task runs.
            Dim rup As oUp = ups.Find(Builders(Of oUp).Filter.Eq("_id", "nn")).FirstOrDefault()
            If Not IsNothing(rup) Then
                NNUsername = rup.stare_text
                If NNUsername = myUsername Then
                    mypasive = (modpasiv < 2)
                    mypassed = True
                Else
                    ' Another instance's lease is taken over when its stare_tip is above this
                    ' modpasiv or its heartbeat is older than inPasivMin minutes. Example: holder
                    ' 1, this 0 gives a takeover. The tasks only start on the next cycle, once the
                    ' username matches.
                    Dim mySupr As Boolean = (rup.stare_tip > modpasiv)
                    Dim mySent As DateTime = rup.data.ToLocalTime()
                    If mySupr Or mySent.AddMinutes(inPasivMin) < DateTime.Now Then mypassed = True
                End If
                ' Rewriting the record acts as the heartbeat that keeps other instances from
                ' taking over.
                If mypassed Then
                    rup.data = DateTime.Now
                    rup.stare_tip = modpasiv
                    rup.stare_text = myUsername
                    ups.ReplaceOne(Builders(Of oUp).Filter.Eq("_id", "nn"), rup)
                End If
            End If
            If mypasive Then
                If Not bgt.CancellationPending Then bgt_oauth()
                If Not bgt.CancellationPending Then bgt_findnew()
                ' Shares recsEmail's 60-second window, which is only reset after bgt_emailing
                ' further down.
                If Not bgt.CancellationPending AndAlso (DateTime.Now - recsEmail).TotalSeconds >= 60 Then bgt_ftpfindnew()
                If Not bgt.CancellationPending Then bgt_folderio()
                If Not bgt.CancellationPending Then bgt_analysenew()
                If Not bgt.CancellationPending Then bgt_denumirifirme()
            End If
            ''-----------------------------------------------------------
            If mypasive AndAlso modpasiv = 0 Then
                If Not bgt.CancellationPending Then bgt_semnare()
                If Not bgt.CancellationPending Then bgt_verificare()
                If Not bgt.CancellationPending Then bgt_transmite()
                If Not bgt.CancellationPending Then bgt_stare()
                If Not bgt.CancellationPending Then bgt_recipisa()
            End If
            If mypasive Then
                If Not bgt.CancellationPending Then bgt_diverse()
                If Not bgt.CancellationPending Then bgt_faverificare()
                If Not bgt.CancellationPending Then bgt_fatransmite()
                If Not bgt.CancellationPending Then bgt_fastare()
                If Not bgt.CancellationPending Then bgt_faraspuns()
                If Not bgt.CancellationPending Then bgt_faupdate()
                If Not bgt.CancellationPending Then bgt_trverificare()
                If Not bgt.CancellationPending Then bgt_trtransmite()
                If Not bgt.CancellationPending Then bgt_trstare()
                If Not bgt.CancellationPending Then bgt_trupdate()
            End If
            ''-----------------------------------------------------------
            If mypasive AndAlso modpasiv = 0 Then
                If Not bgt.CancellationPending Then bgt_spvtransmite()
                If Not bgt.CancellationPending Then bgt_spvupdate()
                If Not bgt.CancellationPending Then bgt_spvdescarca()
            End If
            ''------------------------------------------------------------------------------------
            If mypasive Then
                If Not bgt.CancellationPending Then bgt_activitati()
                If Not bgt.CancellationPending Then bgt_facturare()
                If Not bgt.CancellationPending AndAlso (DateTime.Now - recsEmail).TotalSeconds >= 60 Then
                    bgt_emailing()
                    recsEmail = DateTime.Now
                End If
                If Not bgt.CancellationPending Then bgt_emailtrimite()
                If Not bgt.CancellationPending Then bgt_onrc()
                If Not bgt.CancellationPending AndAlso (DateTime.Now - recsReporting).TotalSeconds >= 1200 Then
                    bgt_reporting()
                    recsReporting = DateTime.Now
                End If
                If Not bgt.CancellationPending AndAlso Not mySet.fistrict AndAlso (DateTime.Now - recsCerts).TotalSeconds >= 3600 Then
                    bgt_certs()
                    recsCerts = DateTime.Now
                End If
                If Not bgt.CancellationPending AndAlso mySet.perddump > 0 AndAlso (DateTime.Now - recsBkp).TotalSeconds >= 600 Then
                    bgt_backup()
                    recsBkp = DateTime.Now
                End If
            End If
            ''-----------------------------------------------------------
            bgt.ReportProgress(0, {0, "Idle"})
            ' Sleeps in one-second steps so a cancellation ends the loop within about a second.
            For k = 0 To 4
                If bgt.CancellationPending Then Exit Do
                Thread.Sleep(1000)
            Next
        Loop
        If bgt.CancellationPending Then e.Cancel = True
    End Sub
    Private Sub bg_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        bgt = Nothing
        Try
            ' Setting stare_tip to 2 on this user's record lets any instance with modpasiv below 2
            ' take the lease at once.
            db.GetCollection(Of oUp)("up").UpdateOne(Builders(Of oUp).Filter.Eq("stare_text", myUsername), Builders(Of oUp).Update.Set("stare_tip", 2))
        Catch ex As Exception
        End Try
        If closing Then
            updateprogress("Închidere")
            Form1.Close()
        ElseIf IsNothing(e.Error) Then
            updateprogress("Pauză")
        Else
            ' After the error is shown, End terminates the whole process.
            MessageBox.Show("A apărut o eroare la " & Form1.statuslabel.Text & Environment.NewLine & e.Error.Message & " " & e.Error.StackTrace.Trim(), "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If
    End Sub
    Public Sub bg_drag(sender As Object, e As DoWorkEventArgs)
        ' e.Argument is indexed as a three-element array whose items are passed to upload_files in
        ' order.
        e.Result = upload_files(e.Argument(0), e.Argument(1), e.Argument(2))
    End Sub
End Class
