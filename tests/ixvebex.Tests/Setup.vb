Imports System.IO
Imports MongoDB.Driver
Imports Xunit

' Form1.pr is shared by the whole program, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What each test of part 001 starts from: an AppData folder of its own (XDG_CONFIG_HOME) with a
''' myset.xml naming a database of its own on the MongoDB stand-in (or BELRILIX_TEST_MONGO) and,
''' when BELRILIX_TEST_HOSTS is set, the web stand-in; then proces.init as Form1_Load runs it. The
''' licence check that init queues never runs here (no message loop): the tests begin behind it.
''' </summary>
Public Class Setup
    Implements IDisposable

    Public ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "ixv_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly url As String = If(Environment.GetEnvironmentVariable("BELRILIX_TEST_MONGO"), "mongodb://localhost:27017") & "/ixv_" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Public ReadOnly pr As proces

    Shared Sub New()
        ' The Windows zone ids that the code asks for, found as Europe/Bucharest (as ./run does).
        Dim tz As String = Path.Combine(Path.GetTempPath(), "belrilix-tz")
        If Not File.Exists(Path.Combine(tz, "E. Europe Standard Time")) Then
            Directory.CreateDirectory(tz)
            For Each f In Directory.GetFiles("/usr/share/zoneinfo", "*", SearchOption.AllDirectories)
                Dim t = Path.Combine(tz, f.Substring("/usr/share/zoneinfo/".Length))
                Directory.CreateDirectory(Path.GetDirectoryName(t))
                If Not File.Exists(t) Then File.Copy(f, t)
            Next
            File.Copy("/usr/share/zoneinfo/Europe/Bucharest", Path.Combine(tz, "GTB Standard Time"), True)
            File.Copy("/usr/share/zoneinfo/Europe/Bucharest", Path.Combine(tz, "E. Europe Standard Time"), True)
        End If
        Environment.SetEnvironmentVariable("TZDIR", tz)
        ' Mono fixes the user's certificate store and key folders at their first use in the
        ' process, from XDG_CONFIG_HOME, which each test changes: use them first here.
        TestCert.InStore()
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(dir, "IxveBex"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        Dim hosts = Environment.GetEnvironmentVariable("BELRILIX_TEST_HOSTS")
        File.WriteAllText(Path.Combine(dir, "IxveBex", "myset.xml"),
            "<belrilix><mongo>" & url & "</mongo>" & If(hosts Is Nothing, "", "<hosts>" & hosts & "</hosts>") & "</belrilix>")
        pr = New proces
        Form1.pr = pr
        pr.init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The licence check that init queued stays queued no longer.
        pr.nextseq("")
        Dim u As New MongoUrl(url)
        Call New MongoClient(u).DropDatabase(u.DatabaseName)
        Directory.Delete(dir, True)
    End Sub
End Class
