' Stand-in for the registration of a qualified representative (form F150) on
' www.anaf.ro/inregcalificat/: the page with the upload field documentconf, and
' inregistrareCalificat.do, which takes the representative's confirmation PDF (its XFA data names
' the person and the certificate) with the company's cnpcui, contribuabil and adresac. A
' registration gets the next request number, is kept as data/f150/<cui>.txt, and puts the company
' in the list of the companies the representative reaches (Certs.vb); the answer lists the
' registered data in the cells the program reads.
Imports System.Text.RegularExpressions

Public Module F150
    <Route("www.anaf.ro", "/inregcalificat/")>
    Public Function Inregcalificat(rq As Req) As Resp
        If rq.Path.StartsWith("/inregcalificat/inregistrareCalificat.do") AndAlso rq.Method = "POST" Then Return Inregistrare(rq)
        Return Spv.Html("<form method=""post"" action=""inregistrareCalificat.do"" enctype=""multipart/form-data"">" &
            "<input type=""file"" name=""documentconf""/><input name=""cnpcui""/><input name=""contribuabil""/><input name=""adresac""/></form>")
    End Function

    Private Function Xfa(xml As String, tag As String) As String
        Return Regex.Match(xml, "<" & tag & ">([^<]*)</" & tag & ">").Groups(1).Value.Trim
    End Function

    Private Function Inregistrare(rq As Req) As Resp
        Dim p = Spv.Parti(rq)
        Dim cui = Spv.Camp(p, "cnpcui"), nume = Spv.Camp(p, "contribuabil"), adresa = Spv.Camp(p, "adresac")
        If Not Regex.IsMatch(cui, "^\d{2,13}$") Or nume.Trim = "" Or adresa.Trim = "" Then Return Spv.Html("<p>Completati corect datele contribuabilului.</p>")
        Dim xml = If(p.ContainsKey("documentconf"), Spv.TextDinPdf(p("documentconf"), "NR_CERTIF"), "")
        Dim v = {nume, cui, Xfa(xml, "PRENUME2") & " " & Xfa(xml, "NUME2"), Xfa(xml, "CNP2"), Xfa(xml, "NR_CERTIF"), Xfa(xml, "DATA_CONFIRMARE"), Efactura.RoNow().ToString("dd.MM.yyyy"), adresa}
        If v.Any(Function(x) x.Trim = "") Then Return Spv.Html("<p>Documentul de confirmare nu este valid.</p>")
        Dim nr = Spv.NextId("f150", 150000001)
        File.WriteAllText(Path.Combine(Spv.Dosar("f150"), cui & ".txt"), nr & vbLf & String.Join(vbLf, v))
        Dim et = {"Denumire contribuabil", "Cod de identificare fiscala", "Nume reprezentant", "CNP reprezentant", "Certificat digital", "Data confirmarii", "Data cererii", "Domiciliu fiscal"}
        Dim h As New StringBuilder("<p>Numar de inregistrare cerere : " & nr & "</p><table>" & vbLf)
        For i = 0 To 7
            h.Append("<tr><th>" & et(i) & "</th>" & vbLf & "<td height=""25""><p align=""left"">&nbsp;" & Web.HttpUtility.HtmlEncode(v(i)) & "</p></td></tr>" & vbLf)
        Next
        Return Spv.Html(h.ToString & "</table>")
    End Function
End Module
