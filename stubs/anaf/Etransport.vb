' Stand-in for the tax authority's e-Transport web services (ETRANSPORT/ws/v1), as ixvebex calls
' them (proces.TransportUpload and TransportSync, Dialog25, Dialog27): upload/ETRANSP/<cui>[/<ver>], stareMesaj/<index> and
' lista/<days>/<cui>, on webserviceapl.anaf.ro and on api.anaf.ro with an OAuth Bearer token. A
' notification (notificare) gets an upload index and a UIT (a correction keeps the UIT it
' corrects); a confirmation, a change of vehicle or a deletion (Dialog25) goes through the same
' upload and acts on the UIT it names. Each environment keeps its uploads under
' <data>/etransport/<env>/: <index>.xml as received, <index>.txt what was found in it. The list
' of a code is worked out from those files: one entry per UIT that it declared or that names it
' as commercial partner or transport organiser, with the confirmation and vehicle changes made
' since.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Serves three e-Transport routes from files kept per environment. Upload first checks the path,
''' the XML root, the declarant code and that exactly one declaration element is present. Then,
''' holding Server.Gate, it takes the index Efactura.NextNumber gives for index.txt and saves the
''' body beside a record whose stare is ok or nok, with its errors joined by line feeds. StareMesaj
''' only reads that record back, so a status is final as soon as the upload returns, and Lista
''' rebuilds its entries from all records and the saved XML on every call. A request that is wrong
''' in itself gets the Errors answer and nothing is stored. A declaration that fails its content
''' checks is still stored and indexed, and its errors show up through StareMesaj and Lista. A
''' notification gets a fresh UIT unless it corrects one, and confirmations, vehicle changes and
''' deletions pass their check only for a UIT whose notification was accepted.
''' </summary>
Public Module Etransport
    Private Const Envs As String = "prod|test"
    Private Const Hosts As String = "webserviceapl.anaf.ro|api.anaf.ro"
    Private Const NsEt As String = "mfp:anaf:dgti:eTransport:declaratie:v2"
    Private ReadOnly inv As CultureInfo = CultureInfo.InvariantCulture

    Private Function Errors(ParamArray msgs As String()) As Resp
        Return Json(New Dictionary(Of String, Object) From {
            {"dateResponse", Efactura.RoNow().ToString("yyyyMMddHHmm")}, {"ExecutionStatus", 1},
            {"Errors", Messages(msgs, "errorMessage")}, {"trace_id", Guid.NewGuid.ToString}})
    End Function

    ''' <summary>Messages as the answers list them: each an object with its text under key.</summary>
    Private Function Messages(msgs As IEnumerable(Of String), key As String) As Dictionary(Of String, Object)()
        Return msgs.Select(Function(m) New Dictionary(Of String, Object) From {{key, m}}).ToArray
    End Function

    ''' <summary>
    ''' A new UIT: 14 characters from digits and capitals and 2 check digits (their character
    ''' codes, weighted by position, modulo 97), not used before in this store.
    ''' </summary>
    Private Function NewUit(d As String) As String
        Const abc = "0123456789ABCDEFGHIJKLMNPQRSTUVWXYZ"
        Dim used As New HashSet(Of String)(Efactura.Metas(d).Select(Function(m) m("uit")))
        Dim rnd As New Random
        Do
            Dim s As New StringBuilder
            Dim k = 0
            For i = 1 To 14
                Dim c = abc(rnd.Next(abc.Length))
                s.Append(c)
                k += AscW(c) * i
            Next
            s.Append((k Mod 97).ToString("00"))
            If Not used.Contains(s.ToString) Then Return s.ToString
        Loop
    End Function

    ''' <summary>The parts of the request's path after marker (upload/ETRANSP/cui/ver gives ETRANSP, cui, ver).</summary>
    Private Function PathParts(r As Req, marker As String) As String()
        Return r.Path.Substring(r.Path.IndexOf(marker, StringComparison.OrdinalIgnoreCase) + marker.Length).Trim("/"c).Split("/"c)
    End Function

    Private Function Attr(e As XmlElement, name As String) As String
        Return If(e Is Nothing, "", e.GetAttribute(name).Trim)
    End Function

    ''' <summary>
    ''' The checks of a notification: the elements and attributes the declaration requires (goods,
    ''' partner, transport data, route ends, transport documents).
    ''' </summary>
    Private Function CheckNotificare(n As XmlElement, ns As XmlNamespaceManager) As List(Of String)
        Dim errs As New List(Of String)
        If Attr(n, "codTipOperatiune") = "" Then errs.Add("Atributul codTipOperatiune lipseste")
        Dim bunuri = n.SelectNodes("e:bunuriTransportate", ns)
        If bunuri.Count = 0 Then errs.Add("Declaratia trebuie sa contina cel putin un element bunuriTransportate")
        Dim i = 0
        For Each b As XmlElement In bunuri
            i += 1
            For Each a In {"codScopOperatiune", "denumireMarfa", "cantitate", "codUnitateMasura", "greutateBruta"}
                If Attr(b, a) = "" Then errs.Add("bunuriTransportate " & i & ": atributul " & a & " lipseste")
            Next
            For Each a In {"cantitate", "greutateNeta", "greutateBruta", "valoareLeiFaraTva"}
                Dim v = Attr(b, a), x As Decimal
                If v <> "" AndAlso Not Decimal.TryParse(v, NumberStyles.AllowDecimalPoint, inv, x) Then errs.Add("bunuriTransportate " & i & ": " & a & "=" & v & " nu este un numar")
            Next
        Next
        Dim p = DirectCast(n.SelectSingleNode("e:partenerComercial", ns), XmlElement)
        If p Is Nothing Then
            errs.Add("Elementul partenerComercial lipseste")
        Else
            If Attr(p, "codTara") = "" Then errs.Add("partenerComercial: atributul codTara lipseste")
            If Attr(p, "denumire") = "" Then errs.Add("partenerComercial: atributul denumire lipseste")
            If Attr(p, "codTara") = "RO" AndAlso Attr(p, "cod") <> "" AndAlso Not Efactura.CifValid(Attr(p, "cod")) Then errs.Add("partenerComercial: codul " & Attr(p, "cod") & " nu este un CIF valid")
        End If
        Dim t = DirectCast(n.SelectSingleNode("e:dateTransport", ns), XmlElement)
        If t Is Nothing Then
            errs.Add("Elementul dateTransport lipseste")
        Else
            For Each a In {"nrVehicul", "codTaraOrgTransport", "denumireOrgTransport", "dataTransport"}
                If Attr(t, a) = "" Then errs.Add("dateTransport: atributul " & a & " lipseste")
            Next
            If Attr(t, "dataTransport") <> "" AndAlso Not Date.TryParseExact(Attr(t, "dataTransport"), "yyyy-MM-dd", inv, DateTimeStyles.None, Nothing) Then errs.Add("dateTransport: dataTransport=" & Attr(t, "dataTransport") & " nu are forma AAAA-LL-ZZ")
        End If
        For Each l In {"locStartTraseuRutier", "locFinalTraseuRutier"}
            Dim e = DirectCast(n.SelectSingleNode("e:" & l, ns), XmlElement)
            If e Is Nothing Then
                errs.Add("Elementul " & l & " lipseste")
            ElseIf Attr(e, "codPtf") = "" AndAlso Attr(e, "codBirouVamal") = "" AndAlso e.SelectSingleNode("e:locatie", ns) Is Nothing Then
                errs.Add(l & ": trebuie dat codPtf, codBirouVamal sau locatie")
            End If
        Next
        Dim docs = n.SelectNodes("e:documenteTransport", ns)
        If docs.Count = 0 Then errs.Add("Declaratia trebuie sa contina cel putin un element documenteTransport")
        For Each dt As XmlElement In docs
            If Attr(dt, "tipDocument") = "" OrElse Attr(dt, "dataDocument") = "" Then errs.Add("documenteTransport: atributele tipDocument si dataDocument sunt obligatorii")
        Next
        Return errs
    End Function

    ''' <summary>
    ''' upload/ETRANSP/&lt;cui&gt;[/&lt;ver&gt;]: keeps the declaration, gives it an upload index
    ''' (and a UIT for a notification) and checks it; Errors when the request itself is wrong.
    ''' </summary>
    <Route(Hosts, "/ETRANSPORT/ws/v1/upload/", Envs)>
    Public Function Upload(r As Req) As Resp
        Dim parts = PathParts(r, "/upload/")
        If parts(0) <> "ETRANSP" Then Return Errors("Standardul " & parts(0) & " nu este acceptat (ETRANSP)")
        Dim cui = If(parts.Length > 1, parts(1), "")
        Dim ver = If(parts.Length > 2, parts(2), "1")
        If Not Regex.IsMatch(cui, "^\d{2,13}$") OrElse Not Efactura.CifValid(cui) Then Return Errors("CIF introdus= " & cui & " nu este valid")
        If ver <> "1" AndAlso ver <> "2" Then Return Errors("Versiunea " & ver & " nu este acceptata")
        Dim bad As String = Nothing
        Dim x = LoadXml(r.Body, bad)
        If x Is Nothing Then Return Errors(bad)
        Dim root = x.DocumentElement
        If root.LocalName <> "eTransport" OrElse root.NamespaceURI <> NsEt Then Return Errors("Elementul radacina trebuie sa fie eTransport (" & NsEt & ")")
        If Attr(root, "codDeclarant") <> cui Then Return Errors("codDeclarant=" & Attr(root, "codDeclarant") & " nu corespunde cu CIF introdus= " & cui)
        Dim ns = NsOf(x)
        Dim kinds = {"notificare", "confirmare", "modifVehicul", "stergere"}
        Dim el = root.ChildNodes.OfType(Of XmlElement).Where(Function(c) kinds.Contains(c.LocalName)).ToList
        If el.Count <> 1 Then Return Errors("Declaratia trebuie sa contina exact unul din elementele notificare, confirmare, modifVehicul, stergere")
        Dim e = el(0)
        SyncLock Server.Gate
            Dim d = EnvFolder(r, "etransport")
            Dim all = Efactura.Metas(d)
            Dim errs As New List(Of String)
            Dim m As New Dictionary(Of String, String) From {{"cui", cui}, {"ver", ver}, {"creat", Date.UtcNow.ToString("o")}}
            ' The UIT a declaration acts on: the one it confirms, changes, deletes or corrects.
            Dim target = Attr(DirectCast(If(e.LocalName = "notificare", e.SelectSingleNode("e:corectie", ns), e), XmlElement), "uit")
            If e.LocalName = "notificare" Then
                m("tip") = "NOT"
                errs.AddRange(CheckNotificare(e, ns))
            Else
                m("tip") = If(e.LocalName = "confirmare", "CONF", If(e.LocalName = "modifVehicul", "MODIF", "STERG"))
                If target = "" Then errs.Add("Atributul uit lipseste")
                If e.LocalName = "confirmare" AndAlso Not {"10", "20", "30"}.Contains(Attr(e, "tipConfirmare")) Then errs.Add("tipConfirmare=" & Attr(e, "tipConfirmare") & " nu este acceptat (10, 20, 30)")
                If e.LocalName = "modifVehicul" AndAlso Attr(e, "nrVehicul") = "" Then errs.Add("modifVehicul: atributul nrVehicul lipseste")
                If e.LocalName = "modifVehicul" AndAlso Not Date.TryParseExact(Attr(e, "dataModificare"), "yyyy-MM-ddTHH:mm:ss", inv, DateTimeStyles.None, Nothing) Then errs.Add("modifVehicul: dataModificare=" & Attr(e, "dataModificare") & " nu are forma AAAA-LL-ZZTHH:MM:SS")
            End If
            If target <> "" Then
                Dim orig = all.Where(Function(a) a("tip") = "NOT" AndAlso a("stare") = "ok" AndAlso a("uit") = target).ToList
                If orig.Count = 0 Then
                    errs.Add("UIT " & target & " nu exista")
                ElseIf all.Any(Function(a) a("tip") = "STERG" AndAlso a("stare") = "ok" AndAlso a("uit") = target) Then
                    errs.Add("UIT " & target & " a fost sters")
                End If
            End If
            Dim idx = Efactura.NextNumber(Path.Combine(d, "index.txt"), 5000000001)
            m("index") = idx
            m("uit") = If(target <> "", target, If(m("tip") = "NOT", NewUit(d), ""))
            m("stare") = If(errs.Count = 0, "ok", "nok")
            m("erori") = String.Join(vbLf, errs)
            IO.File.WriteAllBytes(Path.Combine(d, idx & ".xml"), r.Body)
            Efactura.WriteMeta(Path.Combine(d, idx & ".txt"), m)
            Dim ans As New Dictionary(Of String, Object) From {{"dateResponse", Efactura.RoNow().ToString("yyyyMMddHHmm")}, {"ExecutionStatus", 0}, {"index_incarcare", idx}}
            If m("tip") = "NOT" Then ans("UIT") = m("uit")
            ans("trace_id") = Guid.NewGuid.ToString
            ans("atentie") = "Starea se obtine prin stareMesaj/" & idx
            Return Json(ans)
        End SyncLock
    End Function

    ''' <summary>stareMesaj/&lt;index&gt;: ok, or nok with the errors found.</summary>
    <Route(Hosts, "/ETRANSPORT/ws/v1/stareMesaj/", Envs)>
    Public Function StareMesaj(r As Req) As Resp
        Dim id = r.Path.Substring(r.Path.LastIndexOf("/"c) + 1)
        If Not Regex.IsMatch(id, "^\d+$") Then Return Errors("Index incarcare introdus= " & id & " nu este un numar intreg")
        Dim f = Path.Combine(EnvFolder(r, "etransport"), id & ".txt")
        If Not IO.File.Exists(f) Then Return Errors("Nu exista niciun mesaj pentru index_incarcare=" & id)
        Dim m = Efactura.ReadMeta(f)
        Dim ans As New Dictionary(Of String, Object) From {{"stare", m("stare")}, {"dateResponse", Efactura.RoNow().ToString("yyyyMMddHHmm")}, {"ExecutionStatus", 0}}
        If m("stare") <> "ok" Then
            ans("Errors") = Messages(m("erori").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries), "errorMessage")
        End If
        ans("trace_id") = Guid.NewGuid.ToString
        Return Json(ans)
    End Function

    Private Function Dec(v As String) As Decimal
        Dim x As Decimal
        Decimal.TryParse(v, NumberStyles.AllowDecimalPoint, inv, x)
        Return x
    End Function

    ''' <summary>
    ''' lista/&lt;days&gt;/&lt;cui&gt;: the notifications of the last days (1-60) that the code
    ''' declared or that name it, one entry per UIT (the latest correction), with its confirmation
    ''' and vehicle changes; deleted UITs are left out, rejected uploads carry their errors.
    ''' </summary>
    <Route(Hosts, "/ETRANSPORT/ws/v1/lista/", Envs)>
    Public Function Lista(r As Req) As Resp
        Dim parts = PathParts(r, "/lista/")
        Dim days As Integer
        If parts.Length < 2 OrElse Not Integer.TryParse(parts(0), days) OrElse days < 1 OrElse days > 60 Then Return Errors("Numarul de zile trebuie sa fie intre 1 si 60")
        Dim cui = parts(1)
        If Not Regex.IsMatch(cui, "^\d{2,13}$") Then Return Errors("CIF introdus= " & cui & " nu este un numar")
        Dim d = EnvFolder(r, "etransport")
        Dim all = Efactura.Metas(d)
        Dim since = Date.UtcNow.AddDays(-days)
        Dim items As New List(Of Dictionary(Of String, Object))
        ' The latest notification of each UIT (a correction replaces what it corrects).
        Dim latest = all.Where(Function(m) m("tip") = "NOT").GroupBy(Function(m) m("uit")).Select(Function(g) g.Last)
        For Each m In latest
            If Date.Parse(m("creat"), Nothing, DateTimeStyles.RoundtripKind).ToUniversalTime < since Then Continue For
            Dim uit = m("uit")
            If m("stare") = "ok" AndAlso all.Any(Function(a) a("tip") = "STERG" AndAlso a("stare") = "ok" AndAlso a("uit") = uit) Then Continue For
            Dim ns As XmlNamespaceManager = Nothing
            Dim n = Stored(d, m, "notificare", ns)
            Dim root = DirectCast(n.ParentNode, XmlElement)
            Dim p = DirectCast(n.SelectSingleNode("e:partenerComercial", ns), XmlElement)
            Dim t = DirectCast(n.SelectSingleNode("e:dateTransport", ns), XmlElement)
            If m("cui") <> cui AndAlso Attr(p, "cod") <> cui AndAlso Attr(t, "codOrgTransport") <> cui Then Continue For
            Dim it As New Dictionary(Of String, Object)
            it("uit") = uit
            it("id_incarcare") = Long.Parse(m("index"))
            it("data_creare") = TimeZoneInfo.ConvertTimeFromUtc(Date.Parse(m("creat"), Nothing, DateTimeStyles.RoundtripKind).ToUniversalTime, Efactura.RoZone()).ToString("yyyyMMddHHmmss")
            it("cod_decl") = m("cui")
            If Attr(root, "refDeclarant") <> "" Then it("ref_decl") = Attr(root, "refDeclarant")
            If Attr(root, "declPostAvarie") <> "" Then it("post_avarie") = Attr(root, "declPostAvarie")
            it("tip") = "NOT"
            it("tip_op") = Attr(n, "codTipOperatiune")
            Dim bunuri = n.SelectNodes("e:bunuriTransportate", ns).OfType(Of XmlElement).ToList
            If bunuri.Count > 0 Then
                it("nr_linii") = bunuri.Count.ToString
                it("gr_tot_neta") = bunuri.Sum(Function(b) Dec(Attr(b, "greutateNeta"))).ToString("0.00", inv)
                it("gr_tot_bruta") = bunuri.Sum(Function(b) Dec(Attr(b, "greutateBruta"))).ToString("0.00", inv)
                it("val_tot") = bunuri.Sum(Function(b) Dec(Attr(b, "valoareLeiFaraTva"))).ToString("0.00", inv)
            End If
            If p IsNot Nothing Then
                it("pc_tara") = Attr(p, "codTara")
                If Attr(p, "cod") <> "" Then it("pc_cod") = Attr(p, "cod")
                it("pc_den") = Attr(p, "denumire")
            End If
            If t IsNot Nothing Then
                it("tr_tara") = Attr(t, "codTaraOrgTransport")
                If Attr(t, "codOrgTransport") <> "" Then it("tr_cod") = Attr(t, "codOrgTransport")
                it("tr_den") = Attr(t, "denumireOrgTransport")
                it("nr_veh") = Attr(t, "nrVehicul")
                If Attr(t, "nrRemorca1") <> "" Then it("nr_rem1") = Attr(t, "nrRemorca1")
                If Attr(t, "nrRemorca2") <> "" Then it("nr_rem2") = Attr(t, "nrRemorca2")
                Dim dt As Date
                If Date.TryParseExact(Attr(t, "dataTransport"), "yyyy-MM-dd", inv, DateTimeStyles.None, dt) Then it("data_transp") = dt.ToString("yyyyMMddHHmmss")
            End If
            If m("stare") <> "ok" Then
                it("mesaje") = Messages(m("erori").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries), "mesaj")
            Else
                ' The latest confirmation and every change of vehicle made for this UIT.
                Dim conf = all.LastOrDefault(Function(a) a("tip") = "CONF" AndAlso a("stare") = "ok" AndAlso a("uit") = uit)
                If conf IsNot Nothing Then
                    Dim c = Stored(d, conf, "confirmare")
                    Dim cd As New Dictionary(Of String, Object) From {{"tip_conf", Attr(c, "tipConfirmare")}}
                    If Attr(c, "observatii") <> "" Then cd("obs") = Attr(c, "observatii")
                    it("confirmare") = cd
                End If
                Dim mods As New List(Of Dictionary(Of String, Object))
                For Each a In all.Where(Function(z) z("tip") = "MODIF" AndAlso z("stare") = "ok" AndAlso z("uit") = uit)
                    Dim v = Stored(d, a, "modifVehicul")
                    Dim md As New Dictionary(Of String, Object) From {{"nr_veh", Attr(v, "nrVehicul")}}
                    If Attr(v, "nrRemorca1") <> "" Then md("nr_rem1") = Attr(v, "nrRemorca1")
                    If Attr(v, "nrRemorca2") <> "" Then md("nr_rem2") = Attr(v, "nrRemorca2")
                    md("data_modif_veh") = Date.ParseExact(Attr(v, "dataModificare"), "yyyy-MM-ddTHH:mm:ss", inv).ToString("yyyyMMddHHmmss")
                    If Attr(v, "observatii") <> "" Then md("obs") = Attr(v, "observatii")
                    mods.Add(md)
                Next
                If mods.Count > 0 Then it("modif_veh") = mods.ToArray
            End If
            items.Add(it)
        Next
        If items.Count = 0 Then Return Errors("Nu exista mesaje in ultimele " & days & " zile")
        Return Json(New Dictionary(Of String, Object) From {
            {"mesaje", items.ToArray}, {"serial", Guid.NewGuid.ToString("N").Substring(0, 16)}, {"cui", cui},
            {"titlu", "Lista Mesaje disponibile din ultimele " & days & " zile"}, {"numar_total", items.Count}})
    End Function

    Private Function NsOf(x As XmlDocument) As XmlNamespaceManager
        Dim n As New XmlNamespaceManager(x.NameTable)
        n.AddNamespace("e", NsEt)
        Return n
    End Function

    ''' <summary>The element kind (notificare, confirmare, ...) of a kept upload, with its namespaces in ns.</summary>
    Private Function Stored(d As String, m As Dictionary(Of String, String), kind As String, Optional ByRef ns As XmlNamespaceManager = Nothing) As XmlElement
        Dim x As New XmlDocument
        x.Load(Path.Combine(d, m("index") & ".xml"))
        ns = NsOf(x)
        Return DirectCast(x.DocumentElement.SelectSingleNode("e:" & kind, ns), XmlElement)
    End Function
End Module
