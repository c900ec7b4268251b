' Stand-in for the tax authority's VAT payers registry (PlatitorTvaRest/api/v8/ws/tva), as
' ixvebex asks it (proces.AmefAndVatLookup get_tva; c2fa, j2cf, Dialog7, Dialog27, Dialog13): a POST of a JSON
' array of {"cui":N,"data":"yyyy-MM-dd"}, at most 100, answered with each company's general data
' and its state on the date asked (VAT registration, VAT on receipt, inactivity, deregistration).
' The companies come from the registry files read on each request: stubs/anaf/data/tva/*.xml (next to
' the build output's bin/Debug: the made-up companies shipped) and <data>/tva/*.xml, which a
' test can fill; a company in the data folder replaces one with the same cui.
Imports System.Globalization
Imports System.Web.Script.Serialization

''' <summary>
''' Answers VAT registry queries from XML company records, reloading the registry files on each
''' request. It reads the posted JSON array of cui and date pairs. A cui goes under found, with its
''' answer built for the asked date, when its record exists and its registration date is not after
''' that date; otherwise it goes under notFound. For VAT, VAT on receipt and inactivity, the periods
''' considered are those begun by the date, latest first, and an empty end date counts as still
''' open.
''' </summary>
Public Module Tva
    Private ReadOnly inv As CultureInfo = CultureInfo.InvariantCulture

    Private Function Registry() As Dictionary(Of String, XmlElement)
        Dim d As New Dictionary(Of String, XmlElement)
        For Each f In DataFiles("tva", "*.xml")
            Dim x As New XmlDocument
            x.Load(f)
            For Each e As XmlElement In x.SelectNodes("/firme/firma")
                d(e.GetAttribute("cui")) = e
            Next
        Next
        Return d
    End Function

    Private Function Dt(s As String) As Date
        Return If(s = "", Date.MaxValue, Date.ParseExact(s, "yyyy-MM-dd", inv))
    End Function

    ''' <summary>The periods (de, pana) of one kind that had begun by the date, latest first.</summary>
    Private Function Periods(f As XmlElement, kind As String, day As Date) As List(Of XmlElement)
        Return f.SelectNodes(kind).OfType(Of XmlElement).Where(Function(p) Dt(p.GetAttribute("de")) <= day).OrderByDescending(Function(p) Dt(p.GetAttribute("de"))).ToList
    End Function
    Private Function Within(p As XmlElement, day As Date) As Boolean
        Return p IsNot Nothing AndAlso Dt(p.GetAttribute("de")) <= day AndAlso day <= Dt(p.GetAttribute("pana"))
    End Function

    <Route("webservicesp.anaf.ro", "/PlatitorTvaRest/api/v8/ws/tva")>
    Public Function Interogare(r As Req) As Resp
        Dim q As Object()
        Try
            q = DirectCast(New JavaScriptSerializer().DeserializeObject(r.Text()), Object())
        Catch ex As Exception
            Return Resp.Text("Cererea trebuie sa fie o lista JSON de forma [{""cui"": 123, ""data"":""AAAA-LL-ZZ""}]", status:=400)
        End Try
        If q.Length > 100 Then Return Resp.Text("Numarul maxim de CUI-uri dintr-o cerere este 100", status:=400)
        Dim reg = Registry()
        Dim found As New List(Of Object), notFound As New List(Of Object)
        For Each o As Dictionary(Of String, Object) In q
            Dim cui = If(o.ContainsKey("cui"), Convert.ToString(o("cui"), inv), "")
            Dim ds = If(o.ContainsKey("data"), Convert.ToString(o("data"), inv), "")
            Dim day As Date
            If Not Date.TryParseExact(ds, "yyyy-MM-dd", inv, DateTimeStyles.None, day) Then
                Return Resp.Text("Data " & ds & " nu are forma AAAA-LL-ZZ", status:=400)
            End If
            Dim n As Long
            If Not Long.TryParse(cui, n) OrElse Not reg.ContainsKey(n.ToString) OrElse Dt(reg(n.ToString).GetAttribute("data_inregistrare")) > day Then
                notFound.Add(n)
                Continue For
            End If
            found.Add(Answer(reg(n.ToString), day))
        Next
        Dim ans As New Dictionary(Of String, Object) From {{"cod", 200}, {"message", "SUCCESS"}, {"found", found}, {"notFound", notFound}}
        Return Json(ans)
    End Function

    ''' <summary>One company as the registry shows it on a day.</summary>
    Private Function Answer(f As XmlElement, day As Date) As Dictionary(Of String, Object)
        Dim a = Function(k As String) f.GetAttribute(k)
        Dim ro = Function(s As String) If(s = "", "", Date.ParseExact(s, "yyyy-MM-dd", inv).ToString("dd.MM.yyyy"))
        Dim radiat = a("radiere") <> "" AndAlso Dt(a("radiere")) <= day
        Dim g As New Dictionary(Of String, Object) From {
            {"cui", Long.Parse(a("cui"))}, {"data", day.ToString("yyyy-MM-dd")}, {"denumire", a("denumire")}, {"adresa", a("adresa")},
            {"nrRegCom", a("nrRegCom")}, {"telefon", a("telefon")}, {"fax", ""}, {"codPostal", a("codPostal")}, {"act", ""},
            {"stare_inregistrare", If(radiat, "RADIERE din data " & ro(a("radiere")), "INREGISTRAT din data " & ro(a("data_inregistrare")))},
            {"data_inregistrare", a("data_inregistrare")}, {"cod_CAEN", a("cod_CAEN")}, {"iban", a("iban")}, {"statusRO_e_Factura", a("efactura") = "1"},
            {"organFiscalCompetent", a("organFiscalCompetent")}, {"forma_de_proprietate", a("forma_de_proprietate")},
            {"forma_organizare", a("forma_organizare")}, {"forma_juridica", a("forma_juridica")}}
        Dim tva = Periods(f, "tva", day)
        Dim scp = tva.Count > 0 AndAlso Within(tva(0), day)
        Dim perioade = tva.Select(Function(p) New Dictionary(Of String, Object) From {
            {"data_inceput_ScpTVA", p.GetAttribute("de")}, {"data_sfarsit_ScpTVA", If(Dt(p.GetAttribute("pana")) <= day, p.GetAttribute("pana"), "")},
            {"data_anul_imp_ScpTVA", ""}, {"mesaj_ScpTVA", If(Within(p, day), "platitor IN SCOPURI de TVA la data cautata", "")}}).ToArray
        Dim inc = Periods(f, "tvainc", day).FirstOrDefault
        Dim ina = Periods(f, "inactiv", day).FirstOrDefault
        Dim inaEnd = If(ina Is Nothing, "", If(Dt(ina.GetAttribute("pana")) <= day, ina.GetAttribute("pana"), ""))
        Return New Dictionary(Of String, Object) From {
            {"date_generale", g},
            {"inregistrare_scop_Tva", New Dictionary(Of String, Object) From {{"scpTVA", scp}, {"perioade_TVA", perioade}}},
            {"inregistrare_RTVAI", New Dictionary(Of String, Object) From {
                {"dataInceputTvaInc", If(inc Is Nothing, "", inc.GetAttribute("de"))},
                {"dataSfarsitTvaInc", If(inc Is Nothing OrElse Dt(inc.GetAttribute("pana")) > day, "", inc.GetAttribute("pana"))},
                {"dataActualizareTvaInc", ""}, {"dataPublicareTvaInc", ""}, {"tipActTvaInc", ""}, {"statusTvaIncasare", Within(inc, day)}}},
            {"stare_inactiv", New Dictionary(Of String, Object) From {
                {"dataInactivare", If(ina Is Nothing, "", ina.GetAttribute("de"))}, {"dataReactivare", inaEnd},
                {"dataPublicare", ""}, {"dataRadiere", If(radiat, a("radiere"), "")}, {"statusInactivi", Within(ina, day)}}},
            {"inregistrare_SplitTVA", New Dictionary(Of String, Object) From {{"dataInceputSplitTVA", ""}, {"dataAnulareSplitTVA", ""}, {"statusSplitTVA", False}}}}
    End Function
End Module
