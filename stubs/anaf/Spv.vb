' Stand-in for the tax authority's private space (SPV): the certificate login (login.anaf.ro
' status.html), the SPV web service (webserviced.anaf.ro/SPVWS2/rest: cerere, listaMesaje,
' descarcare) and the SPV request forms on www.anaf.ro (SNMD/solicitari.xhtml, cafav, asistspv).
' A request made is kept under data/spv and its answer becomes a message of the company's list;
' the messages (answers, and the receipts of the declarations uploaded, see Declaratii.vb) are
' kept as data/spv/<id>.json with their PDF in data/spv/<id>.pdf. Also the pieces the other
' services here share: the sessions, multipart bodies, a plain PDF writer and the XML in a PDF.
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Public Module Spv
    ''' <summary>The request types the web service takes, with whether they need an and luna.</summary>
    Private ReadOnly tipuri As New Dictionary(Of String, Boolean()) From {
        {"VECTOR FISCAL", {False, False}}, {"Fisa Rol", {True, False}}, {"Obligatii de plata", {False, False}},
        {"Istoric declaratii", {True, False}}, {"D112Contrib", {True, True}}, {"NeconcordanteD394", {True, True}},
        {"Istoric bilant", {True, False}}}
    ''' <summary>Sessions opened by a login; the value tells whether it is authenticated.</summary>
    Private ReadOnly sesiuni As New Dictionary(Of String, Boolean)

    Public Function Dosar(nume As String) As String
        Dim d = Path.Combine(Server.Data, nume)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>The next number of a series kept in data/&lt;serie&gt;.txt.</summary>
    Public Function NextId(serie As String, start As Long) As Long
        SyncLock Server.Gate
            Dim f = Path.Combine(Server.Data, serie & ".txt")
            Dim n As Long = If(File.Exists(f), CLng(File.ReadAllText(f)) + 1, start)
            File.WriteAllText(f, n.ToString)
            Return n
        End SyncLock
    End Function

    Public Function Html(corp As String, Optional status As Integer = 200) As Resp
        Return Resp.Text("<html><body>" & corp & "</body></html>", "text/html; charset=utf-8", status)
    End Function

#Region "sesiuni"
    Public Function Sesiune(rq As Req) As String
        Dim m = Regex.Match(If(rq.Headers("Cookie"), ""), "MRHSession=(\w+)")
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    Public Function Autentificat(rq As Req) As Boolean
        SyncLock sesiuni
            Dim s = Sesiune(rq)
            Return sesiuni.ContainsKey(s) AndAlso sesiuni(s)
        End SyncLock
    End Function

    ''' <summary>Opens a session (authenticated or waiting for the login policy) and sets its cookie.</summary>
    Public Function Deschide(r As Resp, autentificat As Boolean) As Resp
        Dim s = Guid.NewGuid.ToString("N")
        SyncLock sesiuni
            sesiuni(s) = autentificat
        End SyncLock
        r.Headers("Set-Cookie") = "MRHSession=" & s & "; Path=/"
        Return r
    End Function

    Public Sub Autentifica(rq As Req)
        SyncLock sesiuni
            If sesiuni.ContainsKey(Sesiune(rq)) Then sesiuni(Sesiune(rq)) = True
        End SyncLock
    End Sub

    Public Sub Inchide(rq As Req)
        SyncLock sesiuni
            sesiuni.Remove(Sesiune(rq))
        End SyncLock
    End Sub

    Private Function Neautentificat() As Resp
        Return Html("<p>Va rugam sa va autentificati cu certificatul digital: <a href=""https://login.anaf.ro/status.html"">autentificare</a></p>")
    End Function

    ''' <summary>The certificate login of the portal: opens the session and links the private spaces.</summary>
    <Route("login.anaf.ro", "/status.html")>
    Public Function Login(rq As Req) As Resp
        Return Deschide(Html("<p>Autentificare reusita.</p><a href=""https://www.anaf.ro/myinternet/SPV"">Spatiul Privat Virtual</a> " &
                             "<a href=""https://www.anaf.ro/myinternet/ANAF"">Depunere declaratii</a>"), True)
    End Function
#End Region

#Region "corpuri multipart, PDF"
    ''' <summary>The parts of a multipart/form-data body: name to bytes (a file's name under name & ".filename").</summary>
    Public Function Parti(rq As Req) As Dictionary(Of String, Byte())
        Dim r As New Dictionary(Of String, Byte())
        Dim lat As Encoding = Encoding.GetEncoding("iso-8859-1")
        Dim b = rq.Body
        Dim sep = lat.GetBytes("--" & Regex.Match(rq.ContentType, "boundary=(.+)$").Groups(1).Value.Trim(""""c))
        Dim text = lat.GetString(b)
        Dim sepText = lat.GetString(sep)
        Dim poz = text.IndexOf(sepText)
        While poz >= 0
            Dim urm = text.IndexOf(sepText, poz + sepText.Length)
            If urm < 0 Then Exit While
            Dim parte = text.Substring(poz + sepText.Length, urm - poz - sepText.Length)
            Dim cap = parte.IndexOf(vbCrLf & vbCrLf)
            If cap >= 0 Then
                Dim antet = parte.Substring(0, cap)
                Dim corp = parte.Substring(cap + 4)
                If corp.EndsWith(vbCrLf) Then corp = corp.Substring(0, corp.Length - 2)
                Dim nume = Regex.Match(antet, "name=""([^""]*)""").Groups(1).Value
                Dim fn = Regex.Match(antet, "filename=""([^""]*)""")
                r(nume) = lat.GetBytes(corp)
                If fn.Success Then r(nume & ".filename") = Encoding.UTF8.GetBytes(fn.Groups(1).Value)
            End If
            poz = urm
        End While
        Return r
    End Function

    Public Function Camp(p As Dictionary(Of String, Byte()), nume As String) As String
        Return If(p.ContainsKey(nume), Encoding.UTF8.GetString(p(nume)), "")
    End Function

    ''' <summary>A one-page PDF (Helvetica) with the given lines of plain text.</summary>
    Public Function PdfText(linii As IEnumerable(Of String)) As Byte()
        Dim lat As Encoding = Encoding.GetEncoding("iso-8859-1")
        Dim c As New StringBuilder("BT /F1 11 Tf 50 790 Td 16 TL")
        For Each l In linii
            c.Append(" (" & l.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") Tj T*")
        Next
        c.Append(" ET")
        Dim obj = {"<< /Type /Catalog /Pages 2 0 R >>",
                   "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                   "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                   "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
                   "<< /Length " & lat.GetByteCount(c.ToString) & " >>" & vbLf & "stream" & vbLf & c.ToString & vbLf & "endstream"}
        Dim s As New StringBuilder("%PDF-1.4" & vbLf)
        Dim ofs As New List(Of Integer)
        For i = 0 To obj.Length - 1
            ofs.Add(s.Length)
            s.Append((i + 1) & " 0 obj" & vbLf & obj(i) & vbLf & "endobj" & vbLf)
        Next
        Dim x = s.Length
        s.Append("xref" & vbLf & "0 " & (obj.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
        For Each o In ofs
            s.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        s.Append("trailer" & vbLf & "<< /Size " & (obj.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & x & vbLf & "%%EOF" & vbLf)
        Return lat.GetBytes(s.ToString)
    End Function

    ''' <summary>
    ''' The first stream of a PDF (inflated when /FlateDecode) whose text holds marker: where the
    ''' XML of a form (XFA) sits; "" when none does.
    ''' </summary>
    Public Function TextDinPdf(pdf As Byte(), marker As String) As String
        Return If(Fluxuri(pdf).Select(Function(f) f.Value).FirstOrDefault(Function(t) t.Contains(marker)), "")
    End Function

    ''' <summary>
    ''' The text of the first file attached to a PDF (a stream of /Type /EmbeddedFile): where the
    ''' XML of a declaration sits, beside its pages; "" when none is attached.
    ''' </summary>
    Public Function AtasatDinPdf(pdf As Byte()) As String
        Return If(Fluxuri(pdf).Where(Function(f) Regex.IsMatch(f.Key, "/Type\s*/EmbeddedFile\b")).Select(Function(f) f.Value).FirstOrDefault, "")
    End Function

    ''' <summary>The streams of a PDF in order: each one's dictionary and its text (inflated when /FlateDecode).</summary>
    Private Iterator Function Fluxuri(pdf As Byte()) As IEnumerable(Of KeyValuePair(Of String, String))
        Dim lat As Encoding = Encoding.GetEncoding("iso-8859-1")
        Dim s = lat.GetString(pdf)
        For Each m As Match In Regex.Matches(s, "(?<!end)stream\r?\n")
            Dim st = m.Index + m.Length
            Dim en = s.IndexOf("endstream", st)
            If en < 0 Then Continue For
            Dim dict = s.Substring(Math.Max(0, m.Index - 400), Math.Min(400, m.Index))
            dict = dict.Substring(dict.LastIndexOf("obj") + 1)
            Dim b = lat.GetBytes(s.Substring(st, en - st))
            Dim t As String
            Try
                If dict.Contains("/FlateDecode") Then
                    Using z As New DeflateStream(New MemoryStream(b, 2, b.Length - 2), CompressionMode.Decompress), o As New MemoryStream
                        z.CopyTo(o)
                        t = Encoding.UTF8.GetString(o.ToArray)
                    End Using
                Else
                    t = Encoding.UTF8.GetString(b)
                End If
            Catch ex As Exception
                Continue For
            End Try
            Yield New KeyValuePair(Of String, String)(dict, t)
        Next
    End Function
#End Region

#Region "mesaje"
    ''' <summary>Adds a message to the SPV list of cif, with its PDF; returns its id.</summary>
    Public Function Mesaj(cif As String, tip As String, detalii As String, idSolicitare As String, pdf As Byte()) As Long
        Dim id = NextId("mesaj", 3000000001)
        Dim d = Dosar("spv")
        File.WriteAllBytes(Path.Combine(d, id & ".pdf"), pdf)
        File.WriteAllText(Path.Combine(d, id & ".json"), New JavaScriptSerializer().Serialize(New Dictionary(Of String, Object) From {
            {"data_creare", Efactura.RoNow().ToString("dd.MM.yyyy HH:mm:ss")}, {"cif", cif}, {"id_solicitare", If(idSolicitare = "", Nothing, idSolicitare)},
            {"detalii", detalii}, {"tip", tip}, {"id", id.ToString}}))
        Return id
    End Function

    <Route("webserviced.anaf.ro", "/SPVWS2/rest/listaMesaje")>
    Public Function ListaMesaje(rq As Req) As Resp
        Dim zile = CInt(rq.Query("zile")), cif = rq.Query("cif")
        If zile < 1 Or zile > 60 Then Return Json(New With {.eroare = "Numarul de zile trebuie sa fie intre 1 si 60", .titlu = "Lista Mesaje"})
        Dim js As New JavaScriptSerializer, l As New List(Of Object)
        Dim de = Efactura.RoNow().Date.AddDays(-zile + 1)
        For Each f In Directory.GetFiles(Dosar("spv"), "*.json")
            Dim m = js.Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(f))
            If m("cif") = cif AndAlso Date.ParseExact(m("data_creare"), "dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) >= de Then l.Add(m)
        Next
        If l.Count = 0 Then Return Json(New With {.eroare = "Nu exista mesaje in ultimele " & zile & " zile", .titlu = "Lista Mesaje"})
        Return Json(New Dictionary(Of String, Object) From {{"mesaje", l}, {"cui", cif}, {"titlu", "Lista Mesaje disponibile din ultimele " & zile & " zile"}})
    End Function

    <Route("webserviced.anaf.ro", "/SPVWS2/rest/descarcare")>
    Public Function Descarcare(rq As Req) As Resp
        Dim f = Path.Combine(Dosar("spv"), CLng(Val(rq.Query("id"))) & ".pdf")
        If Not File.Exists(f) Then Return Json(New With {.eroare = "Mesajul cu id=" & rq.Query("id") & " nu exista", .titlu = "Descarcare mesaj"})
        Return New Resp With {.Body = File.ReadAllBytes(f), .ContentType = "application/pdf"}
    End Function

    ''' <summary>The answer to a request: its message, with the request's data (or the lines given) in the PDF.</summary>
    Private Sub Raspuns(cif As String, detalii As String, idSol As String, Optional continut As String() = Nothing)
        Mesaj(cif, "RASPUNS SOLICITARE", detalii, idSol, PdfText({"Agentia Nationala de Administrare Fiscala"}.Concat(If(continut, {detalii})).Concat({
            "Raspuns la solicitarea cu id " & idSol & " din " & Efactura.RoNow().ToString("dd.MM.yyyy HH:mm")})))
    End Sub
#End Region

#Region "solicitari"
    ''' <summary>A request through the web service: tip, cui and, for some types, an and luna.</summary>
    <Route("webserviced.anaf.ro", "/SPVWS2/rest/cerere")>
    Public Function Cerere(rq As Req) As Resp
        Dim tip = rq.Query("tip"), cui = rq.Query("cui"), an = rq.Query("an"), luna = rq.Query("luna")
        If IsNothing(tip) OrElse Not tipuri.ContainsKey(tip) Then Return Json(New With {.eroare = "Tipul de solicitare " & tip & " nu este valid", .titlu = "Solicitare"})
        If Not Regex.IsMatch(If(cui, ""), "^\d{2,13}$") Then Return Json(New With {.eroare = "CUI invalid", .titlu = "Solicitare " & tip})
        If tipuri(tip)(0) AndAlso Not Regex.IsMatch(If(an, ""), "^\d{4}$") Then Return Json(New With {.eroare = "Parametrul an lipseste", .titlu = "Solicitare " & tip})
        If tipuri(tip)(1) AndAlso Not Regex.IsMatch(If(luna, ""), "^\d{1,2}$") Then Return Json(New With {.eroare = "Parametrul luna lipseste", .titlu = "Solicitare " & tip})
        Dim id = NextId("solicitare", 5000000001).ToString
        ' The answers are named as the program looks for them: "duplicat VECTOR FISCAL pentru
        ' CUI ...", "duplicat Istoric bilant", "Document Fisa Rol", "Document NeconcordanteD394".
        Dim det = If(tip = "VECTOR FISCAL" Or tip = "Istoric bilant", "duplicat ", "Document ") & tip & " pentru CUI " & cui &
            If(tipuri(tip)(0), ", an " & an, "") & If(tipuri(tip)(1), ", luna " & luna, "")
        Raspuns(cui, det, id, If(tip = "Istoric bilant", Declaratii.Bilanturi(cui, CInt(an)), Nothing))
        Return Json(New Dictionary(Of String, Object) From {{"cui", cui}, {"titlu", "Solicitare " & tip}, {"id_solicitare", id}})
    End Function

    ''' <summary>The CUI of a form's fields: the first field named with cui or cif.</summary>
    Private Function CuiDin(f As Specialized.NameValueCollection) As String
        For Each k As String In f.AllKeys
            If Not IsNothing(k) AndAlso Regex.IsMatch(k, "cui|cif", RegexOptions.IgnoreCase) AndAlso Regex.IsMatch(f(k), "^\d{2,13}$") Then Return f(k)
        Next
        Return ""
    End Function

    <Route("www.anaf.ro", "/SNMD/solicitari.xhtml")>
    Public Function Snmd(rq As Req) As Resp
        If Not Autentificat(rq) Then Return Neautentificat()
        If rq.Method = "GET" Then
            Return Html("<form name=""form1"" method=""post"" action=""/SNMD/solicitari.xhtml"" enctype=""application/x-www-form-urlencoded"">" &
                "<input type=""submit"" name=""form1:j_idt31"" value=""Trimite"" />" &
                "<input type=""hidden"" name=""javax.faces.ViewState"" value=""" & Sesiune(rq) & """ /></form>")
        End If
        Dim f = rq.Form
        If f("javax.faces.ViewState") <> Sesiune(rq) Then Return Html("<span style=""color:red;"">Sesiunea formularului a expirat</span>")
        Dim cui = CuiDin(f)
        If cui = "" Then Return Html("<span style=""color:red;"">Completati codul de identificare fiscala</span>")
        Dim id = NextId("solicitare", 5000000001).ToString
        Dim campuri = String.Join(", ", f.AllKeys.Where(Function(k) k.StartsWith("form1:") AndAlso f(k) <> "Trimite").Select(Function(k) k.Substring(6) & " " & f(k)))
        Raspuns(cui, "Document solicitat pentru CUI " & cui & " (" & campuri & ")", id)
        Return Html("<p>Solicitarea a fost inregistrata cu id=" & id & "</p>")
    End Function

    <Route("www.anaf.ro", "/cafav/")>
    Public Function Cafav(rq As Req) As Resp
        If Not Autentificat(rq) Then Return Neautentificat()
        If rq.Method = "GET" Then Return Html("<form action=""/cafav/cafavfp.action"" method=""post""><input type=""hidden"" name=""submitted"" value=""true"" /></form>")
        Dim cui = CuiDin(rq.Form)
        If cui = "" Then Return Html("<div style=""color:red""><p>Codul de identificare fiscala lipseste sau este gresit</p></div>")
        Dim id = NextId("solicitare", 5000000001).ToString
        Raspuns(cui, "Certificat de atestare fiscala pentru CUI " & cui, id)
        Return Html("<p>Cererea a fost inregistrata. Număr de înregistrare : <font color = ""blue"">" & id & "</font></p>")
    End Function

    ''' <summary>A message to the authority (multipart): kept under data/asistspv; a person answers it.</summary>
    <Route("www.anaf.ro", "/asistspv/")>
    Public Function Asistspv(rq As Req) As Resp
        If Not Autentificat(rq) Then Return Neautentificat()
        If rq.Method = "GET" Then Return Html("<form action=""/asistspv/asistspatiuprivat.do"" method=""post"" enctype=""multipart/form-data""><textarea name=""textintrebare""></textarea><input type=""file"" name=""docum"" /></form>")
        Dim p = Parti(rq)
        If Camp(p, "textintrebare").Trim = "" Then Return Html("<p style=""color:red"">Eroare</p>Completati textul mesajului<br>")
        Dim id = NextId("solicitare", 5000000001).ToString
        Dim d = Dosar("asistspv")
        File.WriteAllText(Path.Combine(d, id & ".txt"), String.Join(vbLf, p.Keys.Where(Function(k) k <> "docum").Select(Function(k) k & "=" & Camp(p, k))))
        If p.ContainsKey("docum") AndAlso p("docum").Length > 0 Then File.WriteAllBytes(Path.Combine(d, id & ".doc"), p("docum"))
        Return Html("<p>Mesajul a fost transmis. Număr de înregistrare: <font color = ""blue"">" & id & "</font></p>")
    End Function
#End Region
End Module
