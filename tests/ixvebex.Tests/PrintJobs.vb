Imports System.IO
Imports System.ComponentModel
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports Xunit

''' <summary>
''' The print worker: a job in the print queue pr goes to the PDF printer through the Adobe Reader
''' stand-in (stubs/print/AcroRd32) found in the registry. Needs CUPS running with a cups-pdf
''' printer as the default destination (README).
''' </summary>
Public Class PrintJobs
    <Fact>
    Public Sub QueuedJobReachesThePrinter()
        Using s As New Setup
            ' Adobe Reader, as its installer registers it (the run script does the same).
            Dim reader = Path.Combine(Behind.Repo, "stubs", "print", "AcroRd32")
            Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe")
                k.SetValue("", reader)
            End Using
            s.pr.set_load_db()
            MakePdf(Path.Combine(s.dir, "p.pdf"), "Recipisa de test")
            Dim id = New GridFSBucket(s.pr.db).UploadFromBytes("p.pdf", File.ReadAllBytes(Path.Combine(s.dir, "p.pdf")))
            Dim q = s.pr.db.GetCollection(Of oPr)("pr")
            Dim job As New oPr With {._id = ObjectId.GenerateNewId, .file_PDF = id, .srv = False, .usn = s.pr.myUsername, .delete = True}
            q.InsertOne(job)
            Dim printed = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
            Dim w As New BackgroundWorker With {.WorkerSupportsCancellation = True}
            s.pr.bgt_pr = w
            AddHandler w.DoWork, Sub(o, e) Inv(s.pr, "bg_print", o, e)
            w.RunWorkerAsync()
            Dim t = Date.Now.AddSeconds(30)
            Do Until (q.CountDocuments(Function(x) True) = 0 AndAlso Directory.Exists(printed) AndAlso Directory.GetFiles(printed, job._id.ToString & "*").Length > 0) OrElse Date.Now > t
                Threading.Thread.Sleep(200)
            Loop
            w.CancelAsync()
            Assert.Equal(0, q.CountDocuments(Function(x) True))
            Assert.Single(Directory.GetFiles(printed, job._id.ToString & "*"))
            ' Printed with delete set: the file leaves the database too.
            Assert.Empty(New GridFSBucket(s.pr.db).Find(Builders(Of GridFSFileInfo).Filter.Eq(Function(x) x.Id, id)).ToList)
        End Using
    End Sub
End Class
