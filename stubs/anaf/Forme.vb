' Stand-in for the tax authority's catalogue of forms and validators
' (static.anaf.ro/static/10/Anaf/update5/versiuni.xml) and the files it names, which updatedocs
' downloads into AppData\dist, and for its pages of PDF forms (static.anaf.ro/static/10/Anaf/
' Declaratii_R/, named in the update server's forms.txt), whose links formular_anaf follows to the
' form's XFA PDF. All are served from this folder's data/forme (next to the build output's
' bin/Debug): the catalogue as it is, any other name as the file of that name there; the files
' of the validator that the catalogue names (DUKIntegrator.jar, its configuration, each type's
' Validator and Pdf jars) from the validator stand-in that the build puts beside anaf.exe
' (bin/Debug/dukintegrator, built by stubs/dukintegrator/build, see anaf.vbproj).
Public Module Forme
    Private ReadOnly dosar As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "data", "forme"))
    Private ReadOnly validator As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "dukintegrator")

    <Route("static.anaf.ro", "/static/10/Anaf/update5/")>
    <Route("static.anaf.ro", "/static/10/Anaf/Declaratii_R/")>
    Public Function Fisier(rq As Req) As Resp
        Dim n = Path.GetFileName(rq.Path)
        Dim f = {dosar, validator, Path.Combine(validator, "lib"), Path.Combine(validator, "config")}.Select(Function(d) Path.Combine(d, n)).FirstOrDefault(Function(x) File.Exists(x))
        If f Is Nothing Then Return Resp.Text("Not found", status:=404)
        Return New Resp With {.Body = File.ReadAllBytes(f), .ContentType = If(f.EndsWith(".xml"), "text/xml", If(f.EndsWith(".html"), "text/html; charset=utf-8", "application/octet-stream"))}
    End Function
End Module
