' Stand-in for the e-Factura portal pages that list the companies a certificate reaches
' (app.anaf.ro: ANAF/static/status.html login, SNMD/facturaProd/RaspunsuriFacturaProd.xhtml,
' exit). The companies are the ones registered through F150 (data/f150, see F150.vb).
Public Module Certs
    <Route("app.anaf.ro", "/ANAF/static/status.html")>
    Public Function Status(rq As Req) As Resp
        Return Spv.Deschide(Spv.Html("<a href=""/SNMD/facturaProd/RaspunsuriFacturaProd.xhtml"">Raspunsuri facturi</a> <a href=""/exit"">Iesire</a>"), True)
    End Function

    <Route("app.anaf.ro", "/SNMD/facturaProd/RaspunsuriFacturaProd.xhtml")>
    Public Function Raspunsuri(rq As Req) As Resp
        If Not Spv.Autentificat(rq) Then Return Spv.Html("<p>Va rugam sa va autentificati.</p>")
        Dim o As New StringBuilder
        For Each f In Directory.GetFiles(Spv.Dosar("f150"), "*.txt").OrderBy(Function(x) x)
            Dim d = File.ReadAllText(f).Split(vbLf)
            o.Append("<option value=""" & d(2) & """>" & d(2) & " - " & Web.HttpUtility.HtmlEncode(d(1)) & "</option>")
        Next
        Return Spv.Html("<form id=""form2""><select name=""form2:cui"" id=""form2:cui"">" & o.ToString & "</select></form>")
    End Function

    <Route("app.anaf.ro", "/exit")>
    Public Function Iesire(rq As Req) As Resp
        Spv.Inchide(rq)
        Return Spv.Html("<p>Sesiune inchisa.</p>")
    End Function
End Module
