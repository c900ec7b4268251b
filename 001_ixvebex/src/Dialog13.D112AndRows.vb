' For each selected client in cfs and each month of a requested period, this BackgroundWorker
' DoWork handler finds which recurring obligations fall due and builds a zero-value D112 XML for
' every month not yet declared. It uploads the XML to GridFS and inserts a matching record in the
' "de" collection. Progress goes back through bgw.ReportProgress, and a per-client message goes
' into each client's obs field. The worker reads cfs, sels and bgw, so these must be set before it
' starts. The nested classes after it are plain holders of rows, columns and grouped values for
' the dialog's other reports.
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization

Imports MailKit
Imports MailKit.Security
Imports MimeKit
Imports MimeKit.Text

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports itacc = iTextSharp.text
Imports itpdf = iTextSharp.text.pdf

Imports System.Xml
Imports System.Xml.XPath
Imports System.Web.Script.Serialization
Imports OfficeOpenXml

Partial Public Class Dialog13
    Inherits Form

    ''' <summary>
    ''' e.Argument is indexed as ocg(0) the proces with the database, ocg(1) the period and ocg(2)
    ''' the mode text. The first four characters of the period give the year; a seven-character
    ''' period also gives the month from characters 5-6. So "2023" runs months 1 to 12, while
    ''' "2023.05" runs only month 5.
    ''' </summary>
    Private Sub generare_d112_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim ocg As Object = e.Argument
        Dim p As proces = ocg(0)
        Dim fastart As Integer = 1
        Dim fastop As Integer = 12
        Dim fan As String = ocg(1).substring(0, 4)
        If ocg(1).length = 7 Then
            fastart = Convert.ToInt32(ocg(1).substring(5, 2))
            fastop = fastart
        End If
        bgw.ReportProgress(0, {0, "Centralizare documente"})
        Dim gridFs As New GridFSBucket(p.db)
        Dim colFac = p.db.GetCollection(Of proces.oDe)("de")
        For oml As Integer = fastart To fastop
            ' csdat is the first day of the processed month. In "termen în" mode it moves back one
            ' month, so running "2023.05" declares 2023.04. Formatting as "yyyy.MM" makes string
            ' comparison match date order, which the luna_start and luna_stop tests rely on.
            Dim csdat As Date = Date.ParseExact(fan & "." & oml.ToString("D2") & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
            '03.09.2020
            'permit si regularizarile cu anumite exceptii
            If ocg(2) = "termen în" Then csdat = csdat.AddMonths(-1)
            Dim luna As String = csdat.ToString("yyyy.MM")
            ' crow counts every client, selected or not, to drive the progress bar. nadd counts
            ' only the declarations created for this month and is reported at the end of the
            ' month.
            Dim crow As Integer = 0
            Dim nadd As Integer = 0
            Dim rc As Integer = cfs.Count
            For Each kvp As KeyValuePair(Of Long, proces.oCf) In cfs
                crow += 1
                Dim ermesaj As String = ""
                ' Work goes ahead only for selected clients that pass the _id bound and have an
                ' address, a representative, its function and a nonzero CAEN. The Else branch
                ' lists each missing item in the message instead.
                If sels.Contains(kvp.Key) AndAlso kvp.Value._id < 61917364224.0 AndAlso kvp.Value.adresa <> "" AndAlso kvp.Value.rep <> "" AndAlso kvp.Value.repfun <> "" AndAlso kvp.Value.caen > 0 Then
                    ' The percentage is crow / rc * 100, so the 3rd of 12 clients reports 25.
                    bgw.ReportProgress(CInt(crow / rc * 100),
                                           {0, kvp.Value.firma})
                    ' obs maps a declared month "yyyy.MM" to the obligation codes due in it.
                    ' Because it is sorted, months are processed in date order, and the Contains
                    ' checks keep codes from repeating.
                    Dim obs As New SortedDictionary(Of String, List(Of String))
                    Dim respo As String = kvp.Value.rep
                    Dim resla As String = ""
                    ' The first word of the representative's name becomes the surname and the rest
                    ' become the given names. For "Pop I Ana", the one-letter middle word is
                    ' dropped and resla is "Ana". For "Pop Ana Maria", resla is "Ana Maria". A
                    ' single word leaves resla empty.
                    Dim resmajuri As New List(Of String)(respo.Split(" "))
                    If resmajuri.Count = 3 AndAlso resmajuri(1).Length = 1 Then
                        respo = resmajuri(0)
                        Dim resini As String = resmajuri(1)
                        resla = resmajuri(2)
                    ElseIf resmajuri.Count > 1 Then
                        '03.11.2021
                        'ambele prenume
                        respo = resmajuri(0)
                        resmajuri.RemoveAt(0)
                        resla = String.Join(" ", resmajuri)
                    End If
                    ' Only the first number of a comma-separated phone list is used.
                    Dim tel As String = kvp.Value.tel.Split(",")(0)
                    Dim email As String = kvp.Value.emaildecl
                    Dim isc As String = ""
                    ' The address is normalised by p.str_dia and then matched by p.reo_adres. Its
                    ' first group is looked up in ds, and the code at the same index in is1 is
                    ' taken, so "Cluj" at index 12 gives "CJ". Without a match isc stays empty,
                    ' and an empty casaAng is written.
                    Dim mz As Match = p.reo_adres.Match(p.str_dia(kvp.Value.adresa))
                    If mz.Success Then
                        Dim adr As String = mz.Groups(1).Value
                        Dim ds() As String = {"Bucuresti", "Alba", "Arad", "Arges", "Bacau", "Bihor", "Bistrita-Nasaud", "Botosani", "Brasov", "Braila", "Buzau", "Caras-Severin", "Cluj", "Constanta", "Covasna", "Calarasi", "Dimbovita", "Dolj", "Galati", "Giurgiu", "Gorj", "Harghita", "Hunedoara", "Ialomita", "Iasi", "Ilfov", "Maramures", "Mehedinti", "Mures", "Neamt", "Olt", "Prahova", "Satu-Mare", "Salaj", "Sibiu", "Suceava", "Teleorman", "Timis", "Tulcea", "Vaslui", "Vilcea", "Vrancea"}
                        Dim is1() As String = {"_B", "AB", "AR", "AG", "BC", "BH", "BN", "BT", "BV", "BR", "BZ", "CS", "CJ", "CT", "CV", "CL", "DB", "DJ", "GL", "GR", "GJ", "HR", "HD", "IL", "IS", "IF", "MM", "MH", "MS", "NT", "OT", "PH", "SM", "SJ", "SB", "SV", "TR", "TM", "TL", "VS", "VL", "VN"}
                        For io As Integer = 0 To ds.Length - 1
                            If adr = ds(io) Then
                                isc = is1(io)
                                Exit For
                            End If
                        Next
                    End If
                    If kvp.Value.vector.Count > 0 Then
                        For Each ov As proces.oVect In kvp.Value.vector
                            'determinare prima luna a perioadei de raportare, respectiv ultima luna
                            Dim prel As String = ""
                            ' In "termen în" mode at a month divisible by the period, pula is the
                            ' period's first month; otherwise it is csdat. For example, csdat
                            ' 2023.06 with per 3 gives 2023.04. Comparing luna_stop with pula
                            ' keeps an obligation that stopped inside the period.
                            Dim pula As String = If(csdat.Month Mod ov.per = 0 AndAlso ocg(2) = "termen în", csdat.AddMonths(-ov.per + 1), csdat).ToString("yyyy.MM")
                            'ar trebui determinat daca se poate genera formularul electronic
                            If ov.cat = 2 AndAlso Array.IndexOf({"602", "412", "483", "486", "481", "482", "485",
                     "432", "480", "484", "487", "611", "451", "461", "619", "469", "622", "471", "623", "464", "624",
                     "472", "625", "473", "474", "441", "607", "457", "458", "459", "488",
                     "499", "699", "413", "418", "411", "416", "433", "438", "435", "437",
                     "431", "442", "443", "440", "439", "422", "421", "423", "444", "445",
                     "446", "447", "449", "448", "419", "424", "616", "462", "452", "453", "463", "465", "466", "615", "122", "613"}, ov.obe) >= 0 _
                        AndAlso ov.luna_start <= luna AndAlso (ov.luna_stop >= pula Or ov.luna_stop = "") AndAlso p.trez_obl.ContainsKey(ov.obe) Then
                                'creare luna declarata (1) si ajustare daca e an fiscal
                                prel = luna
                                ' luna is added only when it also lies inside the obligation's own
                                ' range. The outer test let through obligations whose luna_stop is
                                ' before luna but not before pula.
                                If ov.luna_start <= prel AndAlso (ov.luna_stop >= prel Or ov.luna_stop = "") Then
                                    If Not obs.ContainsKey(prel) Then obs.Add(prel, New List(Of String))
                                    If Not obs(prel).Contains(ov.obe) Then obs(prel).Add(ov.obe)
                                End If
                                '03.09.2020
                                'permite regularizari pt ultimele 3 luni
                                If ocg(2) = "termen în" AndAlso ov.per = 3 AndAlso csdat.Month Mod ov.per = 0 Then
                                    'precedenta (2)
                                    For ip As Integer = 1 To 2
                                        prel = csdat.AddMonths(-ip).ToString("yyyy.MM")
                                        If ov.luna_start <= prel AndAlso (ov.luna_stop >= prel Or ov.luna_stop = "") Then
                                            If Not obs.ContainsKey(prel) Then obs.Add(prel, New List(Of String))
                                            If Not obs(prel).Contains(ov.obe) Then obs(prel).Add(ov.obe)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        If obs.Count > 0 Then
                            Dim nacum As Integer = 0
                            '06.03.2023 este alta luna
                            For Each kvpa As KeyValuePair(Of String, List(Of String)) In obs
                                ' A D112 already stored for the same cui and month is skipped and
                                ' counted in nacum, so a second run does not create duplicates.
                                Dim existan = colFac.Find(Builders(Of proces.oDe).Filter.And(
                                    Builders(Of proces.oDe).Filter.Eq(Of Long)("cui", kvp.Value._id),
                                    Builders(Of proces.oDe).Filter.Eq(Of String)("luna", kvpa.Key),
                                    Builders(Of proces.oDe).Filter.Eq(Of String)("tip", "D112")))
                                If existan.CountDocuments() = 0 Then
                                    ' Sorting the codes makes the angajatorA elements come out in
                                    ' ascending code order.
                                    kvpa.Value.Sort()
                                    ' The new record starts in state 1, waiting for signature,
                                    ' with time_stop one day ahead and the current user in usn.
                                    ' One zero payment per code is added to plati below.
                                    Dim dec As New proces.oDe With {
                                        ._id = ObjectId.GenerateNewId,
                                        .tip = "D112",
                                        .cui = kvp.Value._id,
                                        .firma = kvp.Value.firma,
                                        .luna = kvpa.Key,
                                        .soft = "J",
                                        .stare_tip = 1,
                                        .stare_text = "Așteaptă semnarea",
                                        .time_stop = Date.Now.AddDays(1),
                                        .usn = p.myUsername}
                                    ' The schema version is chosen by string comparison on the
                                    ' declared month: v2 before "2019.01", then v3, v4 and v5 from
                                    ' each threshold, and v6 from "2020.01". For example,
                                    ' "2019.05" gives 4. The version goes into both the namespace
                                    ' and schemaLocation.
                                    Dim versiune_declaratie As Integer = 2
                                    If kvpa.Key >= "2019.01" Then versiune_declaratie = 3
                                    If kvpa.Key >= "2019.04" Then versiune_declaratie = 4
                                    If kvpa.Key >= "2019.07" Then versiune_declaratie = 5
                                    If kvpa.Key >= "2020.01" Then versiune_declaratie = 6
                                    ' The XML is built in memory as UTF-8 and indented. The stream
                                    ' is rewound before upload, otherwise the upload would read
                                    ' from its end.
                                    Dim objstream As New MemoryStream
                                    Dim xtr As New XmlTextWriter(objstream, Encoding.UTF8)
                                    xtr.Formatting = Formatting.Indented
                                    xtr.WriteStartDocument()
                                    xtr.WriteStartElement("declaratieUnica", "")
                                    xtr.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                                    xtr.WriteAttributeString("xmlns", "mfp:anaf:dgti:declaratie_unica:declaratie:v" & versiune_declaratie)
                                    ' luna_r and an_r are cut from the "yyyy.MM" key, so "2023.04"
                                    ' gives "04" and "2023".
                                    xtr.WriteAttributeString("luna_r", kvpa.Key.Substring(5, 2))
                                    xtr.WriteAttributeString("an_r", kvpa.Key.Substring(0, 4))
                                    xtr.WriteAttributeString("d_rec", "0")
                                    xtr.WriteAttributeString("nume_declar", respo)
                                    xtr.WriteAttributeString("prenume_declar", resla)
                                    xtr.WriteAttributeString("functie_declar", kvp.Value.repfun)
                                    xtr.WriteAttributeString("xsi:schemaLocation", "mfp:anaf:dgti:declaratie_unica:declaratie:v" & versiune_declaratie & " DecUnica.xsd")
                                    ' The cif comes from the client _id, and the same address
                                    ' serves as both social and fiscal address. Phone and mail
                                    ' attributes are left out when empty.
                                    xtr.WriteStartElement("angajator", "")
                                    xtr.WriteAttributeString("cif", kvp.Value._id)
                                    xtr.WriteAttributeString("rgCom", kvp.Value.regcom)
                                    xtr.WriteAttributeString("caen", kvp.Value.caen)
                                    xtr.WriteAttributeString("den", kvp.Value.firma)
                                    xtr.WriteAttributeString("adrSoc", kvp.Value.adresa)
                                    If tel <> "" Then xtr.WriteAttributeString("telSoc", tel)
                                    If email <> "" Then xtr.WriteAttributeString("mailSoc", email)
                                    xtr.WriteAttributeString("adrFisc", kvp.Value.adresa)
                                    If tel <> "" Then xtr.WriteAttributeString("telFisc", tel)
                                    If email <> "" Then xtr.WriteAttributeString("mailFisc", email)
                                    xtr.WriteAttributeString("casaAng", isc)
                                    xtr.WriteAttributeString("datCAM", "1")
                                    xtr.WriteAttributeString("bifa_CAM", "0")
                                    xtr.WriteAttributeString("totalPlata_A", "0")
                                    ' There is one angajatorA per code, with every amount "0". The
                                    ' budget code comes from p.trez_obl, whose key the filter
                                    ' already required.
                                    For Each isa As String In kvpa.Value
                                        dec.plati.Add(New proces.oPlata With {.cui = kvp.Value._id, .buget = p.trez_obl(isa).cod, .oblig = isa, .val = 0})
                                        xtr.WriteStartElement("angajatorA", "")
                                        xtr.WriteAttributeString("A_codOblig", isa)
                                        xtr.WriteAttributeString("A_codBugetar", p.trez_obl(isa).cod)
                                        xtr.WriteAttributeString("A_datorat", "0")
                                        xtr.WriteAttributeString("A_deductibil", "0")
                                        xtr.WriteAttributeString("A_scutit", "0")
                                        xtr.WriteAttributeString("A_plata", "0")
                                        xtr.WriteEndElement()
                                    Next
                                    ' angajatorB carries zero totals and C1-C3 are empty, so the
                                    ' declaration holds no employee data.
                                    xtr.WriteStartElement("angajatorB", "")
                                    xtr.WriteAttributeString("B_cnp", "0")
                                    xtr.WriteAttributeString("B_sanatate", "0")
                                    xtr.WriteAttributeString("B_pensie", "0")
                                    xtr.WriteAttributeString("B_brutSalarii", "0")
                                    xtr.WriteAttributeString("B_sal", "0")
                                    xtr.WriteEndElement()
                                    xtr.WriteElementString("angajatorC1", "")
                                    xtr.WriteElementString("angajatorC2", "")
                                    xtr.WriteElementString("angajatorC3", "")
                                    xtr.WriteEndElement()
                                    xtr.WriteEndDocument()
                                    xtr.Flush()
                                    objstream.Position = 0
                                    ' The file is stored as "<_id>_decl.xml". Its GridFS id is put
                                    ' in file_XML before InsertOne, so the saved record points to
                                    ' the upload.
                                    dec.file_XML = gridFs.UploadFromStream(dec._id.ToString & "_decl.xml", objstream)
                                    colFac.InsertOne(dec)
                                    objstream.Close()
                                    nadd += 1
                                Else
                                    nacum += 1
                                End If
                            Next
                            ' When nacum equals the number of months, every due month already had
                            ' a D112.
                            If obs.Count = nacum Then ermesaj &= "Toate obligațiile au fost declarate" & Environment.NewLine
                        Else
                            ermesaj &= "Nu există obligații de declarat" & Environment.NewLine
                        End If
                    Else
                        ermesaj &= "Vectorul nu este definit" & Environment.NewLine
                    End If
                Else
                    ' Every unselected client passes through here as well. If none of its fields
                    ' is missing, its message ends up empty.
                    If kvp.Value._id > 61917364224.0 Then
                        ermesaj &= "Nu este o persoană juridică" & Environment.NewLine
                    End If
                    If kvp.Value.adresa = "" Then
                        ermesaj &= "Adresa nu este definită" & Environment.NewLine
                    End If
                    If kvp.Value.rep = "" Then
                        ermesaj &= "Reprezentantul nu este definit" & Environment.NewLine
                    End If
                    If kvp.Value.repfun = "" Then
                        ermesaj &= "Funcția reprezentantului nu este definită" & Environment.NewLine
                    End If
                    If kvp.Value.caen = 0 Then
                        ermesaj &= "CAEN nu este definit" & Environment.NewLine
                    End If
                End If
                ' obs is overwritten for every processed month, so after a whole-year run it holds
                ' only the last month's message.
                kvp.Value.obs = ermesaj
            Next
            ' The count reported is for the current month only, because nadd restarts at zero each
            ' month.
            bgw.ReportProgress(100, {0, nadd & " declarații generate"})
        Next
    End Sub

    ''' <summary>
    ''' Describes one output column by its heading, field name and width.
    ''' </summary>
    Private Class oCol
        Public head As String = ""
        Public name As String = ""
        Public width As Integer = 0
    End Class
    ''' <summary>
    ''' Groups oRvt entries per client: one per key in obes and lists per key in decs.
    ''' </summary>
    Private Class oRve
        Public nume As String = ""
        Public cui As String = ""
        Public res = ""
        Public obes As New SortedDictionary(Of String, oRvt)
        Public decs As New SortedDictionary(Of String, List(Of oRvt))
    End Class
    Public Class oRvt
        Public cat As Integer = 0
        Public dt As String = ""
        Public nue As String = ""
        Public per As Integer = 0
        Public luan As String = ""
        Public val As Decimal = 0
        Public recip_id As Long = 0
        Public recip_data As Date = Nothing
        ''' <summary>
        ''' stare_tip starts at 20 unless it is set.
        ''' </summary>
        Public stare_tip As Integer = 20
        Public plx As String = ""
        Public nec As Boolean = False
        Public out As Boolean = False
    End Class
    Private Class oRsu
        Public nume As String = ""
        Public cui As String = ""
        Public res = ""
        Public obes As New SortedDictionary(Of String, oRst)
    End Class
    ''' <summary>
    ''' Holds a total in sum next to its per-month oRsl entries, each with a value and a recip_id.
    ''' </summary>
    Public Class oRst
        Public nue As String = ""
        Public sum As Decimal = 0
        Public luns As New Dictionary(Of String, oRsl)
    End Class
    Public Class oRsl
        Public recip_id As Long = 0
        Public val As Decimal = 0
    End Class
    Private Class oRdf
        Public nume As String = ""
        Public cui As String = ""
        Public res = ""
        Public obes As New SortedDictionary(Of String, oRdst)
    End Class
    Public Class oRdst
        Public nue As String = ""
        Public luns As New Dictionary(Of String, oRdsl)
    End Class
    ''' <summary>
    ''' Pairs an initial and a final date, recip id and value for one month.
    ''' </summary>
    Public Class oRdsl
        Public data_init As Date = Nothing
        Public data_final As Date = Nothing
        Public recip_init As Long = 0
        Public recip_final As Long = 0
        Public val_init As Decimal = 0
        Public val_final As Decimal = 0
    End Class
    Private Class oRbil
        Public cui As String = ""
        Public firma As String = ""
        Public res = ""
        ''' <summary>
        ''' startan defaults to 2011, and ans maps a year to a Long.
        ''' </summary>
        Public startan = 2011
        Public ans As New SortedDictionary(Of Integer, Long)
    End Class
    Private Class oRdr
        Public nume As String = ""
        Public cui As String = ""
        Public res As String = ""
        ''' <summary>
        ''' tips maps a text key to an Integer array.
        ''' </summary>
        Public tips As New SortedDictionary(Of String, Integer())
    End Class
    Private Class oRac
        Public nume As String = ""
        Public cui As Long = 0
        Public res = ""
        Public contracte As New SortedDictionary(Of String, oRContract)
        Public activitati As Integer = 0
    End Class
    Private Class oRContract
        Public activitati As New SortedDictionary(Of String, oRActivitate)
    End Class
    ''' <summary>
    ''' Counts items by state and keeps amounts to invoice and already invoiced.
    ''' </summary>
    Private Class oRActivitate
        Public inlucru As Integer = 0
        Public respins As Integer = 0
        Public finalizat As Integer = 0
        Public defacturat As Decimal = 0
        Public facturat As Decimal = 0
    End Class
    Public Class oFir
        Public nume As String = ""
        Public cui As String = ""
        Public res As String = ""
        Public v As New List(Of oFiv)
    End Class
    Public Class oFiv
        Public obe As String = "" 'obiectul juridic al evantului
        Public vechi As String = "Nu"  'valoare veche
        Public nou As String = "Nu"  'valoare noua
    End Class

    Private Class oRvz
        Public nume As String = ""
        Public cui As String = ""
        Public amefs As New SortedDictionary(Of String, oAmefs)
    End Class
    ''' <summary>
    ''' Holds per-device totals, coteZ by key, pl by Integer key and oZia entries by Integer key.
    ''' </summary>
    Private Class oAmefs
        Public nume = ""
        Public stare = ""
        Public nou = False
        Public bonuri As Integer = 0
        Public zt As Integer = 0
        Public total As Decimal = 0
        Public coteZ As New SortedDictionary(Of String, proces.oRzc)
        Public pl As New SortedDictionary(Of Integer, Decimal)
        Public zias As New SortedDictionary(Of Integer, oZia)
    End Class
    Private Class oZia
        Public zets As Integer = 0
        Public trs As Boolean = True
    End Class
    Partial Private Class oRdat
        Public firma As String = ""
        Public cui As String = ""
        Public data As Date = Nothing
        Public err As String = ""
        Public sfluna As Boolean
        Public ultzi As Date
        Public myAn As Integer
        Public myLuna As Integer
        Public neinst As Boolean
        Public format As String
        Public v As New SortedDictionary(Of String, decimal())
        ''' <summary>
        ''' The constructor seeds v with a "TOTAL" row. New Decimal(7) {} creates eight slots,
        ''' indices 0 to 7, all zero.
        ''' </summary>
        Public Sub New()
            v.Add("TOTAL", New Decimal(7) {})
        End Sub
    End Class
End Class
