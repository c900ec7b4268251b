' Stand-in for the outside web hosts that ixvebex calls: the tax authority's services and the
' others the README lists. One HttpListener on 127.0.0.1 (default port 8480, data folder "data",
' both as arguments: --port N --data DIR). The program's setting /belrilix/hosts
' (e.g. http://127.0.0.1:8480) sends https://HOST/PATH?Q to http://127.0.0.1:8480/HOST/PATH?Q.
' Each service is a function marked <Route(hosts, path)> in this folder's files, found by
' reflection; the longest matching path wins. What the services receive is kept under the data
' folder, so they answer from what the program sent before. Calls to api.anaf.ro without an
' OAuth Bearer token are refused (401) before they reach a service.
Imports System.Net
Imports System.Reflection
Imports System.Threading

<AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
Public Class RouteAttribute
    Inherits Attribute
    ''' <summary>
    ''' Hosts separated by "|"; each of Paths is a prefix of the request's path: path itself, or,
    ''' when envs names environments ("prod|test"), path after each of them (/prod/..., /test/...).
    ''' </summary>
    Public ReadOnly Hosts As String(), Paths As String()
    Public Sub New(hosts As String, path As String, Optional envs As String = Nothing)
        Me.Hosts = hosts.Split("|"c)
        Me.Paths = If(envs Is Nothing, {path}, envs.Split("|"c).Select(Function(e) "/" & e & path).ToArray)
    End Sub
End Class

''' <summary>A request as the services see it: the original host, path and query.</summary>
Public Class Req
    Public Host As String, Path As String, Method As String, ContentType As String
    Public Query As Specialized.NameValueCollection, Headers As Specialized.NameValueCollection
    Public Body As Byte()
    Public Function Text() As String
        Return Encoding.UTF8.GetString(Body)
    End Function
    ''' <summary>The fields of a form post (urlencoded).</summary>
    Public Function Form() As Specialized.NameValueCollection
        Return Web.HttpUtility.ParseQueryString(Text())
    End Function
End Class

''' <summary>An answer: status, content type, body and extra headers.</summary>
Public Class Resp
    Public Status As Integer = 200, ContentType As String = "text/plain; charset=utf-8", Body As Byte() = {}
    Public Headers As New Dictionary(Of String, String)
    Public Shared Function Text(s As String, Optional ct As String = "text/plain; charset=utf-8", Optional status As Integer = 200) As Resp
        Return New Resp With {.Body = Encoding.UTF8.GetBytes(s), .ContentType = ct, .Status = status}
    End Function
End Class

Public Module Server
    ''' <summary>The data folder.</summary>
    Public Data As String = "data"
    ''' <summary>One lock for the services' files.</summary>
    Public ReadOnly Gate As New Object
    Private routes As New List(Of Tuple(Of String(), String, MethodInfo))

    Sub Main(args As String())
        Dim port = 8480
        For i = 0 To args.Length - 2
            If args(i) = "--port" Then port = CInt(args(i + 1))
            If args(i) = "--data" Then Data = args(i + 1)
        Next
        Directory.CreateDirectory(Data)
        For Each t In Assembly.GetExecutingAssembly().GetTypes()
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                For Each r As RouteAttribute In m.GetCustomAttributes(GetType(RouteAttribute), False)
                    For Each p In r.Paths
                        routes.Add(Tuple.Create(r.Hosts, p, m))
                    Next
                Next
            Next
        Next
        routes = routes.OrderByDescending(Function(r) r.Item2.Length).ToList
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & port & "/")
        l.Start()
        Console.WriteLine("web stand-in listening on 127.0.0.1:" & port & ", data in " & Path.GetFullPath(Data))
        Do
            Dim c = l.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Serve(c))
        Loop
    End Sub

    ''' <summary>
    ''' The folder of a service's environment under the data folder: a path that begins with
    ''' /test/ keeps its files apart from /prod/.
    ''' </summary>
    Public Function EnvFolder(r As Req, service As String) As String
        Dim env = If(r.Path.TrimStart("/"c).StartsWith("test/", StringComparison.OrdinalIgnoreCase), "test", "prod")
        Dim d = Path.Combine(Data, service, env)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' The data files of a service (e.g. "tva", "*.xml"), read on each request: those shipped in
    ''' stubs/anaf/data/NAME (beside the build output's bin/Debug), then those in the data folder's
    ''' NAME, which a test can fill; each folder's by name.
    ''' </summary>
    Public Function DataFiles(name As String, pattern As String) As IEnumerable(Of String)
        Return {Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", name)), Path.Combine(Data, name)}.
            Where(Function(d) Directory.Exists(d)).SelectMany(Function(d) Directory.GetFiles(d, pattern).OrderBy(Function(f) f))
    End Function

    ''' <summary>A received file as XML, or Nothing with what is wrong with it in err.</summary>
    Public Function LoadXml(b As Byte(), ByRef err As String) As XmlDocument
        Dim x As New XmlDocument
        Try
            Using ms As New MemoryStream(b)
                x.Load(ms)
            End Using
            Return x
        Catch ex As Exception
            err = "Fisierul transmis nu este un XML valid: " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>api.anaf.ro takes only calls with an OAuth token (e-Factura, e-Transport).</summary>
    Private Function Unauthorized(r As Req) As Boolean
        Return r.Host = "api.anaf.ro" AndAlso Not If(r.Headers("Authorization"), "").StartsWith("Bearer ")
    End Function

    ''' <summary>An answer in JSON, as the services' clients read it.</summary>
    Public Function Json(o As Object, Optional status As Integer = 200) As Resp
        Return Resp.Text(New Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Int32.MaxValue}.Serialize(o), "application/json; charset=utf-8", status)
    End Function

    Private Sub Serve(c As HttpListenerContext)
        Dim res As Resp
        Try
            Dim p = c.Request.Url.AbsolutePath.TrimStart("/"c)
            Dim k = p.IndexOf("/"c)
            Dim rq As New Req With {.Host = If(k < 0, p, p.Substring(0, k)), .Path = If(k < 0, "/", p.Substring(k)),
                .Method = c.Request.HttpMethod, .ContentType = c.Request.ContentType, .Query = c.Request.QueryString,
                .Headers = c.Request.Headers}
            Using ms As New MemoryStream
                c.Request.InputStream.CopyTo(ms)
                rq.Body = ms.ToArray()
            End Using
            Dim r = routes.FirstOrDefault(Function(x) x.Item1.Contains(rq.Host) AndAlso rq.Path.StartsWith(x.Item2, StringComparison.OrdinalIgnoreCase))
            If r Is Nothing Then
                res = Resp.Text("Not found", status:=404)
            ElseIf Unauthorized(rq) Then
                ' The answer then carries error_description, as the program reads it.
                res = Resp.Text("{""error"":""invalid_token"",""error_description"":""Lipseste token-ul OAuth""}", "application/json", 401)
            Else
                res = DirectCast(r.Item3.Invoke(Nothing, {rq}), Resp)
            End If
        Catch ex As Exception
            res = Resp.Text(ex.ToString(), status:=500)
        End Try
        Try
            c.Response.StatusCode = res.Status
            c.Response.ContentType = res.ContentType
            For Each h In res.Headers
                c.Response.Headers(h.Key) = h.Value
            Next
            c.Response.ContentLength64 = res.Body.Length
            c.Response.OutputStream.Write(res.Body, 0, res.Body.Length)
            c.Response.Close()
        Catch ex As Exception
        End Try
    End Sub
End Module
