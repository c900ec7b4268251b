' Stand-in for the maker's own web hosts that ixvebex calls:
' - the authorisation server (www.vendor-app.example/auth6.php) that initc asks which certificates
'   hold a licence: it ALWAYS refuses, answering every serial as unlicensed (initc state 3);
' - licence purchase (updates.example/uppem): the certificates sent are never paid for;
' - the OAuth relay (updates.example/oauth, www.oauth-host.example/oauth): sign-in is not rebuilt,
'   every request is refused;
' - the update server (www.update-server.example, www.belrilix.ro): su6.php (update check and
'   status reports), the reference files under doc/, dl/, dist/ and formulare/ (shipped in
'   data/maker) and the copy of the VAT registry (www.belrilix.example/rtva.php).
' Shipped files are read from this folder's data/ (next to the build output's bin/Debug); what the
' program sends is kept under the data folder (Server.Data).
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Module Maker
    ''' <summary>A file shipped with the stand-in (stubs/anaf/data).</summary>
    Public Function Shipped(rel As String) As String
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", rel))
    End Function

    ''' <summary>Seconds since 1970 (UTC), the time format of su6.php (the program's timedt).</summary>
    Private Function Unix(d As Date) As Long
        Return CLng(Math.Floor((d.ToUniversalTime() - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds))
    End Function

    ''' <summary>
    ''' Licence check: ver, usr, sns (serials) and iis (issuers). Every serial sent comes back with
    ''' va="0" (no licence); the issuer is not judged (ca="1"), so the program lists each certificate
    ''' as "Fără licență BelriLix" and ends in state 3.
    ''' </summary>
    <Route("www.vendor-app.example", "/auth6.php")>
    Public Function Auth(r As Req) As Resp
        Dim x As New XmlDocument
        Dim root = x.AppendChild(x.CreateElement("belrilix"))
        For Each sn In If(r.Form()("sns"), "").Split(","c)
            If sn = "" Then Continue For
            Dim c = x.CreateElement("cert")
            c.SetAttribute("sn", sn) : c.SetAttribute("va", "0") : c.SetAttribute("ca", "1")
            root.AppendChild(c)
        Next
        Return Resp.Text(x.OuterXml, "text/xml; charset=utf-8")
    End Function

    ''' <summary>
    ''' Licence purchase: the certificates uploaded (cfile[] parts named SERIAL.crt) are answered as
    ''' unpaid, never with the order form ("formular...") that the program would open.
    ''' </summary>
    <Route("updates.example", "/uppem")>
    Public Function Purchase(r As Req) As Resp
        Dim sns = Regex.Matches(r.Text(), "filename=""([^""]+)\.crt""").Cast(Of Match).Select(Function(m) m.Groups(1).Value)
        Return Resp.Text("Neplătit: nicio plată înregistrată pentru " & String.Join(", ", sns))
    End Function

    ''' <summary>OAuth relay (newcode, usecode, refresh_share, authorize, share): refused.</summary>
    <Route("updates.example|www.oauth-host.example", "/oauth")>
    Public Function OAuth(r As Req) As Resp
        Return Resp.Text("Forbidden: releul OAuth nu este disponibil", status:=403)
    End Function

    ''' <summary>
    ''' su6.php. With stare=1 it is a status report (see Report). Otherwise the update check: the
    ''' maker's settings from data/maker/su6.xml, the server time, the newest build's date taken
    ''' from the asking program (ver), so no install starts, one node per reference file in
    ''' data/maker/doc (named after the file, text its date) and the files under data/maker/dist.
    ''' </summary>
    <Route("www.update-server.example|www.belrilix.ro", "/su6.php")>
    Public Function Su6(r As Req) As Resp
        Dim f = r.Form()
        If f("stare") IsNot Nothing Then Return Report(f)
        Dim x As New XmlDocument
        x.Load(Shipped("maker/su6.xml"))
        Dim root = x.DocumentElement
        Dim add = Function(n As String, v As String) As XmlElement
                      Dim e = x.CreateElement(n)
                      e.InnerText = v
                      root.AppendChild(e)
                      Return e
                  End Function
        add("time", Unix(Date.UtcNow))
        Dim ver As Date
        If Date.TryParseExact(f("ver"), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal, ver) Then add("timeexe", Unix(ver))
        For Each p In Directory.GetFiles(Shipped("maker/doc"))
            add(Path.GetFileNameWithoutExtension(p), Unix(File.GetLastWriteTimeUtc(p)))
        Next
        Dim dist = add("dist", "")
        Dim dd = Shipped("maker/dist")
        If Directory.Exists(dd) Then
            For Each p In Directory.GetFiles(dd, "*", SearchOption.AllDirectories)
                Dim e = x.CreateElement("f")
                e.SetAttribute("dt", Unix(File.GetLastWriteTimeUtc(p)))
                e.InnerText = p.Substring(dd.Length + 1).Replace("\", "/")
                dist.AppendChild(e)
            Next
        End If
        root.AppendChild(x.ImportNode(Stare(), True))
        Return Resp.Text(x.OuterXml, "text/xml; charset=utf-8")
    End Function

    ''' <summary>
    ''' A status report: stare=1 and the program's average times in ms per check (-1 = failing),
    ''' keys whose first letter names the service (d declarations, s SPV, f e-Factura,
    ''' t e-Transport). Kept in maker/reports.txt; the answer is the state of the services.
    ''' </summary>
    Private Function Report(f As Specialized.NameValueCollection) As Resp
        Dim line = Unix(Date.UtcNow) & vbTab & String.Join("&", f.AllKeys.Where(Function(k) k <> "stare").Select(Function(k) k & "=" & f(k)))
        SyncLock Gate
            Directory.CreateDirectory(Path.Combine(Data, "maker"))
            File.AppendAllText(Path.Combine(Data, "maker", "reports.txt"), line & vbLf)
        End SyncLock
        Return Resp.Text(Stare().OuterXml, "text/xml; charset=utf-8")
    End Function

    ''' <summary>
    ''' &lt;st&gt; with d, s, f, t: over the reports of the last 20 minutes, "?" without values,
    ''' "E" when more than 40% failed, else the mean time of the others (the program's own rule).
    ''' </summary>
    Private Function Stare() As XmlElement
        Dim vals As New Dictionary(Of String, List(Of Long))
        For Each k In {"d", "s", "f", "t"}
            vals(k) = New List(Of Long)
        Next
        Dim fn = Path.Combine(Data, "maker", "reports.txt")
        Dim lines As String() = {}
        SyncLock Gate
            If File.Exists(fn) Then lines = File.ReadAllLines(fn)
        End SyncLock
        Dim since = Unix(Date.UtcNow) - 1200
        For Each l In lines
            Dim p = l.Split(vbTab)
            If p.Length < 2 OrElse CLng(p(0)) < since Then Continue For
            For Each kv In p(1).Split("&"c)
                Dim q = kv.Split("="c)
                Dim v As Long
                If q.Length = 2 AndAlso q(0) <> "" AndAlso vals.ContainsKey(q(0).Substring(0, 1)) AndAlso Long.TryParse(q(1), v) Then vals(q(0).Substring(0, 1)).Add(v)
            Next
        Next
        Dim x As New XmlDocument
        Dim st = x.CreateElement("st")
        For Each k In vals
            Dim e = x.CreateElement(k.Key)
            Dim ok = k.Value.Where(Function(v) v >= 0).ToList
            If k.Value.Count = 0 Then
                e.InnerText = "?"
            ElseIf k.Value.Count - ok.Count > 0.4 * k.Value.Count Then
                e.InnerText = "E"
            Else
                e.InnerText = Math.Round(ok.Average()).ToString(CultureInfo.InvariantCulture)
            End If
            st.AppendChild(e)
        Next
        Return st
    End Function

    ''' <summary>
    ''' The update server's files: doc/NAME, dist/PATH and formulare/NAME from data/maker; dl/B64
    ''' names a path (Base64 of its ASCII text, used for .xsd files).
    ''' </summary>
    <Route("www.update-server.example", "/doc/")>
    <Route("www.update-server.example", "/dist/")>
    <Route("www.update-server.example", "/formulare/")>
    <Route("www.update-server.example", "/dl/")>
    Public Function Files(r As Req) As Resp
        Dim rel = Uri.UnescapeDataString(r.Path.TrimStart("/"c))
        If rel.StartsWith("dl/") Then rel = Encoding.ASCII.GetString(Convert.FromBase64String(rel.Substring(3)))
        Dim fn = Shipped(Path.Combine("maker", rel))
        If Not File.Exists(fn) Then Return Resp.Text("Not found", status:=404)
        Return New Resp With {.ContentType = "application/octet-stream", .Body = File.ReadAllBytes(fn)}
    End Function

    ''' <summary>
    ''' The maker's copy of the VAT registry, asked when the tax authority's service fails: it
    ''' mirrors the registry, so it answers as the registry's stand-in does (Tva).
    ''' </summary>
    <Route("www.belrilix.example", "/rtva.php")>
    Public Function Rtva(r As Req) As Resp
        Return Tva.Interogare(r)
    End Function
End Module
