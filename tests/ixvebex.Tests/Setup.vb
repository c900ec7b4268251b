Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports MongoDB.Driver
Imports Xunit

' Form1.pr is shared by the whole program, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What each test of part 001 starts from: an AppData folder of its own (XDG_CONFIG_HOME) with a
''' myset.xml naming a database of its own on the MongoDB stand-in (or BELRILIX_TEST_MONGO) and,
''' when BELRILIX_TEST_HOSTS is set, the web stand-in; then proces.init as Form1_Load runs it. The
''' licence check that init queues is stopped at once: the tests begin behind it. Each test starts
''' with no form of an earlier test open, no WinForms timer of one pending, and its workers'
''' completions posted to its own thread (see OneThread); a modal window left open for a minute
''' is closed and fails the test (Watch) instead of hanging the run.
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
        For Each f In GetType(Form1).GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
            If Not f.IsInitOnly Then form1Shared(f) = f.GetValue(Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Form1's shared fields (the lists' filters and sort orders, the search texts) as the program
    ''' starts with them: one test's search must not filter another's lists.
    ''' </summary>
    Private Shared ReadOnly form1Shared As New Dictionary(Of FieldInfo, Object)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(dir, "IxveBex"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        Dim hosts = Environment.GetEnvironmentVariable("BELRILIX_TEST_HOSTS")
        File.WriteAllText(Path.Combine(dir, "IxveBex", "myset.xml"),
            "<belrilix><mongo>" & url & "</mongo>" & If(hosts Is Nothing, "", "<hosts>" & hosts & "</hosts>") & "</belrilix>")
        Clean()
        For Each f In form1Shared
            f.Key.SetValue(Nothing, f.Value)
            If TypeOf f.Value Is IDictionary Then CType(f.Value, IDictionary).Clear()
        Next
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        pr = New proces
        Form1.pr = pr
        pr.init()
        Quiet(pr)
        dog = New System.Threading.Timer(AddressOf Watch, Nothing, 1000, 1000)
    End Sub

    ''' <summary>Closes every open form and the My.Forms default instances; disarms every timer.</summary>
    Private Shared Sub Clean()
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
        Dim forms = DefaultForms()
        For Each p In forms.GetType.GetProperties.Where(Function(x) GetType(Form).IsAssignableFrom(x.PropertyType))
            If forms.GetType.GetField("m_" & p.Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)?.GetValue(forms) IsNot Nothing Then p.SetValue(forms, Nothing)
        Next
        Isolate()
    End Sub

    Private dog As System.Threading.Timer
    Private ReadOnly seen As New Dictionary(Of Form, Date), closed As New List(Of String)

    Private Sub Watch(state As Object)
        Try
            For Each f In Application.OpenForms.Cast(Of Form).ToList.Where(Function(x) x.Visible AndAlso x.Modal)
                If Not seen.ContainsKey(f) Then seen(f) = Date.Now
                If Date.Now - seen(f) > TimeSpan.FromSeconds(60) Then
                    Dim msg As Object = ""
                    Try
                        msg = Fld(f, "msgbox_text") ' Mono's MessageBoxForm draws its text itself
                    Catch ex As MissingMemberException
                    End Try
                    SyncLock closed
                        closed.Add(f.GetType.Name & " «" & f.Text & "» " & msg)
                        ' Seen in the test host's output even when the program ends the process next (End).
                        Console.Error.WriteLine("watchdog closed: " & closed.Last)
                    End SyncLock
                    seen(f) = Date.MaxValue
                    f.BeginInvoke(New Action(AddressOf f.Close))
                End If
            Next
        Catch ex As Exception ' the forms changed meanwhile (an error here would end the run)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dog.Dispose()
        Clean()
        Dim u As New MongoUrl(url)
        Call New MongoClient(u).DropDatabase(u.DatabaseName)
        Directory.Delete(dir, True)
        If closed.Count > 0 Then Throw New Xunit.Sdk.XunitException("Left open, closed by the watchdog: " & String.Join("; ", closed))
    End Sub
End Class
