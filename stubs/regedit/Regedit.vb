' Stand-in for Windows' Registry Editor as ixvebex starts it, regedit /S FILE ("Optimizare
' Adobe"): imports the .reg file into Mono's registry (HKEY_CURRENT_USER under ~/.mono/registry,
' HKEY_LOCAL_MACHINE under /etc/mono/registry) through Microsoft.Win32.Registry, without asking.
' A .reg file is a header line ("Windows Registry Editor Version 5.00" or "REGEDIT4"), then
' [HIVE\KEY] lines, each followed by its values "NAME"="TEXT" or "NAME"=dword:HEX (@ is the
' key's default value). Other value kinds are refused: the file is not imported and the exit
' code is 1. The program's path comes with Windows separators, which Mono's Process.Start drops
' from an unquoted argument (the shell's escape rule: "/tmp/c\IxveBex\arr.reg" arrives as
' "/tmp/cIxveBexarr.reg"), so the file is found again entry by entry from the root (Found).
Module Regedit
    Private ReadOnly Hives As New Dictionary(Of String, RegistryKey)(StringComparer.OrdinalIgnoreCase) From {
        {"HKEY_CURRENT_USER", Registry.CurrentUser}, {"HKEY_LOCAL_MACHINE", Registry.LocalMachine},
        {"HKEY_CLASSES_ROOT", Registry.ClassesRoot}, {"HKEY_USERS", Registry.Users}, {"HKEY_CURRENT_CONFIG", Registry.CurrentConfig}}

    Function Main(args As String()) As Integer
        If args.Length = 0 Then Return 1
        Dim file = args.Last
        Dim f = Found("/", file.Replace("\", "/").TrimStart("/"c))
        If f Is Nothing Then
            Console.Error.WriteLine("regedit: cannot find " & file)
            Return 1
        End If
        Dim lines = IO.File.ReadAllLines(f)
        If lines.Length = 0 OrElse Not {"Windows Registry Editor Version 5.00", "REGEDIT4"}.Contains(lines(0).Trim) Then
            Console.Error.WriteLine("regedit: " & file & " is not a registry file")
            Return 1
        End If
        ' Read first, written after: a file with a line that can't be read leaves the registry as it was.
        Dim keys As New List(Of KeyValuePair(Of String, Dictionary(Of String, Object)))
        For Each l In lines.Skip(1).Select(Function(x) x.Trim).Where(Function(x) x <> "" AndAlso Not x.StartsWith(";"))
            Dim m = Text.RegularExpressions.Regex.Match(l, "^(?:\[(.+)\]|(@|""(?:[^""\\]|\\.)*"")=(?:""((?:[^""\\]|\\.)*)""|dword:([0-9a-fA-F]{1,8})))$")
            If m.Success AndAlso m.Groups(1).Success AndAlso Hives.ContainsKey(m.Groups(1).Value.Split("\"c)(0)) Then
                keys.Add(New KeyValuePair(Of String, Dictionary(Of String, Object))(m.Groups(1).Value, New Dictionary(Of String, Object)))
            ElseIf m.Success AndAlso m.Groups(2).Success AndAlso keys.Count > 0 Then
                Dim name = If(m.Groups(2).Value = "@", "", Unescape(m.Groups(2).Value.Trim(""""c)))
                keys.Last.Value(name) = If(m.Groups(3).Success, CObj(Unescape(m.Groups(3).Value)), Convert.ToInt32(m.Groups(4).Value, 16))
            Else
                Console.Error.WriteLine("regedit: cannot import the line " & l)
                Return 1
            End If
        Next
        For Each k In keys
            Dim p = k.Key.IndexOf("\"c)
            Using key = Hives(If(p < 0, k.Key, k.Key.Substring(0, p))).CreateSubKey(If(p < 0, "", k.Key.Substring(p + 1)))
                For Each v In k.Value
                    key.SetValue(v.Key, v.Value, If(TypeOf v.Value Is Integer, RegistryValueKind.DWord, RegistryValueKind.String))
                Next
                key.Flush()
            End Using
        Next
        Return 0
    End Function

    ''' <summary>The file under dir whose path, its separators left out or not, reads rest.</summary>
    Private Function Found(dir As String, rest As String) As String
        If rest = "" Then Return If(IO.File.Exists(dir), dir, Nothing)
        If rest.StartsWith("/") Then Return Found(dir, rest.Substring(1))
        If Not Directory.Exists(dir) Then Return Nothing
        For Each e In Directory.GetFileSystemEntries(dir).Where(Function(x) rest.StartsWith(Path.GetFileName(x)))
            Dim f = Found(e, rest.Substring(Path.GetFileName(e).Length))
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function

    Private Function Unescape(s As String) As String
        Return Text.RegularExpressions.Regex.Replace(s, "\\(.)", "$1")
    End Function
End Module
