' Stand-in for the tax authority's e-Factura web services (RO e-Factura, FCTEL/rest), as ixvebex
' calls them (proces.InvoiceUpload, InvoiceAnswer and InvoiceSync, Dialog19): upload, stareMesaj, descarcare, listaMesajePaginatieFactura
' and validare/FACT1|FCN, on the certificate hosts (webserviceapl/webservicesp.anaf.ro) and on
' api.anaf.ro with an OAuth Bearer token. Each environment (prod, test) keeps its uploads under
' <data>/efactura/<env>/: <index>.xml is the file as received, <index>.txt what was found in it
' (who sent it, for whom, its state, the errors and its download id). The answers are worked out
' from those files: a valid invoice uploaded by the supplier shows in the supplier's list as sent
' and in the buyer's list as received; a buyer's message (standard RASP) shows to the supplier.
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

Public Module Efactura
    Private Const Envs As String = "prod|test"
    Private Const Hosts As String = "webserviceapl.anaf.ro|webservicesp.anaf.ro|api.anaf.ro"
    Private Const NsCbc As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
    Private Const NsCac As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
    Private Const PerPage As Integer = 500
    ''' <summary>
    ''' How far past 60 days a list may start: a client that asks for the whole 60 days moves the
    ''' start back by 60 s and by its clock's difference to the service (ixvebex: 60 s plus
    ''' myTimeAdjust, which its update check keeps within 350 s: at most 410 s), and the request
    ''' takes its time to arrive. 10 minutes covers both; a start older still means a clock that is
    ''' really off.
    ''' </summary>
    Private ReadOnly Leeway As TimeSpan = TimeSpan.FromMinutes(10)

    ''' <summary>Romanian local time, in which the service writes its dates.</summary>
    Friend Function RoNow() As Date
        Return TimeZoneInfo.ConvertTimeFromUtc(Date.UtcNow, RoZone())
    End Function
    Friend Function RoZone() As TimeZoneInfo
        For Each id In {"Europe/Bucharest", "GTB Standard Time", "E. Europe Standard Time"}
            Try
                Return TimeZoneInfo.FindSystemTimeZoneById(id)
            Catch ex As Exception
            End Try
        Next
        Return TimeZoneInfo.Local
    End Function

    ''' <summary>The check digit rules of Romanian tax codes (CIF and CNP).</summary>
    Friend Function CifValid(cif As String) As Boolean
        cif = Regex.Replace(If(cif, ""), "[^\d]", "")
        If cif = "" OrElse cif.StartsWith("0") Then Return False
        If cif.Length = 13 Then
            Dim w = "279146358279", s = 0
            For i = 0 To 11
                s += CInt(cif.Substring(i, 1)) * CInt(w.Substring(i, 1))
            Next
            s = s Mod 11
            If s = 10 Then s = 1
            Return s = CInt(cif.Substring(12, 1))
        ElseIf cif.Length >= 2 AndAlso cif.Length <= 10 Then
            Dim w = "7532175321".Substring(10 - cif.Length), s = 0
            For i = 0 To cif.Length - 2
                s += CInt(cif.Substring(i, 1)) * CInt(w.Substring(i, 1))
            Next
            s = s * 10 Mod 11
            If s = 10 Then s = 0
            Return s = CInt(cif.Substring(cif.Length - 1))
        End If
        Return False
    End Function

    ''' <summary>The next number of a counter kept in a file of the data folder.</summary>
    Friend Function NextNumber(file As String, first As Long) As Long
        Dim n As Long = first
        If IO.File.Exists(file) Then n = Long.Parse(IO.File.ReadAllText(file).Trim) + 1
        IO.File.WriteAllText(file, n.ToString)
        Return n
    End Function

    ''' <summary>A record of key=value lines (values escaped), as kept beside each upload.</summary>
    Friend Function ReadMeta(file As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For Each l In IO.File.ReadAllLines(file)
            Dim k = l.IndexOf("="c)
            If k > 0 Then d(l.Substring(0, k)) = Uri.UnescapeDataString(l.Substring(k + 1))
        Next
        Return d
    End Function
    ''' <summary>The records of a store's uploads (&lt;index&gt;.txt), by index.</summary>
    Friend Function Metas(d As String) As List(Of Dictionary(Of String, String))
        Return Directory.GetFiles(d, "*.txt").Where(Function(f) Regex.IsMatch(Path.GetFileName(f), "^\d+\.txt$")).
            Select(Function(f) ReadMeta(f)).OrderBy(Function(m) Long.Parse(m("index"))).ToList
    End Function
    Friend Sub WriteMeta(file As String, d As Dictionary(Of String, String))
        IO.File.WriteAllLines(file, d.Select(Function(x) x.Key & "=" & Uri.EscapeDataString(If(x.Value, ""))).ToArray)
    End Sub

    Private Function XmlAnswer(ns As String, attrs As Dictionary(Of String, String), Optional errors As IEnumerable(Of String) = Nothing, Optional errTag As String = "Errors") As Resp
        Dim x As New XmlDocument
        x.AppendChild(x.CreateXmlDeclaration("1.0", "UTF-8", "yes"))
        Dim h = x.CreateElement("header", ns)
        x.AppendChild(h)
        For Each a In attrs
            h.SetAttribute(a.Key, a.Value)
        Next
        If errors IsNot Nothing Then
            For Each e In errors
                Dim n = x.CreateElement(errTag, ns)
                n.SetAttribute("errorMessage", e)
                h.AppendChild(n)
            Next
        End If
        Return Resp.Text(x.OuterXml, "application/xml; charset=utf-8")
    End Function

    ''' <summary>The file as XML, or Nothing with the error added to errs.</summary>
    Private Function Parse(xb As Byte(), errs As List(Of String)) As XmlDocument
        Dim bad As String = Nothing
        Dim x = LoadXml(xb, bad)
        If x Is Nothing Then errs.Add("E: " & bad)
        Return x
    End Function

    Private Function Node(x As XmlNode, path As String, ns As XmlNamespaceManager) As String
        Dim n = x.SelectSingleNode(path, ns)
        Return If(n Is Nothing, "", n.InnerText.Trim)
    End Function

    ''' <summary>A tax code as the invoice gives it, digits only when it is Romanian ("RO 123" gives 123).</summary>
    Private Function CifOf(s As String) As String
        s = s.Trim.ToUpper
        If s.StartsWith("RO") Then s = s.Substring(2)
        s = s.Trim
        Return If(Regex.IsMatch(s, "^\d+$"), s, "")
    End Function

    ''' <summary>
    ''' Checks a UBL Invoice (FACT1) or CreditNote (FCN) as far as the answer format reaches: the
    ''' XML is well formed, the root is the expected UBL document and the elements the rules require
    ''' (EN 16931 business rules, Romanian tax codes) are present. Fills the parties found.
    ''' </summary>
    Private Function CheckUbl(xb As Byte(), code As String, ByRef seller As String, ByRef buyer As String, ByRef typeCode As String) As List(Of String)
        Dim errs As New List(Of String)
        Dim x = Parse(xb, errs)
        If x Is Nothing Then Return errs
        Dim root = x.DocumentElement
        Dim doc = If(code = "FCN", "CreditNote", "Invoice")
        If root.LocalName <> doc OrElse root.NamespaceURI <> "urn:oasis:names:specification:ubl:schema:xsd:" & doc & "-2" Then
            errs.Add("E: Elementul radacina trebuie sa fie " & doc & " (urn:oasis:names:specification:ubl:schema:xsd:" & doc & "-2), nu " & root.Name)
            Return errs
        End If
        Dim ns As New XmlNamespaceManager(x.NameTable)
        ns.AddNamespace("cbc", NsCbc)
        ns.AddNamespace("cac", NsCac)
        Dim req As New List(Of String()) From {
            New String() {"cbc:CustomizationID", "[BR-01]-A " & doc & " shall have a Specification identifier (BT-24)."},
            New String() {"cbc:ID", "[BR-02]-A " & doc & " shall have an " & doc & " number (BT-1)."},
            New String() {"cbc:IssueDate", "[BR-03]-A " & doc & " shall have an " & doc & " issue date (BT-2)."},
            New String() {"cbc:" & doc & "TypeCode", "[BR-04]-A " & doc & " shall have an " & doc & " type code (BT-3)."},
            New String() {"cbc:DocumentCurrencyCode", "[BR-05]-A " & doc & " shall have an " & doc & " currency code (BT-5)."},
            New String() {"cac:AccountingSupplierParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName", "[BR-06]-A " & doc & " shall contain the Seller name (BT-27)."},
            New String() {"cac:AccountingCustomerParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName", "[BR-07]-A " & doc & " shall contain the Buyer name (BT-44)."},
            New String() {"cac:AccountingSupplierParty/cac:Party/cac:PostalAddress", "[BR-08]-A " & doc & " shall contain the Seller postal address (BG-5)."},
            New String() {"cac:AccountingSupplierParty/cac:Party/cac:PostalAddress/cac:Country/cbc:IdentificationCode", "[BR-09]-The Seller postal address (BG-5) shall contain a Seller country code (BT-40)."},
            New String() {"cac:AccountingCustomerParty/cac:Party/cac:PostalAddress", "[BR-10]-A " & doc & " shall contain the Buyer postal address (BG-8)."},
            New String() {"cac:AccountingCustomerParty/cac:Party/cac:PostalAddress/cac:Country/cbc:IdentificationCode", "[BR-11]-The Buyer postal address shall contain a Buyer country code (BT-55)."},
            New String() {"cac:LegalMonetaryTotal/cbc:LineExtensionAmount", "[BR-12]-A " & doc & " shall have the Sum of " & doc & " line net amount (BT-106)."},
            New String() {"cac:LegalMonetaryTotal/cbc:TaxExclusiveAmount", "[BR-13]-A " & doc & " shall have the " & doc & " total amount without VAT (BT-109)."},
            New String() {"cac:LegalMonetaryTotal/cbc:TaxInclusiveAmount", "[BR-14]-A " & doc & " shall have the " & doc & " total amount with VAT (BT-112)."},
            New String() {"cac:LegalMonetaryTotal/cbc:PayableAmount", "[BR-15]-A " & doc & " shall have the Amount due for payment (BT-115)."},
            New String() {"cac:" & doc & "Line", "[BR-16]-A " & doc & " shall have at least one " & doc & " line (BG-25)."},
            New String() {"cac:TaxTotal", "[BR-CO-18]-A " & doc & " shall at least have one VAT breakdown group (BG-23)."}
        }
        For Each q In req
            If root.SelectSingleNode(q(0), ns) Is Nothing Then errs.Add("E: validare semantica " & q(1))
        Next
        Dim d = Node(root, "cbc:IssueDate", ns)
        If d <> "" AndAlso Not Date.TryParseExact(d, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Nothing) Then
            errs.Add("E: validare semantica [UBL-DT-08]-Data " & d & " din cbc:IssueDate nu are forma AAAA-LL-ZZ")
        End If
        typeCode = Node(root, "cbc:" & doc & "TypeCode", ns)
        For Each line As XmlNode In root.SelectNodes("cac:" & doc & "Line", ns)
            If line.SelectSingleNode("cbc:ID", ns) Is Nothing Then errs.Add("E: validare semantica [BR-21]-Each " & doc & " line (BG-25) shall have an " & doc & " line identifier (BT-126).")
            If line.SelectSingleNode("cac:Item/cbc:Name", ns) Is Nothing Then errs.Add("E: validare semantica [BR-25]-Each " & doc & " line (BG-25) shall contain the Item name (BT-153).")
            If line.SelectSingleNode("cbc:LineExtensionAmount", ns) Is Nothing Then errs.Add("E: validare semantica [BR-24]-Each " & doc & " line (BG-25) shall have an " & doc & " line net amount (BT-131).")
        Next
        ' The seller's code: tax representative first, then the seller's own VAT or legal code.
        Dim cf = ""
        For Each p In {"cac:TaxRepresentativeParty/cac:PartyTaxScheme/cbc:CompanyID", "cac:AccountingSupplierParty/cac:Party/cac:PartyTaxScheme/cbc:CompanyID",
                       "cac:AccountingSupplierParty/cac:Party/cac:PartyLegalEntity/cbc:CompanyID", "cac:AccountingSupplierParty/cac:Party/cac:PartyIdentification/cbc:ID"}
            cf = Node(root, p, ns)
            If cf <> "" Then Exit For
        Next
        If cf = "" Then
            errs.Add("E: validare semantica [BR-CO-26]-In order for the buyer to automatically identify a supplier, the Seller identifier (BT-29), the Seller legal registration identifier (BT-30) and/or the Seller VAT identifier (BT-31) shall be present.")
        ElseIf Node(root, "cac:AccountingSupplierParty/cac:Party/cac:PostalAddress/cac:Country/cbc:IdentificationCode", ns).ToUpper = "RO" Then
            seller = CifOf(cf)
            If Not CifValid(seller) Then errs.Add("E: validare semantica [BR-RO-CIF]-Codul de identificare fiscala al vanzatorului (" & cf & ") nu este valid.") : seller = ""
        End If
        Dim cc = ""
        For Each p In {"cac:AccountingCustomerParty/cac:Party/cac:PartyTaxScheme/cbc:CompanyID", "cac:AccountingCustomerParty/cac:Party/cac:PartyLegalEntity/cbc:CompanyID",
                       "cac:AccountingCustomerParty/cac:Party/cac:PartyIdentification/cbc:ID"}
            cc = Node(root, p, ns)
            If cc <> "" Then Exit For
        Next
        If Node(root, "cac:AccountingCustomerParty/cac:Party/cac:PostalAddress/cac:Country/cbc:IdentificationCode", ns).ToUpper = "RO" AndAlso cc <> "" Then
            buyer = CifOf(cc)
            If Not CifValid(buyer) Then errs.Add("E: validare semantica [BR-RO-CIF]-Codul de identificare fiscala al cumparatorului (" & cc & ") nu este valid.") : buyer = ""
        End If
        Return errs
    End Function

    ''' <summary>The CII invoice (standard CII): well formed, the right root, number, date and parties.</summary>
    Private Function CheckCii(xb As Byte(), ByRef seller As String, ByRef buyer As String, ByRef typeCode As String) As List(Of String)
        Dim errs As New List(Of String)
        Dim x = Parse(xb, errs)
        If x Is Nothing Then Return errs
        Dim ns As New XmlNamespaceManager(x.NameTable)
        ns.AddNamespace("rsm", "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100")
        ns.AddNamespace("ram", "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100")
        Dim root = x.DocumentElement
        If root.LocalName <> "CrossIndustryInvoice" OrElse root.NamespaceURI <> ns.LookupNamespace("rsm") Then
            errs.Add("E: Elementul radacina trebuie sa fie CrossIndustryInvoice, nu " & root.Name)
            Return errs
        End If
        Dim a = "rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/"
        If Node(root, "rsm:ExchangedDocument/ram:ID", ns) = "" Then errs.Add("E: validare semantica [BR-02]-An Invoice shall have an Invoice number (BT-1).")
        If root.SelectSingleNode("rsm:ExchangedDocument/ram:IssueDateTime", ns) Is Nothing Then errs.Add("E: validare semantica [BR-03]-An Invoice shall have an Invoice issue date (BT-2).")
        typeCode = Node(root, "rsm:ExchangedDocument/ram:TypeCode", ns)
        If typeCode = "" Then errs.Add("E: validare semantica [BR-04]-An Invoice shall have an Invoice type code (BT-3).")
        If Node(root, a & "ram:SellerTradeParty/ram:Name", ns) = "" Then errs.Add("E: validare semantica [BR-06]-An Invoice shall contain the Seller name (BT-27).")
        If Node(root, a & "ram:BuyerTradeParty/ram:Name", ns) = "" Then errs.Add("E: validare semantica [BR-07]-An Invoice shall contain the Buyer name (BT-44).")
        seller = CifOf(Node(root, a & "ram:SellerTradeParty/ram:SpecifiedTaxRegistration/ram:ID", ns))
        If Node(root, a & "ram:BuyerTradeParty/ram:PostalTradeAddress/ram:CountryID", ns).ToUpper = "RO" Then buyer = CifOf(Node(root, a & "ram:BuyerTradeParty/ram:SpecifiedTaxRegistration/ram:ID", ns))
        Return errs
    End Function

    ''' <summary>validare/FACT1 or validare/FCN: the checks of an upload, answered in JSON.</summary>
    <Route(Hosts, "/FCTEL/rest/validare/", Envs)>
    Public Function Validare(r As Req) As Resp
        Dim code = r.Path.Substring(r.Path.LastIndexOf("/"c) + 1).ToUpper
        Dim trace = Guid.NewGuid.ToString
        If code <> "FACT1" AndAlso code <> "FCN" Then
            Return Json(New Dictionary(Of String, Object) From {{"stare", "nok"}, {"Messages", {New Dictionary(Of String, Object) From {{"message", "Standardul " & code & " nu este acceptat (FACT1, FCN)"}}}}, {"trace_id", trace}})
        End If
        Dim s = "", b = "", t = ""
        Dim errs = CheckUbl(r.Body, code, s, b, t)
        Dim ans As New Dictionary(Of String, Object) From {{"stare", If(errs.Count = 0, "ok", "nok")}}
        If errs.Count > 0 Then ans("Messages") = errs.Select(Function(e) New Dictionary(Of String, Object) From {{"message", e}}).ToArray
        ans("trace_id") = trace
        Return Json(ans)
    End Function

    ''' <summary>
    ''' upload?standard=UBL|CN|CII|RASP&amp;cif=N[&amp;extern=DA][&amp;autofactura=DA]: keeps the file,
    ''' gives it an upload index and checks it at once; the answer carries the index, or Errors when
    ''' the request itself is wrong.
    ''' </summary>
    <Route(Hosts, "/FCTEL/rest/upload", Envs)>
    Public Function Upload(r As Req) As Resp
        Const ns = "mfp:anaf:dgti:spv:respUploadFisier:v1"
        Dim dr = RoNow().ToString("yyyyMMddHHmm")
        Dim std = If(r.Query("standard"), "").ToUpper
        Dim cif = If(r.Query("cif"), "")
        Dim bad As String = Nothing
        If Not {"UBL", "CN", "CII", "RASP"}.Contains(std) Then
            bad = "Valorile acceptate pentru parametrul standard sunt UBL, CN, CII sau RASP"
        ElseIf Not Regex.IsMatch(cif, "^\d{2,13}$") Then
            bad = "CIF introdus= " & cif & " nu este un numar"
        ElseIf Not CifValid(cif) Then
            bad = "CIF introdus= " & cif & " nu este valid"
        ElseIf r.Body.Length = 0 Then
            bad = "Fisierul transmis este gol"
        End If
        If bad IsNot Nothing Then
            Return XmlAnswer(ns, New Dictionary(Of String, String) From {{"dateResponse", dr}, {"ExecutionStatus", "1"}}, {bad})
        End If
        SyncLock Server.Gate
            Dim d = EnvFolder(r, "efactura")
            Dim idx = NextNumber(Path.Combine(d, "index.txt"), 4000000001)
            IO.File.WriteAllBytes(Path.Combine(d, idx & ".xml"), r.Body)
            Dim m As New Dictionary(Of String, String) From {
                {"index", idx}, {"cif", cif}, {"standard", std}, {"extern", If(r.Query("extern"), "")}, {"autofactura", If(r.Query("autofactura"), "")},
                {"creat", Date.UtcNow.ToString("o")}, {"emitent", ""}, {"beneficiar", ""}, {"ref", ""}, {"tinta", ""}}
            Dim errs As List(Of String)
            If std = "RASP" Then
                errs = CheckRasp(d, r.Body, cif, m)
            Else
                Dim s = "", b = "", t = ""
                errs = If(std = "CII", CheckCii(r.Body, s, b, t), CheckUbl(r.Body, If(std = "CN", "FCN", "FACT1"), s, b, t))
                m("emitent") = s
                m("beneficiar") = If(m("extern").ToUpper = "DA", "", b)
                If errs.Count = 0 Then
                    ' The sender must be the supplier, or the buyer for a self-billed invoice (389).
                    Dim self = m("autofactura").ToUpper = "DA" OrElse t = "389"
                    If self AndAlso cif <> b Then
                        errs.Add("E: CIF introdus= " & cif & " nu corespunde cu CIF-ul cumparatorului din autofactura (" & b & ")")
                    ElseIf Not self AndAlso cif <> s Then
                        errs.Add("E: CIF introdus= " & cif & " nu corespunde cu CIF-ul vanzatorului din factura (" & s & ")")
                    End If
                    If self Then m("tinta") = s Else m("tinta") = m("beneficiar")
                End If
            End If
            ' The state is final as soon as the upload returns, so stareMesaj answers ok or nok at
            ' once. The real service processes an upload asynchronously, and stareMesaj can answer
            ' that the file is still being processed, a state this stub never gives.
            m("stare") = If(errs.Count = 0, "ok", "nok")
            m("erori") = String.Join(vbLf, errs)
            m("descarcare") = NextNumber(Path.Combine(d, "descarcare.txt"), 3000000001).ToString
            WriteMeta(Path.Combine(d, idx & ".txt"), m)
            Return XmlAnswer(ns, New Dictionary(Of String, String) From {{"dateResponse", dr}, {"ExecutionStatus", "0"}, {"index_incarcare", idx}})
        End SyncLock
    End Function

    ''' <summary>
    ''' A buyer's message about an invoice (Dialog19): header with index_incarcare and message; the
    ''' invoice must be one this service holds, received by the sender; it goes to the supplier.
    ''' </summary>
    Private Function CheckRasp(d As String, xb As Byte(), cif As String, m As Dictionary(Of String, String)) As List(Of String)
        Dim errs As New List(Of String)
        Dim x = Parse(xb, errs)
        If x Is Nothing Then Return errs
        Dim h = x.DocumentElement
        If h.LocalName <> "header" OrElse h.NamespaceURI <> "mfp:anaf:dgti:spv:reqMesaj:v1" Then
            errs.Add("E: Elementul radacina trebuie sa fie header (mfp:anaf:dgti:spv:reqMesaj:v1)")
            Return errs
        End If
        Dim ix = h.GetAttribute("index_incarcare"), msg = h.GetAttribute("message")
        If msg.Trim = "" Then errs.Add("E: Atributul message lipseste")
        If msg.Length > 1000 Then errs.Add("E: Mesajul depaseste 1000 de caractere")
        Dim f = Path.Combine(d, ix & ".txt")
        If Not Regex.IsMatch(ix, "^\d+$") OrElse Not IO.File.Exists(f) Then
            errs.Add("E: Nu exista factura cu index_incarcare=" & ix)
        Else
            Dim inv = ReadMeta(f)
            If inv("standard") = "RASP" OrElse inv("stare") <> "ok" OrElse inv("tinta") <> cif Then
                errs.Add("E: Factura cu index_incarcare=" & ix & " nu a fost primita de CIF " & cif)
            Else
                m("ref") = ix
                m("emitent") = cif
                m("tinta") = inv("cif")
            End If
        End If
        Return errs
    End Function

    ''' <summary>stareMesaj?id_incarcare=N: ok or nok with the download id, or Errors.</summary>
    <Route(Hosts, "/FCTEL/rest/stareMesaj", Envs)>
    Public Function StareMesaj(r As Req) As Resp
        Const ns = "mfp:anaf:dgti:efactura:stareMesajFactura:v1"
        Dim id = If(r.Query("id_incarcare"), "")
        If Not Regex.IsMatch(id, "^\d+$") Then
            Return XmlAnswer(ns, New Dictionary(Of String, String), {"Id_incarcare introdus= " & id & " nu este un numar intreg"})
        End If
        Dim f = Path.Combine(EnvFolder(r, "efactura"), id & ".txt")
        If Not IO.File.Exists(f) Then
            Return XmlAnswer(ns, New Dictionary(Of String, String), {"Nu exista factura cu id_incarcare= " & id})
        End If
        Dim m = ReadMeta(f)
        Return XmlAnswer(ns, New Dictionary(Of String, String) From {{"stare", m("stare")}, {"id_descarcare", m("descarcare")}})
    End Function

    ''' <summary>
    ''' descarcare?id=N: a ZIP with the file the message is about (the invoice, the buyer's message,
    ''' or the list of errors for a rejected upload) and the service's signature over it.
    ''' </summary>
    <Route(Hosts, "/FCTEL/rest/descarcare", Envs)>
    Public Function Descarcare(r As Req) As Resp
        Dim id = If(r.Query("id"), "")
        If Not Regex.IsMatch(id, "^\d+$") Then
            Return Json(New Dictionary(Of String, Object) From {{"eroare", "Id descarcare introdus= " & id & " nu este un numar intreg"}, {"titlu", "Descarcare mesaj"}})
        End If
        Dim d = EnvFolder(r, "efactura")
        Dim m = Metas(d).FirstOrDefault(Function(x) x("descarcare") = id)
        If m Is Nothing Then
            Return Json(New Dictionary(Of String, Object) From {{"eroare", "Pentru id=" & id & " nu exista inregistrat niciun mesaj"}, {"titlu", "Descarcare mesaj"}})
        End If
        Dim idx = m("index")
        Dim content As Byte()
        If m("stare") = "ok" Then
            content = IO.File.ReadAllBytes(Path.Combine(d, idx & ".xml"))
        Else
            Dim a = XmlAnswer("mfp:anaf:dgti:efactura:mesajEroriFactuta:v1", New Dictionary(Of String, String) From {{"Index_incarcare", idx}, {"Cif_emitent", m("cif")}}, m("erori").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries), "Error")
            content = a.Body
        End If
        Using ms As New MemoryStream
            Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
                Using s = z.CreateEntry(idx & ".xml").Open()
                    s.Write(content, 0, content.Length)
                End Using
                Dim sig = Signature(idx & ".xml", content)
                Using s = z.CreateEntry("semnatura_" & idx & ".xml").Open()
                    s.Write(sig, 0, sig.Length)
                End Using
            End Using
            Return New Resp With {.Body = ms.ToArray, .ContentType = "application/zip",
                .Headers = New Dictionary(Of String, String) From {{"Content-Disposition", "attachment; filename=" & id & ".zip"}}}
        End Using
    End Function

    ''' <summary>
    ''' The service's signature of a file: XML-DSig with the SHA-256 digest of the file and an
    ''' RSA-SHA256 signature by the service's key (made once and kept in the data folder).
    ''' </summary>
    Private Function Signature(name As String, content As Byte()) As Byte()
        Dim kf = Path.Combine(Server.Data, "efactura", "cheie.xml")
        ' The key pair is generated on first use and kept in the data folder, and its public half
        ' is put in KeyInfo, so the signature checks only against that key. The real service signs
        ' with its own certificate, which this stub does not have.
        Dim rsa As New RSACryptoServiceProvider(2048)
        SyncLock Server.Gate
            If IO.File.Exists(kf) Then rsa.FromXmlString(IO.File.ReadAllText(kf)) Else IO.File.WriteAllText(kf, rsa.ToXmlString(True))
        End SyncLock
        Dim digest = Convert.ToBase64String(SHA256.Create().ComputeHash(content))
        Dim si = "<SignedInfo><CanonicalizationMethod Algorithm=""http://www.w3.org/2001/10/xml-exc-c14n#""/><SignatureMethod Algorithm=""http://www.w3.org/2001/04/xmldsig-more#rsa-sha256""/>" &
            "<Reference URI=""" & name & """><DigestMethod Algorithm=""http://www.w3.org/2001/04/xmlenc#sha256""/><DigestValue>" & digest & "</DigestValue></Reference></SignedInfo>"
        Dim sv = Convert.ToBase64String(rsa.SignData(Encoding.UTF8.GetBytes(si), "SHA256"))
        Dim x = "<?xml version=""1.0"" encoding=""UTF-8""?><Signature xmlns=""http://www.w3.org/2000/09/xmldsig#"">" & si & "<SignatureValue>" & sv & "</SignatureValue>" &
            "<KeyInfo><KeyValue><RSAKeyValue><Modulus>" & Convert.ToBase64String(rsa.ExportParameters(False).Modulus) & "</Modulus><Exponent>" & Convert.ToBase64String(rsa.ExportParameters(False).Exponent) & "</Exponent></RSAKeyValue></KeyValue></KeyInfo></Signature>"
        Return Encoding.UTF8.GetBytes(x)
    End Function

    ''' <summary>
    ''' listaMesajePaginatieFactura?startTime=ms&amp;endTime=ms&amp;cif=N&amp;pagina=P[&amp;filtru=E|T|P|R]:
    ''' the messages of one tax code made in the interval, 500 a page: its uploads (sent invoices,
    ''' or errors), the invoices others uploaded for it (received) and the buyers' messages.
    ''' </summary>
    <Route(Hosts, "/FCTEL/rest/listaMesajePaginatieFactura", Envs)>
    Public Function Lista(r As Req) As Resp
        Dim cif = If(r.Query("cif"), ""), st = If(r.Query("startTime"), ""), en = If(r.Query("endTime"), ""), pg = If(r.Query("pagina"), "1"), fl = If(r.Query("filtru"), "").ToUpper
        Dim err As String = Nothing
        Dim t0, t1 As Date
        Dim p As Integer
        If Not Regex.IsMatch(cif, "^\d+$") Then
            err = "CIF introdus= " & cif & " nu este un numar"
        ElseIf Not Regex.IsMatch(st, "^\d+$") OrElse Not Regex.IsMatch(en, "^\d+$") Then
            err = "Parametrii startTime si endTime trebuie sa fie numere (milisecunde)"
        ElseIf Not Integer.TryParse(pg, p) OrElse p < 1 Then
            err = "Pagina introdusa= " & pg & " nu este un numar intreg pozitiv"
        ElseIf fl <> "" AndAlso Not {"E", "T", "P", "R"}.Contains(fl) Then
            err = "Valorile acceptate pentru parametrul filtru sunt E, T, P sau R"
        Else
            t0 = New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(CDbl(st))
            t1 = New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddMilliseconds(CDbl(en))
            If t1 < t0 Then
                err = "endTime nu poate fi inainte de startTime"
            ElseIf Date.UtcNow - t0 > TimeSpan.FromDays(60) + Leeway Then
                err = "startTime = " & TimeZoneInfo.ConvertTimeFromUtc(t0, RoZone()).ToString("dd-MM-yyyy HH:mm:ss") & " nu poate fi mai vechi de 60 de zile fata de momentul requestului = " & RoNow().ToString("dd-MM-yyyy HH:mm:ss")
            End If
        End If
        If err IsNot Nothing Then Return Json(New Dictionary(Of String, Object) From {{"eroare", err}, {"titlu", "Lista Mesaje"}})
        Dim d = EnvFolder(r, "efactura")
        Dim all As New List(Of Dictionary(Of String, Object))
        For Each m In Metas(d)
            Dim c = Date.Parse(m("creat"), Nothing, Globalization.DateTimeStyles.RoundtripKind).ToUniversalTime
            If c < t0 OrElse c > t1 Then Continue For
            Dim tip As String = Nothing, det As String = Nothing
            Dim rasp = m("standard") = "RASP"
            If m("cif") = cif Then
                If m("stare") <> "ok" Then
                    tip = "ERORI FACTURA" : det = "Erori de validare identificate la factura primita cu id_incarcare=" & m("index")
                ElseIf rasp Then
                    tip = "MESAJ CUMPARATOR TRANSMIS" : det = "Mesaj transmis de cif_emitent=" & cif & " catre cif_beneficiar=" & m("tinta") & " pentru factura cu id_incarcare=" & m("ref")
                Else
                    tip = "FACTURA TRIMISA" : det = "Factura cu id_incarcare=" & m("index") & " emisa de cif_emitent=" & m("emitent") & " pentru cif_beneficiar=" & m("beneficiar")
                End If
            ElseIf m("stare") = "ok" AndAlso m("tinta") = cif Then
                If rasp Then
                    tip = "MESAJ CUMPARATOR PRIMIT" : det = "Mesaj primit de la cif_emitent=" & m("cif") & " pentru factura cu id_incarcare=" & m("ref")
                Else
                    tip = "FACTURA PRIMITA" : det = "Factura cu id_incarcare=" & m("index") & " emisa de cif_emitent=" & m("emitent") & " pentru cif_beneficiar=" & m("beneficiar")
                End If
            End If
            If tip Is Nothing Then Continue For
            Dim k = If(tip.StartsWith("ERORI"), "E", If(tip.StartsWith("MESAJ"), "R", If(tip.EndsWith("TRIMISA"), "T", "P")))
            If fl <> "" AndAlso fl <> k Then Continue For
            all.Add(New Dictionary(Of String, Object) From {
                {"data_creare", TimeZoneInfo.ConvertTimeFromUtc(c, RoZone()).ToString("yyyyMMddHHmm")}, {"cif", cif}, {"id_solicitare", m("index")},
                {"detalii", det}, {"tip", tip}, {"id", m("descarcare")}})
        Next
        If all.Count = 0 Then
            Return Json(New Dictionary(Of String, Object) From {{"eroare", "Nu exista mesaje in intervalul selectat"}, {"titlu", "Lista Mesaje"}})
        End If
        Dim pages = CInt(Math.Ceiling(all.Count / PerPage))
        If p > pages Then
            Return Json(New Dictionary(Of String, Object) From {{"eroare", "Pagina solicitata " & p & " este mai mare decat numarul total de pagini " & pages}, {"titlu", "Lista Mesaje"}})
        End If
        Dim part = all.Skip((p - 1) * PerPage).Take(PerPage).ToArray
        Return Json(New Dictionary(Of String, Object) From {
            {"mesaje", part}, {"numar_inregistrari_in_pagina", part.Length}, {"numar_total_inregistrari_per_pagina", PerPage},
            {"numar_total_inregistrari", all.Count}, {"numar_total_pagini", pages}, {"index_pagina_curenta", p},
            {"serial", Guid.NewGuid.ToString("N").Substring(0, 16)}, {"cui", cif},
            {"titlu", "Lista Mesaje disponibile din intervalul " & TimeZoneInfo.ConvertTimeFromUtc(t0, RoZone()).ToString("dd-MM-yyyy HH:mm:ss") & " - " & TimeZoneInfo.ConvertTimeFromUtc(t1, RoZone()).ToString("dd-MM-yyyy HH:mm:ss")}})
    End Function
End Module
