' Stand-in for the tax authority's catalogue of forms and validators
' (static.anaf.ro/static/10/Anaf/update5/versiuni.xml) and the files it names, which updatedocs
' downloads into AppData\dist, and for its pages of PDF forms (static.anaf.ro/static/10/Anaf/
' Declaratii_R/, named in the update server's forms.txt), whose links formular_anaf follows to the
' form's XFA PDF. All are served from this folder's data/forme (next to the build output's
' bin/Debug): the catalogue as it is, any other name as the file of that name there.
Public Module Forme
    Private ReadOnly dosar As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", "forme"))

    <Route("static.anaf.ro", "/static/10/Anaf/update5/")>
    <Route("static.anaf.ro", "/static/10/Anaf/Declaratii_R/")>
    Public Function Fisier(rq As Req) As Resp
        Dim f = Path.Combine(dosar, Path.GetFileName(rq.Path))
        If Not File.Exists(f) Then Return Resp.Text("Not found", status:=404)
        Return New Resp With {.Body = File.ReadAllBytes(f), .ContentType = If(f.EndsWith(".xml"), "text/xml", If(f.EndsWith(".html"), "text/html; charset=utf-8", "application/octet-stream"))}
    End Function
End Module
