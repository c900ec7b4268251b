Imports System.IO
Imports MongoDB.Driver
Imports Xunit

''' <summary>
''' The start behind the licence check (issue 4): with the test certificate licensed, start2 in
''' active mode shows the main window and starts the background worker, which runs its jobs.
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
            ' What checkupdate leaves for start2: the licensed certificate, active mode; the
            ' database was set up (Dialog28) and this user holds the active role.
            Dim key = Behind.Licensed(s.pr)
            s.pr.modpasiv = 0
            Dim up = s.pr.db.GetCollection(Of oUp)("up")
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
                ' The worker took the declaration in and analysed it.
                Dim de = s.pr.db.GetCollection(Of oDe)("de"), t = Date.Now.AddSeconds(60)
                Do Until de.CountDocuments(Function(x) x.cui = 1590082 AndAlso x.stare_tip > 0) > 0 OrElse Date.Now > t
                    Threading.Thread.Sleep(200)
                Loop
                Assert.Equal("D100", de.Find(Function(x) x.cui = 1590082).First.tip)
                Assert.False(File.Exists(Path.Combine(import, "d100.xml")))
            Finally
                ' The workers end here: their completions (posted to this thread) run in this test.
                Dim ws = {s.pr.bgt, s.pr.bgt_pr}.Where(Function(w) w IsNot Nothing).ToArray
                For Each w In ws
                    w.CancelAsync()
                Next
                Assert.True(Pump(Function() ws.All(Function(w) Not w.IsBusy), 60), "the workers did not stop")
                f1.Hide()
            End Try
        End Using
    End Sub
End Class
