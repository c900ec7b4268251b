' Stand-in for the tax authority's declaration filing: the e-guvernare portal
' (decl.anaf.mfinante.gov.ro: login page, my.policy, WAS6DUS/displayFile.do), the SPV filing
' (www.anaf.ro/WAS6DUS/), the state of an upload (StareD112/vizualizareStare.do) and its receipt
' (StareD112/ObtineRecipisa), on www.anaf.ro and epatrim.anaf.ro; also the vendor's collector of
' unrecognised upload answers (index-upload.example/inx.php). An uploaded PDF is read for the
' declaration's XML attached to it, not for its pages (the XML's namespace
' mfp:anaf:dgti:<type>:declaratie gives the type, its root the period and the CUI), gets the next
' index and is kept as data/declaratii/<index>.pdf with its data in <index>.txt; its receipt is
' also put in the company's SPV list (Spv.Mesaj).
Imports System.Text.RegularExpressions

Public Module Declaratii
    <Route("decl.anaf.mfinante.gov.ro", "/")>
    Public Function Eguvernare(rq As Req) As Resp
        If Spv.Autentificat(rq) Then Return Spv.Html("<a href=""/WAS6DUS/displayFile.do"">Depunere declaratii</a>")
        Return Spv.Deschide(Spv.Html("<p>Va rugam sa va autentificati cu certificatul digital.</p><form method=""post"" action=""/my.policy""><input type=""hidden"" name=""vhost"" value=""standard""/></form>"), False)
    End Function

    ''' <summary>The login policy: the session opened by the login page becomes authenticated.</summary>
    <Route("decl.anaf.mfinante.gov.ro", "/my.policy")>
    Public Function Policy(rq As Req) As Resp
        If rq.Form("vhost") <> "standard" Then Return Spv.Html("Request Rejected")
        Spv.Autentifica(rq)
        Return Eguvernare(rq)
    End Function

    <Route("www.anaf.ro", "/WAS6DUS/")>
    Public Function Was6dus(rq As Req) As Resp
        If Not Spv.Autentificat(rq) Then Return Spv.Html("<p>Va rugam sa va autentificati: <a href=""https://login.anaf.ro/status.html"">autentificare</a></p>")
        If rq.Path.StartsWith("/WAS6DUS/displayFile.do") AndAlso rq.Method = "POST" Then Return Depune(rq)
        Return Spv.Html("<a href=""https://www.anaf.ro/WAS6DUS/displayFile.do"">Depunere declaratii</a>")
    End Function

    <Route("decl.anaf.mfinante.gov.ro", "/WAS6DUS/displayFile.do")>
    Public Function Was6dusEguvernare(rq As Req) As Resp
        If Not Spv.Autentificat(rq) Then Return Spv.Html("The requested URL was rejected. Please consult with your administrator. Request Rejected")
        Return Depune(rq)
    End Function

    Private Function Eroare(s As String) As Resp
        Return Spv.Html("<span style=""color:red"">" & s & "</span>")
    End Function

    ''' <summary>The upload: the PDF in part linkdoc; answers its index, or the reason in red.</summary>
    Private Function Depune(rq As Req) As Resp
        Dim p = Spv.Parti(rq)
        If Not p.ContainsKey("linkdoc") OrElse p("linkdoc").Length = 0 Then Return Eroare("Nu ati selectat niciun fisier")
        Dim pdf = p("linkdoc")
        Dim xml = Spv.AtasatDinPdf(pdf)
        Dim rad = Regex.Match(xml, "<[\w:]+\s[^>]*xmlns(?::\w+)?=""mfp:anaf:dgti:([^:""]+):declaratie:[^""]*""[^>]*>")
        If Not rad.Success Then Return Eroare("Fisierul nu contine o declaratie")
        Dim at As New Dictionary(Of String, String)
        For Each a As Match In Regex.Matches(rad.Value, "\s(\w+)=""([^""]*)""")
            at(a.Groups(1).Value) = a.Groups(2).Value
        Next
        Dim cui = If(at.ContainsKey("cui"), at("cui"), If(at.ContainsKey("cif"), at("cif"), Regex.Match(xml, "\scif=""([^""]*)""").Groups(1).Value))
        cui = Regex.Replace(cui, "\D", "")
        Dim an = If(at.ContainsKey("an"), at("an"), If(at.ContainsKey("an_r"), at("an_r"), ""))
        Dim luna = If(at.ContainsKey("luna"), at("luna"), If(at.ContainsKey("luna_r"), at("luna_r"), ""))
        If cui = "" Or an = "" Then Return Eroare("Declaratia nu are cod fiscal sau perioada")
        Dim idx = Spv.NextId("index", 538562001)
        Dim tip = rad.Groups(1).Value.ToUpper
        ' The receipt names the form by its code: declaratie_unica is the D112 (as analyse_xml reads it).
        If tip = "DECLARATIE_UNICA" Then tip = "D112"
        Dim dt = Efactura.RoNow()
        Dim d = Spv.Dosar("declaratii")
        File.WriteAllBytes(Path.Combine(d, idx & ".pdf"), pdf)
        File.WriteAllText(Path.Combine(d, idx & ".txt"), String.Join(vbLf, {cui, tip, an, luna, dt.ToString("dd.MM.yyyy HH:mm:ss")}))
        Spv.Mesaj(cui, "RECIPISA", "recipisa pentru CIF " & cui & ", tip " & tip & ", numar_inregistrare INTERNT-" & idx & "-" & dt.ToString("yyyyMMdd"), "", Recipisa(idx))
        Return Spv.Html("<p>Declaratia a fost depusa cu numarul de index <b style=""color:#000000"">" & idx & "</b></p>")
    End Function

    ''' <summary>The data of an upload: cui, tip, an, luna, date; Nothing when the index is unknown.</summary>
    Private Function Depusa(idx As Long) As String()
        Dim f = Path.Combine(Spv.Dosar("declaratii"), idx & ".txt")
        Return If(File.Exists(f), File.ReadAllText(f).Split(vbLf), Nothing)
    End Function

    ''' <summary>The forms of the annual financial statements (balance sheets), as Dialog13 names them.</summary>
    Private ReadOnly formeBilant As String() = {"S1002", "S1003", "S1004", "S1005", "S1120", "S1121", "S1122"}

    ''' <summary>
    ''' The text of the SPV answer "Istoric bilant": the balance sheets uploaded for cui for the years
    ''' up to an, one a line that begins with the financial year and ends with the upload's index
    ''' ("2023 S1002 depus 28.05.2024 nr. 538562001"), as the BIL report (Dialog13 bilanturi_bw)
    ''' reads a year and its index from a line; no other line holds a year standing alone.
    ''' </summary>
    Public Function Bilanturi(cui As String, an As Integer) As String()
        Dim l As New List(Of String)
        For Each idx In Directory.GetFiles(Spv.Dosar("declaratii"), "*.pdf").Select(Function(f) CLng(Path.GetFileNameWithoutExtension(f))).OrderBy(Function(x) x)
            Dim d = Depusa(idx)
            If d(0) = cui AndAlso formeBilant.Contains(d(1)) AndAlso CInt(d(2)) <= an Then l.Add(d(2) & " " & d(1) & " depus " & d(4).Substring(0, 10) & " nr. " & idx)
        Next
        If l.Count = 0 Then l.Add("Nu exista bilanturi depuse")
        ' By financial year (each line begins with it), a year's uploads in their order.
        Return {"Istoric bilant pentru CUI " & cui}.Concat(l.OrderBy(Function(x) x.Substring(0, 4))).ToArray
    End Function

    ''' <summary>The receipt of an upload, in the words the program reads from it (reo_recip).</summary>
    Private Function Recipisa(idx As Long) As Byte()
        Dim d = Depusa(idx)
        Dim per = If(d(3) = "", "anul " & d(2), "perioada " & CInt(d(3)).ToString("00") & "/" & d(2))
        Return Spv.PdfText({"RECIPISA", "Index de incarcare " & idx & " din data " & d(4).Substring(0, 10),
            "Ati depus declaratia " & d(1) & " pentru " & per, "CUI: " & d(0), "Documentul este valid."})
    End Function

    ''' <summary>The state of an upload (ghiseu, id, cui): the index's row with its receipt link.</summary>
    <Route("www.anaf.ro|epatrim.anaf.ro", "/StareD112/vizualizareStare.do")>
    Public Function Stare(rq As Req) As Resp
        Dim f = rq.Form
        Dim idx = CLng(Val(f("id")))
        Dim d = Depusa(idx)
        If IsNothing(d) OrElse d(0) <> f("cui") Then Return Spv.Html("<p>Nu exista informatii pentru indexul introdus. Verificati introducerea cui-lui si a indexului.</p>")
        Return Spv.Html("<table><tr><th>Index</th><th>Stare</th><th>Data</th><th>Recipisa</th></tr>" & vbLf &
            "<tr><td>" & idx & "</td><td>Documentul este valid</td><td>" & d(4).Substring(0, 10) & "</td><td><a href=""/StareD112/ObtineRecipisa?numefisier=" & idx & ".pdf"">Recipisa</a></td></tr></table>")
    End Function

    <Route("www.anaf.ro|epatrim.anaf.ro", "/StareD112/ObtineRecipisa")>
    Public Function ObtineRecipisa(rq As Req) As Resp
        Dim idx = CLng(Val(rq.Query("numefisier")))
        If IsNothing(Depusa(idx)) Then Return Spv.Html("<p>Fisierul solicitat nu exista.</p>", 404)
        Return New Resp With {.Body = Recipisa(idx), .ContentType = "application/pdf"}
    End Function

    ''' <summary>An answer the program could not read, sent to the vendor (indexfile, who): kept under data/index.</summary>
    <Route("index-upload.example", "/inx.php")>
    Public Function Inx(rq As Req) As Resp
        Dim p = Spv.Parti(rq)
        Dim fn = Path.GetFileName(Spv.Camp(p, "indexfile.filename"))
        File.WriteAllBytes(Path.Combine(Spv.Dosar("index"), fn), p("indexfile"))
        File.WriteAllText(Path.Combine(Spv.Dosar("index"), fn & ".who"), Spv.Camp(p, "who"))
        Return Resp.Text("OK")
    End Function
End Module
