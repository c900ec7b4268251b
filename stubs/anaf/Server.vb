' Stand-in for the outside web hosts that ixvebex calls: the tax authority's services and the
' others the README lists. One HttpListener on 127.0.0.1 (default port 8480, data folder "data",
' both as arguments: --port N --data DIR). The program's setting /belrilix/hosts
' (e.g. http://127.0.0.1:8480) sends https://HOST/PATH?Q to http://127.0.0.1:8480/HOST/PATH?Q.
' Each service is a function marked <Route(hosts, path)> in this folder's files, found by
' reflection; the longest matching path wins. What the services receive is kept under the data
' folder, so they answer from what the program sent before.
Imports System.Net
Imports System.Reflection
Imports System.Threading

<AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
Public Class RouteAttribute
    Inherits Attribute
    ''' <summary>Hosts separated by "|"; Path is a prefix of the request's path.</summary>
    Public ReadOnly Hosts As String(), Path As String
    Public Sub New(hosts As String, path As String)
        Me.Hosts = hosts.Split("|"c) : Me.Path = path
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
    Private routes As New List(Of Tuple(Of RouteAttribute, MethodInfo))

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
                    routes.Add(Tuple.Create(r, m))
                Next
            Next
        Next
        routes = routes.OrderByDescending(Function(r) r.Item1.Path.Length).ToList
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & port & "/")
        l.Start()
        Console.WriteLine("web stand-in listening on 127.0.0.1:" & port & ", data in " & Path.GetFullPath(Data))
        Do
            Dim c = l.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Serve(c))
        Loop
    End Sub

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
            Dim r = routes.FirstOrDefault(Function(x) x.Item1.Hosts.Contains(rq.Host) AndAlso rq.Path.StartsWith(x.Item1.Path, StringComparison.OrdinalIgnoreCase))
            res = If(r Is Nothing, Resp.Text("Not found", status:=404), DirectCast(r.Item2.Invoke(Nothing, {rq}), Resp))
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
