Imports System.IO
Imports System.Reflection
Imports MongoDB.Driver
Imports Xunit

''' <summary>
''' The start behind the licence check: with the test certificate licensed, start2 in
''' active mode shows the main window and starts the background worker, which runs its jobs; and
''' what stops the running program to start it again (reload, restart).
''' </summary>
Public Class StartJobs
    <Fact>
    Public Sub Start2InActiveModeRunsTheJobs()
        Using s As New Setup
            ' Form1 loads as the program starts (its Load runs init); the licence check that init
            ' queues is stopped.
            Dim f1 = MainForm()
            f1.Show()
            Quiet(s.pr)
            ' What checkupdate leaves for start2: the licensed certificate, active mode, the update
            ' check begun (autoupdate: upk; its updatedocs seeds the lists' "up" records, which the
            ' jobs read, e.g. bgt_activitati "gf"); the database was set up (Dialog28) and this user
            ' holds the active role.
            Dim key = Behind.Licensed(s.pr)
            s.pr.modpasiv = 0
            s.pr.upk = 60
            Dim up = s.pr.db.GetCollection(Of oUp)("up")
            up.InsertMany({"de", "fa", "fv", "tr", "tv", "sp", "sv", "cf", "em", "et", "st", "gf"}.Select(Function(x) New oUp With {._id = x}))
            up.InsertOne(New oUp With {._id = "db", .data = Date.Now})
            up.InsertOne(New oUp With {._id = "nn", .data = Date.Now, .stare_tip = 0, .stare_text = s.pr.myUsername})
            ' A declaration dropped in the import folder, for the worker's first pass.
            Dim import = Path.Combine(s.dir, "import")
            Directory.CreateDirectory(import)
            File.WriteAllText(Path.Combine(import, "d100.xml"), "<?xml version=""1.0""?><declaratie100 xmlns=""mfp:anaf:dgti:d100:declaratie:v3"" luna=""3"" an=""2025"" cui=""1590082"" den=""Firma Test""/>")
            s.pr.db.GetCollection(Of oSy)("sy").UpdateOne(Builders(Of oSy).Filter.Empty, Builders(Of oSy).Update.Set(Function(x) x.sfolder, import))
            Try
                s.pr.start2()
                ' The steps start2 queues on the sequencer (the interface's checks) are not this test's.
                Quiet(s.pr)
                Assert.True(f1.Visible)
                Assert.True(s.pr.bgt.IsBusy)
                Assert.True(s.pr.bgt_pr.IsBusy)
                ' The worker took the declaration in and analysed it, and ended that pass (all its
                ' jobs ran: it reports "Idle" before it sleeps).
                Dim de = s.pr.db.GetCollection(Of oDe)("de"), done = False
                AddHandler s.pr.bgt.ProgressChanged, Sub(o, e) done = done OrElse (e.UserState(1) = "Idle" AndAlso de.CountDocuments(Function(x) x.cui = 1590082 AndAlso x.stare_tip > 0) > 0)
                Assert.True(Pump(Function() done, 120), "the worker's pass did not end")
                Assert.Equal("D100", de.Find(Function(x) x.cui = 1590082).First.tip)
                Assert.False(File.Exists(Path.Combine(import, "d100.xml")))
            Finally
                Stopped(s.pr)
                f1.Hide()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The first active start on an empty database: initc collects the user's certificates (its
    ''' dialog is passed over; a licence would let them through), checkupdate's start2 opens the
    ''' quick setup (Dialog28), where the account is checked on mail.&lt;domain&gt;, port 465, TLS,
    ''' and "Închide" saves the user under the certificate's name before "(" with the account; then
    ''' the program goes on in active mode and keeps the settings in the database.
    ''' </summary>
    <Fact>
    Public Sub QuickSetupSavesTheCheckedAccount()
        Using s As New Setup
            Dim f1 = MainForm()
            f1.Show()
            Quiet(s.pr)
            TestCert.InStore()
            s.pr.modpasiv = 2
            s.pr.initc()
            For Each c As proces.oCert In CType(Fld(s.pr, "csCerts"), IDictionary).Values
                c.va = True
            Next
            s.pr.modpasiv = 0
            Dim rez = ""
            Dim tm As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler tm.Tick, Sub()
                                    Dim d = Application.OpenForms.OfType(Of Dialog28).FirstOrDefault
                                    If d Is Nothing Then Exit Sub
                                    Dim t As Label = Fld(d, "emreztxt")
                                    If rez = "" Then
                                        rez = "Verificare..."
                                        Fld(d, "femail").Text = "contabil@belrilix.test"
                                        Fld(d, "femailpass").Text = "contabil123"
                                        Inv(d, "femail_Leave", d, EventArgs.Empty)
                                    ElseIf t.Text <> "Verificare..." Then
                                        rez = t.Text
                                        tm.Stop()
                                        CType(Fld(d, "TabControl1"), TabControl).SelectedIndex = 3
                                        CType(Fld(d, "btn_fwd"), Button).PerformClick()
                                    End If
                                End Sub
            Try
                s.pr.checkupdate()
                Quiet(s.pr)
                Assert.Equal("Conexiune OK", rez)
                Assert.True(f1.Visible AndAlso s.pr.bgt.IsBusy)
                Dim u = s.pr.db.GetCollection(Of oSy)("sy").Find(Builders(Of oSy).Filter.Empty).First.users(s.pr.myUsername)
                Assert.Equal({"Test Belrilix ", "contabil@belrilix.test", "contabil123", "mail.belrilix.test", "465"}, {u.nume, u.email, u.emailpass, u.smtp, u.smtpport})
            Finally
                tm.Dispose()
                Stopped(s.pr)
                f1.Hide()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Reîncarcă in the token dialog (Dialog1, opened from the main window's token button):
    ''' the workers are stopped and waited for, MongoDB is connected again and the certificates
    ''' are read again from the store and checked with the licence server, whose refusal shows the
    ''' licence dialog (Dialog3); there the user picks passive mode.
    ''' </summary>
    <Fact>
    Public Sub ReloadChecksTheCertificatesAgain()
        Using s As New Setup
            Running(s)
            Dim db0 = s.pr.db, d1 = DefaultForm("Dialog1"), d3 = DefaultForm("Dialog3")
            Dim sta = "", stare = "", waited = False
            AddHandler d3.Shown, Sub()
                                     waited = s.pr.bgt Is Nothing AndAlso s.pr.bgt_pr Is Nothing
                                     sta = d3.Controls.Find("sta", True)(0).Text
                                     For Each r As DataGridViewRow In CType(d3.Controls.Find("DataGridView1", True)(0), DataGridView).Rows
                                         If r.Cells("ser").Value = TestCert.Cert.SerialNumber Then stare = r.Cells("stare").Value
                                     Next
                                     CType(d3.Controls.Find("btnmodpasiv", True)(0), Button).PerformClick()
                                     ' The passive start that it queues is not this test's.
                                     Quiet(s.pr)
                                 End Sub
            Try
                d1.Show()
                CType(Fld(d1, "btnreload"), Button).PerformClick()
                Assert.False(d1.Visible)
                Assert.True(Pump(Function() sta <> "", 60), "the certificates were not checked again")
                Assert.True(waited, "the check ran before the workers stopped")
                Assert.NotSame(db0, s.pr.db)
                Assert.Equal("Nu aveți licență pentru niciun certificat.", sta)
                Assert.Equal("Fără licență BelriLix", stare)
                Assert.Equal(2, s.pr.modpasiv)
            Finally
                Stopped(s.pr)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A new build on disk (gui_belrilix, the sequencer's step): once the countdown shown in the
    ''' main window has run out, the workers are stopped and the restart step waits for them, then
    ''' starts the program again (Application.Restart, which the test host's app domain refuses: it
    ''' has no entry assembly; it would close the windows and start this process's command line).
    ''' </summary>
    <Fact>
    Public Sub NewBuildRestartsOnceTheWorkersStop()
        Using s As New Setup
            Dim f1 = Running(s)
            ' When the last worker has ended, the step that the sequencer would run next.
            Dim ws = {s.pr.bgt, s.pr.bgt_pr}, pending = ""
            For Each w In ws
                AddHandler w.RunWorkerCompleted, Sub()
                                                     If s.pr.bgt Is Nothing AndAlso s.pr.bgt_pr Is Nothing Then
                                                         pending = Fld(s.pr, "nextoperation")
                                                         Quiet(s.pr)
                                                     End If
                                                 End Sub
            Next
            Try
                s.pr.myExeDate = s.pr.myExeDate.AddHours(-1)
                s.pr.upx = Date.Now.AddSeconds(-1)
                s.pr.gui_belrilix()
                Assert.Equal("Repornește", Fld(f1, "btn_update").Text)
                Assert.True(ws.All(Function(w) w.CancellationPending))
                ' The sequencer runs the step while the workers' completions are still to come.
                Inv(s.pr, "tk", Nothing, EventArgs.Empty)
                Assert.True(CType(Fld(s.pr, "tm"), Timer).Enabled AndAlso Fld(s.pr, "nextoperation") = "restart", "restart did not wait")
                Assert.True(Pump(Function() pending <> "", 60), "the workers did not stop")
                Assert.Equal("restart", pending)
            Finally
                Quiet(s.pr)
                Stopped(s.pr)
            End Try
            Assert.Null(Assembly.GetEntryAssembly())
            Assert.Throws(Of NotSupportedException)(Sub() s.pr.restart())
        End Using
    End Sub

    ''' <summary>
    ''' The program running in active mode, as start2 leaves it behind the licence check: Form1
    ''' shown, the workers started (no user holds the active role, so they only wait).
    ''' </summary>
    Private Shared Function Running(s As Setup) As Form1
        Dim f1 = MainForm()
        f1.Show()
        Quiet(s.pr)
        Behind.Licensed(s.pr)
        s.pr.modpasiv = 0
        s.pr.upk = 60
        s.pr.db.GetCollection(Of oUp)("up").InsertOne(New oUp With {._id = "db", .data = Date.Now})
        s.pr.start2()
        Quiet(s.pr)
        Assert.True(s.pr.bgt.IsBusy AndAlso s.pr.bgt_pr.IsBusy)
        Return f1
    End Function

    ''' <summary>
    ''' Ends the workers that are still running; their completions (posted to this thread) run here.
    ''' </summary>
    Private Shared Sub Stopped(pr As proces)
        Dim ws = {pr.bgt, pr.bgt_pr}.Where(Function(w) w IsNot Nothing).ToArray
        For Each w In ws
            w.CancelAsync()
        Next
        Assert.True(Pump(Function() ws.All(Function(w) Not w.IsBusy), 60), "the workers did not stop")
    End Sub
End Class
