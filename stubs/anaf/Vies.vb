' Stand-in for the EU's VAT number check VIES (ec.europa.eu/taxation_customs/vies/rest-api), as
' ixvebex asks it in the D390 VAT check (proces.members vtva_xml): GET /ms/{country}/vat/{number},
' answered in JSON with isValid and userError: VALID for a number the member state registers,
' INVALID for any other. The registered numbers come from the files read on each request:
' stubs/anaf/data/vies/*.xml (made-up companies) and <data>/vies/*.xml, as Tva.vb reads its own.
Imports System.Text.RegularExpressions

Public Module Vies
    <Route("ec.europa.eu", "/taxation_customs/vies/rest-api/ms/")>
    Public Function Verificare(r As Req) As Resp
        Dim m = Regex.Match(r.Path, "^/taxation_customs/vies/rest-api/ms/([^/]+)/vat/([^/]+)$", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Resp.Text("Not found", status:=404)
        Dim tara = m.Groups(1).Value.ToUpper, cod = Uri.UnescapeDataString(m.Groups(2).Value).ToUpper.Replace(" ", "")
        Dim f As XmlElement = Nothing
        For Each file In DataFiles("vies", "*.xml")
            Dim x As New XmlDocument
            x.Load(file)
            For Each e As XmlElement In x.SelectNodes("/firme/firma")
                If e.GetAttribute("tara") = tara AndAlso e.GetAttribute("cod") = cod Then f = e
            Next
        Next
        Return Json(New Dictionary(Of String, Object) From {
            {"isValid", f IsNot Nothing}, {"requestDate", Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ")},
            {"userError", If(f Is Nothing, "INVALID", "VALID")}, {"vatNumber", cod},
            {"name", If(f Is Nothing, "---", f.GetAttribute("denumire"))}, {"address", If(f Is Nothing, "---", f.GetAttribute("adresa"))}})
    End Function
End Module
