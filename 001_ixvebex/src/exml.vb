Imports IO = System.IO
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports itx = iTextSharp.text
Imports itp = iTextSharp.text.pdf

''' <summary>
''' Reads an e-Factura (UBL 2.1 Invoice/CreditNote, or CII) or an e-Transport XML and renders it
''' as a readable PDF; also holds the e-Transport / e-Factura code lists used by Dialog27.
''' The XML comes either from GridFS (by file id) or from a loaded XmlDocument. buildFacturaPDF and
''' buildTransportPDF leave the PDF in ms, rewound to 0, and also write it to the given path when
''' the path is not empty. myFa / myTr are optional; when set they add the SPV data (upload index,
''' date, UIT, state) to the PDF.
''' </summary>
Public Class exml
    ''' <summary>
    ''' Optional upload record for an invoice. When set, faFooter adds the upload index, the upload
    ''' date and the state as a note at the end of the invoice PDF; when Nothing, that note is left
    ''' out.
    ''' </summary>
    Public myFa As proces.oFa = Nothing
    ''' <summary>
    ''' Optional upload record for an e-Transport declaration. When set, renderTransport prints its
    ''' UIT large under the title, followed by a block with the upload index, the upload date, the
    ''' state and the declarant.
    ''' </summary>
    Public myTr As proces.oTr = Nothing
    ''' <summary>The PDF built by the last build call, positioned at 0. The caller closes it.</summary>
    Public ms As IO.MemoryStream = Nothing

    ' ---- code lists (parallel arrays: code at index i has the text at the same index) ----

    ''' <summary>e-Transport codTipOperatiune.</summary>
    Public trt_d, trt_ro As String()
    ''' <summary>e-Transport documenteTransport/tipDocument. Index 3 is 9999 (Altele).</summary>
    Public trd_d, trd_ro As String()
    ''' <summary>Country codes (ISO 3166-1 alpha-2, plus EL and XI as used for EU VAT).</summary>
    Public tar_d, tar_ro As String()
    ''' <summary>e-Transport border crossing points (codPtf); entry 0 is the empty choice.</summary>
    Public ptf_d, ptf_ro As String()
    ''' <summary>e-Transport customs offices (codBirouVamal); entry 0 is the empty choice.</summary>
    Public bva_d, bva_ro As String()
    ''' <summary>Counties: jud_t e-Transport codJudet, jud_d ISO 3166-2:RO suffix (as in RO-CJ),
    ''' jud_ro name with diacritics, jud_en name without diacritics.</summary>
    Public jud_t, jud_d, jud_ro, jud_en As String()
    ''' <summary>e-Transport codScopOperatiune.</summary>
    Public cso_d, cso_ro As String()
    ''' <summary>Units of measure (UN/ECE Rec. 20 / Rec. 21), H87 first.</summary>
    Public umt_d, umt_ro As String()
    ''' <summary>Invoice type codes (UNTDID 1001) accepted by RO_CIUS.</summary>
    Public itc_d, itc_ro As String()

    ''' <summary>
    ''' The XML being rendered. Its DocumentElement is Nothing when loading failed or when the
    ''' second constructor got Nothing, and renderTo then shows a note instead of calling the
    ''' renderer.
    ''' </summary>
    Private xd As XmlDocument
    ''' <summary>
    ''' Message of the exception thrown while the first constructor loaded the XML. renderTo appends
    ''' it to the missing-document note, so the PDF says why nothing could be shown.
    ''' </summary>
    Private loadError As String = ""
    ''' <summary>
    ''' Set by renderUBL or renderCII before they read anything, since each binds its own prefixes.
    ''' Every x and nodes call on invoice content depends on it. renderGeneric and the transport
    ''' renderers never call x or nodes, so they work with it unset.
    ''' </summary>
    Private nsm As XmlNamespaceManager
    ''' <summary>
    ''' The iTextSharp document currently open. renderTo replaces it on every build, and all p*
    ''' helpers add to this one, so they may only be called from inside a render callback.
    ''' </summary>
    Private doc As itx.Document
    ''' <summary>
    ''' Title, bold, normal and small-grey fonts, fetched again by initFonts on every render. The
    ''' helpers need them set before they add anything.
    ''' </summary>
    Private fT, fB, fN, fS As itx.Font
    ''' <summary>
    ''' Shared across instances, so the fonts directory is registered once per process no matter how
    ''' many exml objects build PDFs.
    ''' </summary>
    Private Shared fontsRegistered As Boolean = False
    ''' <summary>
    ''' Romanian culture used to format numbers and to upper-case titles. With it, 1234.5 is printed
    ''' as 1.234,50 and diacritics upper-case correctly.
    ''' </summary>
    Private Shared ReadOnly roc As New System.Globalization.CultureInfo("ro-RO")
    ''' <summary>
    ''' Invariant culture used to parse XML numbers and dates, because the XML always writes "." as
    ''' the decimal separator and ISO-style dates.
    ''' </summary>
    Private Shared ReadOnly inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' Loads the XML from a GridFS file given by id. A failed download or parse does not throw: the
    ''' message is kept in loadError and the build calls still produce a PDF that says the document
    ''' could not be read.
    ''' </summary>
    Public Sub New(ByVal id As ObjectId, ByVal db As IMongoDatabase)
        ' The code lists are filled first so they exist even when loading fails. Dialog27 reads
        ' them through the public arrays.
        initLists()
        ' With no resolver, loading does not fetch external DTDs or entities named by the
        ' document.
        xd = New XmlDocument With {.XmlResolver = Nothing}
        Try
            ' Downloads into memory and rewinds to 0 before parsing, because XmlDocument.Load
            ' reads from the current position.
            Using s As New IO.MemoryStream
                Dim bucket As New GridFSBucket(db)
                bucket.DownloadToStream(id, s)
                s.Position = 0
                xd.Load(s)
            End Using
        Catch ex As Exception
            loadError = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Wraps an XmlDocument that is already loaded. A Nothing argument becomes an empty document,
    ''' which renderTo reports as missing.
    ''' </summary>
    Public Sub New(ByVal x As XmlDocument, ByVal db As IMongoDatabase)
        initLists()
        xd = If(x, New XmlDocument)
    End Sub

#Region "code lists"
    ''' <summary>Splits "code|text;code|text..." into two parallel arrays.</summary>
    Private Shared Sub split(ByVal s As String, ByRef d As String(), ByRef ro As String())
        ' Each ";"-separated entry becomes one index in both arrays. The entries "|" at the start
        ' of the border point and customs office lists give code "" and text "" at index 0.
        Dim parts = s.Split(";"c)
        d = New String(parts.Length - 1) {}
        ro = New String(parts.Length - 1) {}
        For i = 0 To parts.Length - 1
            Dim kv = parts(i).Split("|"c)
            d(i) = kv(0).Trim
            ' An entry without "|" gets an empty text rather than an index error.
            ro(i) = If(kv.Length > 1, kv(1).Trim, "")
        Next
    End Sub

    ''' <summary>
    ''' Fills every parallel code list. The lookups search them with Array.IndexOf, so only the tar
    ''' arrays, shown to users sorted, depend on order.
    ''' </summary>
    Private Sub initLists()
        split("10|AIC - Achiziție intracomunitară;" &
              "12|LHI - Operațiuni în sistem lohn (UE) - intrare;" &
              "14|SCI - Stocuri la dispoziția clientului (call-off stock) - intrare;" &
              "20|LIC - Livrare intracomunitară;" &
              "22|LHE - Operațiuni în sistem lohn (UE) - ieșire;" &
              "24|SCE - Stocuri la dispoziția clientului (call-off stock) - ieșire;" &
              "30|TTN - Transport pe teritoriul național;" &
              "40|IMP - Import;" &
              "50|EXP - Export;" &
              "60|DIN - Tranzacție intracomunitară - intrare pentru depozitare/formare nou transport;" &
              "70|DIE - Tranzacție intracomunitară - ieșire după depozitare/formare nou transport", trt_d, trt_ro)

        ' tipDocument list. Index 3 is 9999, as the field comment states, because the entries stay
        ' in this order.
        split("10|CMR;20|Factură;30|Aviz de însoțire a mărfii;9999|Altele", trd_d, trd_ro)

        split("101|Comercializare;201|Producție;301|Gratuități;401|Echipament comercial;501|Mijloace fixe;" &
              "601|Consum propriu;703|Operațiuni de livrare cu instalare;704|Transfer între gestiuni;" &
              "705|Bunuri puse la dispoziția clientului;801|Leasing financiar/operațional;802|Bunuri în garanție;" &
              "901|Operațiuni scutite;1001|Investiție în curs;1101|Donații, ajutoare;9901|Altele;" &
              "9999|Același cu operațiunea", cso_d, cso_ro)

        split("380|Factură;381|Notă de creditare;384|Factură corectată;389|Autofactură;" &
              "751|Factură - informații în scopuri contabile", itc_d, itc_ro)

        split("H87|Bucată;C62|Unitate;KGM|Kilogram;GRM|Gram;DJ|Decagram;HGM|Hectogram;DTN|Chintal (100 kg);" &
              "TNE|Tonă;MGM|Miligram;LTR|Litru;MLT|Mililitru;HLT|Hectolitru;MTQ|Metru cub;MTK|Metru pătrat;" &
              "MTR|Metru;CMT|Centimetru;MMT|Milimetru;KMT|Kilometru;SET|Set;PR|Pereche;NMP|Număr de pachete;" &
              "XPK|Pachet;XBX|Cutie;XCT|Carton;XBG|Sac;XRO|Rolă;XPX|Palet;KWH|Kilowatt-oră;MWH|Megawatt-oră;" &
              "HUR|Oră;MIN|Minut;DAY|Zi;WEE|Săptămână;MON|Lună;ANN|An;E48|Unitate de serviciu;ACT|Activitate;" &
              "LS|Sumă forfetară", umt_d, umt_ro)

        ' e-Transport county codes: 1-39 in alphabetical order, 40 Bucharest, 51 Călărași, 52 Giurgiu.
        Dim j() As String = {
            "1|AB|Alba|Alba", "2|AR|Arad|Arad", "3|AG|Argeș|Arges", "4|BC|Bacău|Bacau", "5|BH|Bihor|Bihor",
            "6|BN|Bistrița-Năsăud|Bistrita-Nasaud", "7|BT|Botoșani|Botosani", "8|BV|Brașov|Brasov",
            "9|BR|Brăila|Braila", "10|BZ|Buzău|Buzau", "11|CS|Caraș-Severin|Caras-Severin", "12|CJ|Cluj|Cluj",
            "13|CT|Constanța|Constanta", "14|CV|Covasna|Covasna", "15|DB|Dâmbovița|Dambovita", "16|DJ|Dolj|Dolj",
            "17|GL|Galați|Galati", "18|GJ|Gorj|Gorj", "19|HR|Harghita|Harghita", "20|HD|Hunedoara|Hunedoara",
            "21|IL|Ialomița|Ialomita", "22|IS|Iași|Iasi", "23|IF|Ilfov|Ilfov", "24|MM|Maramureș|Maramures",
            "25|MH|Mehedinți|Mehedinti", "26|MS|Mureș|Mures", "27|NT|Neamț|Neamt", "28|OT|Olt|Olt",
            "29|PH|Prahova|Prahova", "30|SM|Satu Mare|Satu Mare", "31|SJ|Sălaj|Salaj", "32|SB|Sibiu|Sibiu",
            "33|SV|Suceava|Suceava", "34|TR|Teleorman|Teleorman", "35|TM|Timiș|Timis", "36|TL|Tulcea|Tulcea",
            "37|VS|Vaslui|Vaslui", "38|VL|Vâlcea|Valcea", "39|VN|Vrancea|Vrancea", "40|B|București|Bucuresti",
            "51|CL|Călărași|Calarasi", "52|GR|Giurgiu|Giurgiu"}
        ' Unlike the other lists, each county entry has four "|" fields and fills four parallel
        ' arrays. Every entry must have all four, or p(3) fails.
        jud_t = New String(j.Length - 1) {} : jud_d = New String(j.Length - 1) {}
        jud_ro = New String(j.Length - 1) {} : jud_en = New String(j.Length - 1) {}
        For i = 0 To j.Length - 1
            ' p(0) is the numeric code matched by trValue for codJudet. p(1) is the suffix matched
            ' by county for RO-xx subdivision codes.
            Dim p = j(i).Split("|"c)
            jud_t(i) = p(0) : jud_d(i) = p(1) : jud_ro(i) = p(2) : jud_en(i) = p(3)
        Next

        ' Leading "|;" adds the empty choice at index 0. lk returns "" for an empty code, so that
        ' entry is never matched during rendering.
        split("|;1|Petea (HU);2|Borș (HU);3|Vărșand (HU);4|Nădlac (HU);5|Calafat (BG);6|Bechet (BG);" &
              "7|Turnu Măgurele (BG);8|Zimnicea (BG);9|Giurgiu (BG);10|Ostrov (BG);11|Negru Vodă (BG);" &
              "12|Vama Veche (BG);13|Călărași (BG);14|Corabia (BG);15|Oltenița (BG);16|Carei (HU);17|Cenad (HU);" &
              "18|Episcopia Bihor (HU);19|Salonta (HU);20|Săcuieni (HU);21|Turnu (HU);22|Urziceni (HU);" &
              "23|Valea lui Mihai (HU);24|Vladimirescu (HU);25|Porțile de Fier 1 (RS);26|Naidăș (RS);" &
              "27|Stamora Moravița (RS);28|Jimbolia (RS);29|Halmeu (UA);30|Stânca Costești (MD);31|Sculeni (MD);" &
              "32|Albița (MD);33|Oancea (MD);34|Galați Giurgiulești (MD);35|Constanța Sud Agigea;36|Siret (UA);" &
              "37|Nădlac 2 - A1 (HU);38|Borș 2 - A3 (HU)", ptf_d, ptf_ro)

        ' Same layout as the border list, with the empty choice first.
        split("|;12801|BVI Alba Iulia;22801|BVI Arad;22901|BVF Arad Aeroport;22902|BVF Zona Liberă Curtici;" &
              "32801|BVI Pitești;42801|BVI Bacău;42901|BVF Bacău Aeroport;52801|BVI Oradea;52901|BVF Oradea Aeroport;" &
              "62801|BVI Bistrița-Năsăud;72801|BVI Botoșani;72901|BVF Stânca Costești;82801|BVI Brașov;" &
              "92901|BVF Zona Liberă Brăila;102801|BVI Buzău;112801|BVI Reșița;122801|BVI Cluj-Napoca;" &
              "122901|BVF Cluj-Napoca Aeroport;132801|BVI Constanța Sud Agigea;132901|BVF Constanța Port;" &
              "132902|BVF Mihail Kogălniceanu;132903|BVF Mangalia;142801|BVI Sfântu Gheorghe;152801|BVI Târgoviște;" &
              "162801|BVI Craiova;162901|BVF Craiova Aeroport;162902|BVF Bechet;162903|BVF Calafat;" &
              "172901|BVF Zona Liberă Galați;172902|BVF Giurgiulești;172903|BVF Oancea;172904|BVF Galați;" &
              "182801|BVI Târgu Jiu;192801|BVI Miercurea Ciuc;202801|BVI Deva;212801|BVI Slobozia;" &
              "222901|BVF Iași Aeroport;222902|BVF Sculeni;222903|BVF Iași;232801|BVI Antrepozite/Ilfov;" &
              "232901|BVF Otopeni Călători;242801|BVI Baia Mare;242901|BVF Baia Mare Aeroport;" &
              "242902|BVF Sighetu Marmației;252901|BVF Orșova;252902|BVF Porțile de Fier I;" &
              "252903|BVF Porțile de Fier II;252904|BVF Drobeta-Turnu Severin;262801|BVI Târgu Mureș;" &
              "262901|BVF Târgu Mureș Aeroport;272801|BVI Piatra Neamț;282801|BVI Corabia;282802|BVI Olt;" &
              "292801|BVI Ploiești;302801|BVI Satu Mare;302901|BVF Halmeu;302902|BVF Satu Mare Aeroport;" &
              "312801|BVI Zalău;322801|BVI Sibiu;322901|BVF Sibiu Aeroport;332801|BVI Suceava;332901|BVF Dornești;" &
              "332902|BVF Siret;332903|BVF Suceava Aeroport;332904|BVF Vicovu de Sus;342801|BVI Alexandria;" &
              "342901|BVF Turnu Măgurele;342902|BVF Zimnicea;352802|BVI Timișoara Bază;352901|BVF Jimbolia;" &
              "352902|BVF Moravița;352903|BVF Timișoara Aeroport;362901|BVF Tulcea;362902|BVF Isaccea;" &
              "372801|BVI Vaslui;372901|BVF Fălciu;372902|BVF Albița;382801|BVI Râmnicu Vâlcea;392801|BVI Focșani;" &
              "402801|BVB București Poștă;402802|BVB Târguri și Expoziții;402901|BVF Băneasa;512801|BVI Călărași;" &
              "522801|BVI Giurgiu;522901|BVF Zona Liberă Giurgiu", bva_d, bva_ro)

        ' After this list is split, tar_ro and tar_d are sorted together by name. The pairing by
        ' index holds, but the position of a code changes.
        split("AD|Andorra;AE|Emiratele Arabe Unite;AF|Afganistan;AG|Antigua și Barbuda;AI|Anguilla;AL|Albania;" &
              "AM|Armenia;AO|Angola;AQ|Antarctica;AR|Argentina;AS|Samoa Americană;AT|Austria;AU|Australia;AW|Aruba;" &
              "AX|Insulele Åland;AZ|Azerbaidjan;BA|Bosnia și Herțegovina;BB|Barbados;BD|Bangladesh;BE|Belgia;" &
              "BF|Burkina Faso;BG|Bulgaria;BH|Bahrain;BI|Burundi;BJ|Benin;BL|Saint-Barthélemy;BM|Bermuda;BN|Brunei;" &
              "BO|Bolivia;BQ|Bonaire, Sint Eustatius și Saba;BR|Brazilia;BS|Bahamas;BT|Bhutan;BV|Insula Bouvet;" &
              "BW|Botswana;BY|Belarus;BZ|Belize;CA|Canada;CC|Insulele Cocos (Keeling);CD|Republica Democrată Congo;" &
              "CF|Republica Centrafricană;CG|Congo;CH|Elveția;CI|Côte d'Ivoire;CK|Insulele Cook;CL|Chile;CM|Camerun;" &
              "CN|China;CO|Columbia;CR|Costa Rica;CU|Cuba;CV|Capul Verde;CW|Curaçao;CX|Insula Christmas;CY|Cipru;" &
              "CZ|Cehia;DE|Germania;DJ|Djibouti;DK|Danemarca;DM|Dominica;DO|Republica Dominicană;DZ|Algeria;" &
              "EC|Ecuador;EE|Estonia;EG|Egipt;EH|Sahara Occidentală;EL|Grecia;ER|Eritreea;ES|Spania;ET|Etiopia;" &
              "FI|Finlanda;FJ|Fiji;FK|Insulele Falkland;FM|Micronezia;FO|Insulele Feroe;FR|Franța;GA|Gabon;" &
              "GB|Regatul Unit;GD|Grenada;GE|Georgia;GF|Guyana Franceză;GG|Guernsey;GH|Ghana;GI|Gibraltar;" &
              "GL|Groenlanda;GM|Gambia;GN|Guineea;GP|Guadelupa;GQ|Guineea Ecuatorială;GR|Grecia (GR);" &
              "GS|Georgia de Sud și Insulele Sandwich de Sud;GT|Guatemala;GU|Guam;GW|Guineea-Bissau;GY|Guyana;" &
              "HK|Hong Kong;HM|Insula Heard și Insulele McDonald;HN|Honduras;HR|Croația;HT|Haiti;HU|Ungaria;" &
              "ID|Indonezia;IE|Irlanda;IL|Israel;IM|Insula Man;IN|India;IO|Teritoriul Britanic din Oceanul Indian;" &
              "IQ|Irak;IR|Iran;IS|Islanda;IT|Italia;JE|Jersey;JM|Jamaica;JO|Iordania;JP|Japonia;KE|Kenya;" &
              "KG|Kârgâzstan;KH|Cambodgia;KI|Kiribati;KM|Comore;KN|Saint Kitts și Nevis;KP|Coreea de Nord;" &
              "KR|Coreea de Sud;KW|Kuweit;KY|Insulele Cayman;KZ|Kazahstan;LA|Laos;LB|Liban;LC|Saint Lucia;" &
              "LI|Liechtenstein;LK|Sri Lanka;LR|Liberia;LS|Lesotho;LT|Lituania;LU|Luxemburg;LV|Letonia;LY|Libia;" &
              "MA|Maroc;MC|Monaco;MD|Republica Moldova;ME|Muntenegru;MF|Saint-Martin;MG|Madagascar;" &
              "MH|Insulele Marshall;MK|Macedonia de Nord;ML|Mali;MM|Myanmar;MN|Mongolia;MO|Macao;" &
              "MP|Insulele Mariane de Nord;MQ|Martinica;MR|Mauritania;MS|Montserrat;MT|Malta;MU|Mauritius;" &
              "MV|Maldive;MW|Malawi;MX|Mexic;MY|Malaysia;MZ|Mozambic;NA|Namibia;NC|Noua Caledonie;NE|Niger;" &
              "NF|Insula Norfolk;NG|Nigeria;NI|Nicaragua;NL|Țările de Jos;NO|Norvegia;NP|Nepal;NR|Nauru;NU|Niue;" &
              "NZ|Noua Zeelandă;OM|Oman;PA|Panama;PE|Peru;PF|Polinezia Franceză;PG|Papua-Noua Guinee;PH|Filipine;" &
              "PK|Pakistan;PL|Polonia;PM|Saint-Pierre și Miquelon;PN|Insulele Pitcairn;PR|Puerto Rico;PS|Palestina;" &
              "PT|Portugalia;PW|Palau;PY|Paraguay;QA|Qatar;RE|Réunion;RO|România;RS|Serbia;RU|Rusia;RW|Rwanda;" &
              "SA|Arabia Saudită;SB|Insulele Solomon;SC|Seychelles;SD|Sudan;SE|Suedia;SG|Singapore;SH|Sfânta Elena;" &
              "SI|Slovenia;SJ|Svalbard și Jan Mayen;SK|Slovacia;SL|Sierra Leone;SM|San Marino;SN|Senegal;" &
              "SO|Somalia;SR|Suriname;SS|Sudanul de Sud;ST|Sao Tome și Principe;SV|El Salvador;SX|Sint Maarten;" &
              "SY|Siria;SZ|Eswatini;TC|Insulele Turks și Caicos;TD|Ciad;" &
              "TF|Teritoriile Australe și Antarctice Franceze;TG|Togo;TH|Thailanda;TJ|Tadjikistan;TK|Tokelau;" &
              "TL|Timorul de Est;TM|Turkmenistan;TN|Tunisia;TO|Tonga;TR|Turcia;TT|Trinidad și Tobago;TV|Tuvalu;" &
              "TW|Taiwan;TZ|Tanzania;UA|Ucraina;UG|Uganda;UM|Insulele Minore Îndepărtate ale Statelor Unite;" &
              "US|Statele Unite ale Americii;UY|Uruguay;UZ|Uzbekistan;VA|Vatican;VC|Saint Vincent și Grenadinele;" &
              "VE|Venezuela;VG|Insulele Virgine Britanice;VI|Insulele Virgine Americane;VN|Vietnam;VU|Vanuatu;" &
              "WF|Wallis și Futuna;WS|Samoa;XI|Irlanda de Nord;YE|Yemen;YT|Mayotte;ZA|Africa de Sud;ZM|Zambia;" &
              "ZW|Zimbabwe", tar_d, tar_ro)
        ' Shown sorted by the Romanian name.
        Array.Sort(tar_ro, tar_d, StringComparer.Create(roc, True))
    End Sub

    ''' <summary>
    ''' UNCL 5305 VAT category codes. lk shows them as "S - Cotă standard" in the VAT breakdown. An
    ''' unknown code is shown bare.
    ''' </summary>
    Private Shared ReadOnly taxCat As New Dictionary(Of String, String) From {
        {"S", "Cotă standard"}, {"Z", "Cotă zero"}, {"E", "Scutit"}, {"AE", "Taxare inversă"},
        {"K", "Livrare intracomunitară scutită"}, {"G", "Export scutit"}, {"O", "În afara sferei TVA"},
        {"L", "Canare (IGIC)"}, {"M", "Ceuta și Melilla (IPSI)"}}
    ''' <summary>
    ''' Payment means codes (UNCL 4461) used for the "Mod de plată" rows of both UBL and CII. Keys
    ''' match exactly, so "ZZZ" must stay upper case.
    ''' </summary>
    Private Shared ReadOnly payMeans As New Dictionary(Of String, String) From {
        {"1", "Nespecificat"}, {"10", "Numerar"}, {"20", "Cec"}, {"30", "Transfer credit"}, {"31", "Transfer debit"},
        {"42", "Plată în cont bancar"}, {"48", "Card bancar"}, {"49", "Debit direct"}, {"54", "Card de credit"},
        {"55", "Card de debit"}, {"57", "Acord permanent"}, {"58", "Transfer credit SEPA"},
        {"59", "Debit direct SEPA"}, {"97", "Compensare"}, {"ZZZ", "Instrument convenit reciproc"}}
    ''' <summary>
    ''' VAT point date codes read from InvoicePeriod/DescriptionCode in UBL only.
    ''' </summary>
    Private Shared ReadOnly vatDate As New Dictionary(Of String, String) From {
        {"3", "Data emiterii facturii"}, {"35", "Data livrării efective"}, {"432", "Data plății"}}

    ''' <summary>Text of a code from parallel arrays; the code itself when unknown.</summary>
    Private Function lk(ByVal codes As String(), ByVal names As String(), ByVal code As String, Optional ByVal withCode As Boolean = True) As String
        ' An empty code gives "" so pKV drops the row; it is not matched against the empty first
        ' entry of some lists.
        If code = "" Then Return ""
        Dim i = Array.IndexOf(codes, code)
        ' An unknown code is returned as it stands, so nothing in the XML is hidden. For example
        ' "999" stays "999".
        If i < 0 Then Return code
        ' For example lk(itc_d, itc_ro, "381") gives "381 - Notă de creditare". With withCode
        ' False it gives only "Notă de creditare", as used for titles, countries and units of
        ' measure.
        Return If(withCode, code & " - " & names(i), names(i))
    End Function

    ''' <summary>
    ''' Dictionary form of the lookup. "S" gives "S - Cotă standard", an unknown key gives the key,
    ''' and "" gives "". Keys are compared case-sensitively.
    ''' </summary>
    Private Function lk(ByVal dict As Dictionary(Of String, String), ByVal code As String) As String
        If code = "" Then Return ""
        If dict.ContainsKey(code) Then Return code & " - " & dict(code)
        Return code
    End Function
#End Region

#Region "PDF helpers"
    ''' <summary>List of label/value rows, with an Add(label, value) for collection initializers.</summary>
    Private Class kvl
        Inherits List(Of String())
        ''' <summary>
        ''' Shadows List.Add so a collection initializer can list {label, value} pairs. Each pair is
        ''' stored as a two-element array, which pKV and pBoxes read as rw(0) and rw(1).
        ''' </summary>
        Public Overloads Sub Add(ByVal label As String, ByVal value As String)
            MyBase.Add(New String() {label, value})
        End Sub
    End Class

    ''' <summary>
    ''' Must run after doc.Open and before any helper adds text, because every helper uses the four
    ''' font fields set here.
    ''' </summary>
    Private Sub initFonts()
        If Not fontsRegistered Then
            ' The flag is set before the attempt, so a failed registration is not retried.
            fontsRegistered = True
            ' As elsewhere in the project: Arial from the Windows fonts folder, Identity-H so the
            ' Romanian diacritics render.
            Try
                ' Registration errors are swallowed. GetFont below still returns a font object,
                ' and text then renders in whatever font iTextSharp can supply.
                itx.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
            Catch
            End Try
        End If
        ' Sizes are in points: 13 for titles, 8 for labels and values, and 7 grey for captions,
        ' labels inside boxes and notes.
        fT = itx.FontFactory.GetFont("Arial", "Identity-H", 13, itx.Font.BOLD)
        fB = itx.FontFactory.GetFont("Arial", "Identity-H", 8, itx.Font.BOLD)
        fN = itx.FontFactory.GetFont("Arial", "Identity-H", 8)
        fS = itx.FontFactory.GetFont("Arial", "Identity-H", 7, itx.Font.NORMAL, New itx.BaseColor(Color.Gray))
    End Sub

    Private Sub pTitle(ByVal s As String)
        ' Centred, with 6 points of space below. pTitle is also used for the fallback page when
        ' rendering fails.
        doc.Add(New itx.Paragraph(s, fT) With {.Alignment = itx.Element.ALIGN_CENTER, .SpacingAfter = 6})
    End Sub

    Private Sub pSection(ByVal s As String)
        ' An empty title adds no heading, so pKV("") can show the header block with no section
        ' name.
        If s = "" Then Exit Sub
        doc.Add(New itx.Paragraph(s, fB) With {.SpacingBefore = 6, .SpacingAfter = 2})
    End Sub

    Private Function cell(ByVal s As String, ByVal f As itx.Font, Optional ByVal right As Boolean = False) As itp.PdfPCell
        ' Nothing becomes "", because a Phrase holding Nothing would fail on some cells, for
        ' example a short row.
        Dim c As New itp.PdfPCell(New itx.Phrase(If(s, ""), f))
        ' All cells share a padding of 3 points and grey borders, so label tables and grids look
        ' alike.
        c.Padding = 3
        c.BorderColor = New itx.BaseColor(Color.Gray)
        If right Then c.HorizontalAlignment = itx.Element.ALIGN_RIGHT
        Return c
    End Function

    ''' <summary>Label/value pairs, pairs per table row; rows with an empty value are skipped.</summary>
    Private Sub pKV(ByVal title As String, ByVal rows As List(Of String()), Optional ByVal pairs As Integer = 2, Optional ByVal widthPct As Single = 100, Optional ByVal rightAlign As Boolean = False)
        ' Rows whose value is Nothing or only spaces are dropped. For example, a UBL invoice with
        ' no contract gives no "Contract" row at all.
        Dim r = rows.Where(Function(rw) rw(1) IsNot Nothing AndAlso rw(1).Trim <> "").ToList
        ' When no row is left, the heading is skipped too, so empty sections leave no orphan
        ' title.
        If r.Count = 0 Then Exit Sub
        pSection(title)
        ' Each pair takes two columns. The default of 2 pairs gives four columns, and pairs 1
        ' gives a plain two-column list.
        Dim t As New itp.PdfPTable(pairs * 2)
        t.WidthPercentage = widthPct
        If rightAlign Then t.HorizontalAlignment = itx.Element.ALIGN_RIGHT
        Dim w As New List(Of Single)
        ' Label and value columns are in a 2:3 ratio in every pair. For pairs 2 the widths are
        ' 2,3,2,3.
        For i = 1 To pairs
            w.Add(2) : w.Add(3)
        Next
        t.SetWidths(w.ToArray)
        For Each rw In r
            Dim lc = cell(rw(0), fB)
            ' Labels get a light grey background so they stand apart from the values.
            lc.BackgroundColor = New itx.BaseColor(242, 242, 242)
            t.AddCell(lc)
            ' Only the value cell follows rightAlign, so the totals table lines up its amounts
            ' while keeping labels on the left.
            t.AddCell(cell(rw(1), fN, rightAlign))
        Next
        ' Fills the last row when an odd number of pairs is shown with pairs 2. Without it the
        ' table would lose its last, incomplete row.
        t.CompleteRow()
        doc.Add(t)
    End Sub

    ''' <summary>Table with a header row; right() marks the numeric columns.</summary>
    Private Sub pGrid(ByVal title As String, ByVal heads As String(), ByVal widths As Single(), ByVal right As Boolean(), ByVal rows As List(Of String()))
        ' With no data rows the grid, its heading included, is left out. This is how empty charge,
        ' VAT, document and notification tables disappear.
        If rows.Count = 0 Then Exit Sub
        pSection(title)
        ' The column count comes from heads. widths and right must have the same length; right(i)
        ' is read for every column.
        Dim t As New itp.PdfPTable(heads.Length)
        t.WidthPercentage = 100
        ' Marks the first row as the header, which iTextSharp repeats at the top of each page the
        ' table spans.
        t.HeaderRows = 1
        t.SetWidths(widths)
        For Each h In heads
            Dim c = cell(h, fB)
            c.BackgroundColor = New itx.BaseColor(230, 230, 230)
            t.AddCell(c)
        Next
        For Each r In rows
            For i = 0 To heads.Length - 1
                ' A row shorter than the header is padded with empty cells, so every row fills
                ' exactly heads.Length columns.
                t.AddCell(cell(If(i < r.Length, r(i), ""), fN, right(i)))
            Next
        Next
        doc.Add(t)
    End Sub

    ''' <summary>Boxes side by side, two per row: a title, a bold first line, then label: value lines.</summary>
    Private Sub pBoxes(ByVal boxes As List(Of KeyValuePair(Of String, List(Of String()))))
        ' A box is kept only when at least one of its rows has a value. Nothing compares equal to
        ' "" in VB, so missing values count as empty. An absent party therefore yields no box.
        boxes = boxes.Where(Function(b) b.Value.Any(Function(rw) rw(1) <> "")).ToList
        If boxes.Count = 0 Then Exit Sub
        ' Two columns, so boxes are placed two per row in the order given: supplier and customer
        ' first, then any representative, payee or delivery box.
        Dim t As New itp.PdfPTable(2)
        t.WidthPercentage = 100
        t.SpacingBefore = 4
        For Each b In boxes
            Dim c As New itp.PdfPCell
            c.Padding = 4
            c.BorderColor = New itx.BaseColor(Color.Gray)
            ' The box title, such as FURNIZOR, is drawn in the small grey font above the content.
            c.AddElement(New itx.Paragraph(b.Key, fS))
            Dim first = True
            For Each rw In b.Value
                ' Empty values are skipped before the first-row test, so the first value present
                ' decides the bold line.
                If rw(1) = "" Then Continue For
                ' The first shown row is bold only when it has no label, which is how ublParty and
                ' ciiParty mark the party name. If the name is empty, the first labelled row is
                ' printed normally.
                If first AndAlso rw(0) = "" Then
                    c.AddElement(New itx.Paragraph(11, rw(1), fB))
                Else
                    ' Fixed leading of 10.5 points keeps the label: value lines tight inside the
                    ' box.
                    Dim ph As New itx.Paragraph With {.Leading = 10.5}
                    If rw(0) <> "" Then ph.Add(New itx.Chunk(rw(0) & ": ", fS))
                    ph.Add(New itx.Chunk(rw(1), fN))
                    c.AddElement(ph)
                End If
                first = False
            Next
            t.AddCell(c)
        Next
        ' With an odd number of boxes the row is filled with an empty cell, so the last box is not
        ' lost.
        t.CompleteRow()
        doc.Add(t)
    End Sub

    Private Sub pNote(ByVal s As String)
        ' Small grey text with space above, used for the SPV footer and for error messages.
        doc.Add(New itx.Paragraph(s, fS) With {.SpacingBefore = 8})
    End Sub

    ''' <summary>Runs render into a fresh ms. A failure yields a one-page PDF with the message, so
    ''' ms always holds a PDF. Writes the file when path is set; returns False if that fails.</summary>
    Private Function build(ByVal path As String, ByVal title As String, ByVal render As Action) As Boolean
        ' Every build starts a new stream, so the ms from an earlier build is replaced, not
        ' appended to.
        ms = New IO.MemoryStream
        Try
            ' Renderer exceptions come here after renderTo has already closed the document in its
            ' Finally block. Invoice or transport XML that renders badly therefore still yields
            ' output.
            renderTo(title, render)
        Catch ex As Exception
            ' A new stream is taken because the first one holds a partial PDF from the failed
            ' attempt.
            ms = New IO.MemoryStream
            Try
                ' Fallback page: the same title and the exception text, in a second render that
                ' does not touch the XML.
                renderTo(title, Sub()
                                    pTitle(title)
                                    pNote("Documentul nu a putut fi afișat: " & ex.Message)
                                End Sub)
            Catch
            End Try
        End Try
        ' Rewound so callers can read or show the PDF at once, as the ms field comment requires.
        ms.Position = 0
        If path <> "" Then
            Try
                IO.File.WriteAllBytes(path, ms.ToArray)
            Catch
                ' False only for a failed file write. A rendering failure still returns True, with
                ' the error page in ms and in the file.
                Return False
            End Try
        End If
        Return True
    End Function

    Private Sub renderTo(ByVal title As String, ByVal render As Action)
        ' A4 pages with margins in points: 30 left and right, 25 at the top, and 40 at the bottom.
        doc = New itx.Document(itx.PageSize.A4, 30, 30, 25, 40)
        Dim w = itp.PdfWriter.GetInstance(doc, ms)
        ' The writer must not close ms: the callers read it afterwards.
        w.CloseStream = False
        ' Page events come from the shared proces.pdfevents class, so these PDFs get the same page
        ' handling as the rest of the program.
        w.PageEvent = New proces.pdfevents
        doc.AddTitle(title)
        doc.AddCreator("IxveBex")
        ' The document must be open before fonts are used or content is added. The Finally below
        ' closes it even when render throws.
        doc.Open()
        Try
            initFonts()
            ' Covers both a failed load in the GridFS constructor and an empty document from the
            ' second constructor. The renderers are only called when a root element exists, since
            ' they read it without checking.
            If xd.DocumentElement Is Nothing Then
                pTitle(title)
                pNote("Documentul XML lipsește sau nu poate fi citit." & If(loadError <> "", " " & loadError, ""))
            Else
                render()
            End If
        Finally
            ' Closing finishes the PDF into ms. Because CloseStream is False, ms stays open for
            ' build to rewind.
            doc.Close()
        End Try
    End Sub
#End Region

#Region "XML helpers"
    Private Function x(ByVal n As XmlNode, ByVal path As String) As String
        If n Is Nothing Then Return ""
        Dim r = n.SelectSingleNode(path, nsm)
        If r Is Nothing Then Return ""
        Return r.InnerText.Trim
    End Function

    ''' <summary>
    ''' All matches as a list. A Nothing parent gives an empty list, so For Each over nodes(tt, ...)
    ''' is safe when the CII transaction is missing.
    ''' </summary>
    Private Function nodes(ByVal n As XmlNode, ByVal path As String) As List(Of XmlNode)
        If n Is Nothing Then Return New List(Of XmlNode)
        Return n.SelectNodes(path, nsm).Cast(Of XmlNode).ToList
    End Function

    ''' <summary>
    ''' Formats an invariant-culture number the Romanian way. Amounts always get two decimals:
    ''' "1234.5" gives "1.234,50". Quantities and rates keep up to six decimals without trailing
    ''' zeros: "2.500" gives "2,5", and "19.00" gives "19". Text that does not parse is returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function num(ByVal s As String, Optional ByVal qty As Boolean = False) As String
        Dim d As Decimal
        If s <> "" AndAlso Decimal.TryParse(s, System.Globalization.NumberStyles.Number, inv, d) Then
            Return d.ToString(If(qty, "#,##0.######", "#,##0.00"), roc)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Turns ISO dates (yyyy-MM-dd) and the compact yyyyMMdd form used in CII into dd.MM.yyyy.
    ''' Anything else, including "" and date-times, is returned as it is.
    ''' </summary>
    Private Shared Function dat(ByVal s As String) As String
        Dim d As Date
        If Date.TryParseExact(s, {"yyyy-MM-dd", "yyyyMMdd"}, inv, System.Globalization.DateTimeStyles.None, d) Then Return d.ToString("dd.MM.yyyy")
        Return s
    End Function

    ''' <summary>
    ''' Joins only the parts that are not blank, so missing fields leave no stray separators. For
    ''' example join(" - ", start, "") gives only start, and all-blank parts give "", which pKV then
    ''' drops.
    ''' </summary>
    Private Shared Function join(ByVal sep As String, ParamArray parts As String()) As String
        Return String.Join(sep, parts.Where(Function(p) p IsNot Nothing AndAlso p.Trim <> ""))
    End Function

    ''' <summary>
    ''' Only subdivision codes of the form RO-xx are translated. "RO-CJ" gives "Cluj". "RO-ZZ", and
    ''' a plain name such as "Cluj", are returned unchanged.
    ''' </summary>
    Private Function county(ByVal s As String) As String
        Dim i = Array.IndexOf(jud_d, s.Replace("RO-", ""))
        Return If(s.StartsWith("RO-") AndAlso i >= 0, jud_ro(i), s)
    End Function

    ''' <summary>
    ''' Unit name without its code. For example "H87" gives "Bucată", and an unknown code such as
    ''' "XYZ" stays "XYZ".
    ''' </summary>
    Private Function unit(ByVal code As String) As String
        Dim i = Array.IndexOf(umt_d, code)
        Return If(i >= 0, umt_ro(i), code)
    End Function
#End Region

#Region "factura"
    ''' <summary>Builds the invoice PDF into ms, and into the file path when it is not "".</summary>
    Public Function buildFacturaPDF(ByVal path As String) As Boolean
        ' The title "Factură" is only used for the PDF metadata and the error pages. renderUBL and
        ' renderCII draw their own title.
        Return build(path, "Factură", AddressOf renderFactura)
    End Function

    Private Sub renderFactura()
        Dim root = xd.DocumentElement
        ' The root name is compared in lower case, so the prefix and case of the root do not
        ' affect which renderer is chosen.
        Dim nm = root.LocalName.ToLower
        ' CII roots are matched by substring, so both CrossIndustryInvoice and names that contain
        ' it go to renderCII.
        If nm.Contains("crossindustryinvoice") Then
            renderCII(root)
        ElseIf nm = "invoice" OrElse nm = "creditnote" Then
            renderUBL(root)
        Else
            ' Any other XML is shown as a flat element list rather than refused.
            renderGeneric(root, "Document XML")
        End If
        ' Runs after every branch, so the SPV note also ends generic documents.
        faFooter()
    End Sub

    Private Sub faFooter()
        ' Without a record there is no footer. With one, each part appears only if it has data,
        ' joined by " | ".
        If myFa Is Nothing Then Exit Sub
        ' Upload index and date depend on recip_id being positive, so a record that has not been
        ' uploaded shows only its state.
        Dim s = join(" | ",
            If(myFa.recip_id > 0, "Index încărcare SPV: " & myFa.recip_id, ""),
            If(myFa.recip_id > 0, "Data încărcării: " & myFa.recip_data.toRomanianTime.ToString("dd.MM.yyyy HH:mm"), ""),
            If(myFa.stare_text <> "", "Stare: " & myFa.stare_text, ""))
        ' If the record has neither index nor state, no note is added.
        If s <> "" Then pNote(s)
    End Sub

    ''' <summary>
    ''' A Nothing address (no PostalAddress or DeliveryLocation/Address) yields four empty rows,
    ''' which pKV and pBoxes then drop.
    ''' </summary>
    Private Function ublAddress(ByVal a As XmlNode) As kvl
        ' Street, additional street and address line are joined with commas into one row, and city
        ' with postal code into another.
        Return New kvl From {
            {"Adresa", join(", ", x(a, "cbc:StreetName"), x(a, "cbc:AdditionalStreetName"), x(a, "cac:AddressLine/cbc:Line"))},
            {"Localitate", join(", ", x(a, "cbc:CityName"), x(a, "cbc:PostalZone"))},
            {"Județ", county(x(a, "cbc:CountrySubentity"))},
            {"Țara", lk(tar_d, tar_ro, x(a, "cac:Country/cbc:IdentificationCode"), False)}}
    End Function

    Private Function ublParty(ByVal p As XmlNode) As kvl
        ' An empty kvl gives a box with no values, which pBoxes removes.
        If p Is Nothing Then Return New kvl
        ' The legal registration name is preferred. The trading name is used only when it is
        ' missing.
        Dim name = x(p, "cac:PartyLegalEntity/cbc:RegistrationName")
        If name = "" Then name = x(p, "cac:PartyName/cbc:Name")
        ' The first row has an empty label, which makes pBoxes print the name as the bold first
        ' line of the box.
        Dim r As New kvl From {
            {"", name},
            {"Cod TVA / CIF", join(", ", nodes(p, "cac:PartyTaxScheme/cbc:CompanyID").Select(Function(n) n.InnerText.Trim).ToArray)},
            {"Nr. înregistrare", x(p, "cac:PartyLegalEntity/cbc:CompanyID")},
            {"Identificator", x(p, "cac:PartyIdentification/cbc:ID")}}
        ' Address rows come between the identifiers and the legal and contact rows, which sets the
        ' order of lines inside the box.
        r.AddRange(ublAddress(p.SelectSingleNode("cac:PostalAddress", nsm)))
        r.Add("Informații juridice", x(p, "cac:PartyLegalEntity/cbc:CompanyLegalForm"))
        r.Add("Contact", x(p, "cac:Contact/cbc:Name"))
        r.Add("Telefon", x(p, "cac:Contact/cbc:Telephone"))
        r.Add("Email", x(p, "cac:Contact/cbc:ElectronicMail"))
        Return r
    End Function

    ''' <summary>
    ''' UBL invoice or credit note. The sections are: title, header fields, party boxes, the shared
    ''' lines, charges, VAT and totals block, then payment, notes and supporting documents.
    ''' </summary>
    Private Sub renderUBL(ByVal root As XmlNode)
        ' Prefixes are bound to the UBL namespace URIs, so paths work whatever prefixes the
        ' document uses.
        nsm = New XmlNamespaceManager(xd.NameTable)
        nsm.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
        nsm.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
        ' Credit notes use other element names for the type code, the lines and the quantity. cn
        ' selects them below.
        Dim cn = root.LocalName = "CreditNote"
        Dim itc = x(root, "cbc:InvoiceTypeCode")
        If itc = "" Then itc = x(root, "cbc:CreditNoteTypeCode")
        ' The default title comes from the root. A known type code replaces it, for example "389"
        ' gives "Autofactură".
        Dim title = If(cn, "Notă de creditare", "Factură")
        If Array.IndexOf(itc_d, itc) >= 0 Then title = lk(itc_d, itc_ro, itc, False)
        Dim cur = x(root, "cbc:DocumentCurrencyCode")
        ' ToUpper with the Romanian culture keeps the diacritics in the upper-case title.
        pTitle(title.ToUpper(roc) & " nr. " & x(root, "cbc:ID"))

        ' The due date comes from the header when it is there, otherwise from the first
        ' PaymentMeans.
        Dim due = x(root, "cbc:DueDate")
        If due = "" Then due = x(root, "cac:PaymentMeans/cbc:PaymentDueDate")
        ' Nothing when there is no preceding invoice reference. x then returns "", so the
        ' reference row is dropped.
        Dim bill = root.SelectSingleNode("cac:BillingReference/cac:InvoiceDocumentReference", nsm)
        ' Header block in two pairs per row. Rows with no value are dropped, so only fields
        ' present in the XML appear.
        pKV("", New kvl From {
            {"Număr", x(root, "cbc:ID")},
            {"Data emiterii", dat(x(root, "cbc:IssueDate"))},
            {"Data scadenței", dat(due)},
            {"Tip document", lk(itc_d, itc_ro, itc)},
            {"Moneda", cur},
            {"Moneda TVA", x(root, "cbc:TaxCurrencyCode")},
            {"Data exigibilității TVA", dat(x(root, "cbc:TaxPointDate"))},
            {"Exigibilitate TVA", lk(vatDate, x(root, "cac:InvoicePeriod/cbc:DescriptionCode"))},
            {"Perioada facturată", join(" - ", dat(x(root, "cac:InvoicePeriod/cbc:StartDate")), dat(x(root, "cac:InvoicePeriod/cbc:EndDate")))},
            {"Data livrării", dat(x(root, "cac:Delivery/cbc:ActualDeliveryDate"))},
            {"Comandă", join(" / ", x(root, "cac:OrderReference/cbc:ID"), x(root, "cac:OrderReference/cbc:SalesOrderID"))},
            {"Aviz de însoțire", x(root, "cac:DespatchDocumentReference/cbc:ID")},
            {"Recepție", x(root, "cac:ReceiptDocumentReference/cbc:ID")},
            {"Contract", x(root, "cac:ContractDocumentReference/cbc:ID")},
            {"Proiect", x(root, "cac:ProjectReference/cbc:ID")},
            {"Referința cumpărătorului", x(root, "cbc:BuyerReference")},
            {"Cont contabil cumpărător", x(root, "cbc:AccountingCost")},
            {"Factura de referință", join(" din ", x(bill, "cbc:ID"), dat(x(bill, "cbc:IssueDate")))}})

        Dim boxes As New List(Of KeyValuePair(Of String, List(Of String())))
        ' Supplier and customer boxes are always offered. pBoxes removes them if the party is
        ' missing.
        boxes.Add(New KeyValuePair(Of String, List(Of String()))("FURNIZOR", ublParty(root.SelectSingleNode("cac:AccountingSupplierParty/cac:Party", nsm))))
        boxes.Add(New KeyValuePair(Of String, List(Of String()))("CUMPĂRĂTOR", ublParty(root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party", nsm))))
        ' Tax representative, payee and delivery boxes are added only when the XML has those
        ' elements.
        Dim tr = root.SelectSingleNode("cac:TaxRepresentativeParty", nsm)
        If tr IsNot Nothing Then boxes.Add(New KeyValuePair(Of String, List(Of String()))("REPREZENTANT FISCAL AL FURNIZORULUI", ublParty(tr)))
        Dim pp = root.SelectSingleNode("cac:PayeeParty", nsm)
        If pp IsNot Nothing Then boxes.Add(New KeyValuePair(Of String, List(Of String()))("BENEFICIARUL PLĂȚII", ublParty(pp)))
        Dim dl = root.SelectSingleNode("cac:Delivery", nsm)
        If dl IsNot Nothing Then
            ' The delivery party name goes in the first unlabelled row, so it becomes the bold
            ' line of the LIVRARE box.
            Dim d As New kvl From {{"", x(dl, "cac:DeliveryParty/cac:PartyName/cbc:Name")},
                                   {"Identificator locație", x(dl, "cac:DeliveryLocation/cbc:ID")}}
            d.AddRange(ublAddress(dl.SelectSingleNode("cac:DeliveryLocation/cac:Address", nsm)))
            boxes.Add(New KeyValuePair(Of String, List(Of String()))("LIVRARE", d))
        End If
        pBoxes(boxes)

        ' Lines.
        Dim rows As New List(Of String())
        ' Line elements are read only as direct children of the root.
        For Each ln In nodes(root, If(cn, "cac:CreditNoteLine", "cac:InvoiceLine"))
            Dim qn = ln.SelectSingleNode(If(cn, "cbc:CreditedQuantity", "cbc:InvoicedQuantity"), nsm)
            Dim qty = If(qn Is Nothing, "", qn.InnerText.Trim)
            ' Unit code from the quantity's unitCode attribute. unit turns it into the name for
            ' the U.M. column.
            Dim uc = If(qn Is Nothing OrElse qn.Attributes("unitCode") Is Nothing, "", qn.Attributes("unitCode").Value)
            ' Description cell: name, description, one comma-joined line of codes, classifications
            ' and origin, the line note, then one line per line-level allowance or charge. Blank
            ' parts are skipped.
            Dim desc = join(Environment.NewLine,
                x(ln, "cac:Item/cbc:Name"),
                x(ln, "cac:Item/cbc:Description"),
                join(", ",
                    If(x(ln, "cac:Item/cac:SellersItemIdentification/cbc:ID") <> "", "Cod: " & x(ln, "cac:Item/cac:SellersItemIdentification/cbc:ID"), ""),
                    If(x(ln, "cac:Item/cac:BuyersItemIdentification/cbc:ID") <> "", "Cod cumpărător: " & x(ln, "cac:Item/cac:BuyersItemIdentification/cbc:ID"), ""),
                    If(x(ln, "cac:Item/cac:StandardItemIdentification/cbc:ID") <> "", "Cod standard: " & x(ln, "cac:Item/cac:StandardItemIdentification/cbc:ID"), ""),
                    String.Join(", ", nodes(ln, "cac:Item/cac:CommodityClassification/cbc:ItemClassificationCode").Select(
                        Function(n) "Clasificare" & If(n.Attributes("listID") IsNot Nothing, " " & n.Attributes("listID").Value, "") & ": " & n.InnerText.Trim)),
                    If(x(ln, "cac:Item/cac:OriginCountry/cbc:IdentificationCode") <> "", "Origine: " & x(ln, "cac:Item/cac:OriginCountry/cbc:IdentificationCode"), "")),
                x(ln, "cbc:Note"),
                String.Join(Environment.NewLine, nodes(ln, "cac:AllowanceCharge").Select(
                    Function(a) If(x(a, "cbc:ChargeIndicator").ToLower = "true", "Taxă: ", "Reducere: ") &
                        num(x(a, "cbc:Amount")) & " " & x(a, "cbc:AllowanceChargeReason"))))
            ' Price with its base quantity: a price of 12.5 per base quantity 100 shows as "12,50
            ' / 100".
            Dim price = num(x(ln, "cac:Price/cbc:PriceAmount"))
            Dim bq = x(ln, "cac:Price/cbc:BaseQuantity")
            ' A base quantity that formats as "1", such as "1.00", is not shown, so plain unit
            ' prices stay plain.
            If bq <> "" AndAlso num(bq, True) <> "1" Then price &= " / " & num(bq, True)
            ' Seven columns, matching the "Linii" grid in pAmounts: number, description, unit,
            ' quantity, price, VAT (category and rate, e.g. "S 19%"), line amount.
            rows.Add({x(ln, "cbc:ID"), desc, unit(uc), num(qty, True), price,
                      join(" ", x(ln, "cac:Item/cac:ClassifiedTaxCategory/cbc:ID"), pct(x(ln, "cac:Item/cac:ClassifiedTaxCategory/cbc:Percent"))),
                      num(x(ln, "cbc:LineExtensionAmount"))})
        Next

        ' Document level allowances and charges.
        Dim charges As New List(Of String())
        ' Only allowances and charges directly under the root. Line-level ones are already inside
        ' the line descriptions.
        For Each a In nodes(root, "cac:AllowanceCharge")
            ' Six columns, matching the grid in pAmounts: type, reason code and text, base,
            ' percentage, VAT category with rate, and amount.
            charges.Add({If(x(a, "cbc:ChargeIndicator").ToLower = "true", "Taxă suplimentară", "Reducere"),
                      join(" ", x(a, "cbc:AllowanceChargeReasonCode"), x(a, "cbc:AllowanceChargeReason")),
                      num(x(a, "cbc:BaseAmount")), pct(x(a, "cbc:MultiplierFactorNumeric")),
                      join(" ", x(a, "cac:TaxCategory/cbc:ID"), pct(x(a, "cac:TaxCategory/cbc:Percent"))),
                      num(x(a, "cbc:Amount"))})
        Next

        ' VAT breakdown.
        Dim vat As New List(Of String())
        ' One row per VAT subtotal, with category, rate, taxable amount, tax and exemption reason.
        For Each s In nodes(root, "cac:TaxTotal/cac:TaxSubtotal")
            vat.Add({lk(taxCat, x(s, "cac:TaxCategory/cbc:ID")), pct(x(s, "cac:TaxCategory/cbc:Percent")),
                      num(x(s, "cbc:TaxableAmount")), num(x(s, "cbc:TaxAmount")),
                      join(" ", x(s, "cac:TaxCategory/cbc:TaxExemptionReasonCode"), x(s, "cac:TaxCategory/cbc:TaxExemptionReason"))})
        Next

        ' Totals.
        Dim lm = root.SelectSingleNode("cac:LegalMonetaryTotal", nsm)
        ' The eight paths must stay in the order pAmounts expects: lines, allowances, charges,
        ' without VAT, with VAT, prepaid, rounding, payable. Every TaxTotal/TaxAmount is passed so
        ' that a VAT total in the VAT currency is shown too.
        pAmounts(cur, rows, charges, vat, lm, {"cbc:LineExtensionAmount", "cbc:AllowanceTotalAmount", "cbc:ChargeTotalAmount", "cbc:TaxExclusiveAmount",
                 "cbc:TaxInclusiveAmount", "cbc:PrepaidAmount", "cbc:PayableRoundingAmount", "cbc:PayableAmount"}, nodes(root, "cac:TaxTotal/cbc:TaxAmount"))

        ' Payment.
        Dim pay As New kvl
        ' Each PaymentMeans adds its own set of rows. pKV drops the empty ones, so several
        ' accounts appear one after another.
        For Each pm In nodes(root, "cac:PaymentMeans")
            ' The code's text from payMeans, followed by the free text in the code's name
            ' attribute.
            pay.Add("Mod de plată", join(" ", lk(payMeans, x(pm, "cbc:PaymentMeansCode")), x(pm, "cbc:PaymentMeansCode/@name")))
            pay.Add("Cont (IBAN)", x(pm, "cac:PayeeFinancialAccount/cbc:ID"))
            pay.Add("Titular cont", x(pm, "cac:PayeeFinancialAccount/cbc:Name"))
            pay.Add("Banca (BIC)", x(pm, "cac:PayeeFinancialAccount/cac:FinancialInstitutionBranch/cbc:ID"))
            pay.Add("Referință plată", x(pm, "cbc:PaymentID"))
            pay.Add("Card", x(pm, "cac:CardAccount/cbc:PrimaryAccountNumberID"))
            pay.Add("Mandat debit direct", x(pm, "cac:PaymentMandate/cbc:ID"))
        Next
        ' All payment term notes go into one row, separated by "; ".
        pay.Add("Termeni de plată", String.Join("; ", nodes(root, "cac:PaymentTerms/cbc:Note").Select(Function(n) n.InnerText.Trim)))
        ' Single pair per row, so long IBANs and terms get the full width.
        pKV("Plată", pay, 1)

        pNotes(nodes(root, "cbc:Note"))

        ' rows is reused for the supporting documents grid. The line rows have already been
        ' rendered by pAmounts.
        rows = New List(Of String())
        For Each a In nodes(root, "cac:AdditionalDocumentReference")
            ' The file column shows the embedded file name and/or the external URI. The embedded
            ' content itself is not read.
            rows.Add({x(a, "cbc:ID"), join(" ", x(a, "cbc:DocumentTypeCode"), x(a, "cbc:DocumentDescription")),
                      join(" ", x(a, "cac:Attachment/cbc:EmbeddedDocumentBinaryObject/@filename"), x(a, "cac:Attachment/cac:ExternalReference/cbc:URI"))})
        Next
        pGrid("Documente justificative", {"Identificator", "Descriere", "Fișier"}, {25, 40, 35}, {False, False, False}, rows)
    End Sub

    ''' <summary>
    ''' CII counterpart of ublParty, producing the same labels in the same order, so the boxes look
    ''' identical for both formats.
    ''' </summary>
    Private Function ciiParty(ByVal p As XmlNode) As kvl
        If p Is Nothing Then Return New kvl
        Dim a = If(p Is Nothing, Nothing, p.SelectSingleNode("ram:PostalTradeAddress", nsm))
        ' The first row, with an empty label, becomes the bold name line in pBoxes.
        Return New kvl From {
            {"", x(p, "ram:Name")},
            {"Cod TVA / CIF", join(", ", nodes(p, "ram:SpecifiedTaxRegistration/ram:ID").Select(Function(n) n.InnerText.Trim).ToArray)},
            {"Nr. înregistrare", x(p, "ram:SpecifiedLegalOrganization/ram:ID")},
            {"Identificator", x(p, "ram:ID")},
            {"Adresa", join(", ", x(a, "ram:LineOne"), x(a, "ram:LineTwo"), x(a, "ram:LineThree"))},
            {"Localitate", join(", ", x(a, "ram:CityName"), x(a, "ram:PostcodeCode"))},
            {"Județ", county(x(a, "ram:CountrySubDivisionName"))},
            {"Țara", lk(tar_d, tar_ro, x(a, "ram:CountryID"), False)},
            {"Informații juridice", x(p, "ram:Description")},
            {"Contact", x(p, "ram:DefinedTradeContact/ram:PersonName")},
            {"Telefon", x(p, "ram:DefinedTradeContact/ram:TelephoneUniversalCommunication/ram:CompleteNumber")},
            {"Email", x(p, "ram:DefinedTradeContact/ram:EmailURIUniversalCommunication/ram:URIID")}}
    End Function

    ''' <summary>
    ''' CII invoice, rendered with the same sections and helpers as renderUBL. Each header node may
    ''' be missing, and x and nodes then give empty values.
    ''' </summary>
    Private Sub renderCII(ByVal root As XmlNode)
        ' Binds the CII prefixes. This must happen before the first x call, as with UBL.
        nsm = New XmlNamespaceManager(xd.NameTable)
        nsm.AddNamespace("rsm", "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100")
        nsm.AddNamespace("ram", "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100")
        nsm.AddNamespace("udt", "urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100")
        Dim ed = root.SelectSingleNode("rsm:ExchangedDocument", nsm)
        Dim tt = root.SelectSingleNode("rsm:SupplyChainTradeTransaction", nsm)
        ' Agreement, delivery and settlement are each looked up only when the transaction exists.
        ' The rest of the method relies on x and nodes accepting Nothing.
        Dim ag = If(tt Is Nothing, Nothing, tt.SelectSingleNode("ram:ApplicableHeaderTradeAgreement", nsm))
        Dim dv = If(tt Is Nothing, Nothing, tt.SelectSingleNode("ram:ApplicableHeaderTradeDelivery", nsm))
        Dim st = If(tt Is Nothing, Nothing, tt.SelectSingleNode("ram:ApplicableHeaderTradeSettlement", nsm))
        Dim itc = x(ed, "ram:TypeCode")
        Dim cur = x(st, "ram:InvoiceCurrencyCode")
        ' CII has no separate credit-note root, so the title comes from the type code alone. An
        ' unknown or missing code shows "FACTURĂ".
        pTitle(If(Array.IndexOf(itc_d, itc) >= 0, lk(itc_d, itc_ro, itc, False), "Factură").ToUpper(roc) & " nr. " & x(ed, "ram:ID"))
        ' The same header labels as UBL, each read from the matching CII node. Dates go through
        ' dat, which accepts the compact yyyyMMdd form.
        pKV("", New kvl From {
            {"Număr", x(ed, "ram:ID")},
            {"Data emiterii", dat(x(ed, "ram:IssueDateTime/udt:DateTimeString"))},
            {"Data scadenței", dat(x(st, "ram:SpecifiedTradePaymentTerms/ram:DueDateDateTime/udt:DateTimeString"))},
            {"Tip document", lk(itc_d, itc_ro, itc)},
            {"Moneda", cur},
            {"Moneda TVA", x(st, "ram:TaxCurrencyCode")},
            {"Data livrării", dat(x(dv, "ram:ActualDeliverySupplyChainEvent/ram:OccurrenceDateTime/udt:DateTimeString"))},
            {"Perioada facturată", join(" - ", dat(x(st, "ram:BillingSpecifiedPeriod/ram:StartDateTime/udt:DateTimeString")), dat(x(st, "ram:BillingSpecifiedPeriod/ram:EndDateTime/udt:DateTimeString")))},
            {"Comandă", x(ag, "ram:BuyerOrderReferencedDocument/ram:IssuerAssignedID")},
            {"Contract", x(ag, "ram:ContractReferencedDocument/ram:IssuerAssignedID")},
            {"Proiect", x(ag, "ram:SpecifiedProcuringProject/ram:ID")},
            {"Aviz de însoțire", x(dv, "ram:DespatchAdviceReferencedDocument/ram:IssuerAssignedID")},
            {"Referința cumpărătorului", x(ag, "ram:BuyerReference")},
            {"Factura de referință", x(st, "ram:InvoiceReferencedDocument/ram:IssuerAssignedID")}})

        Dim boxes As New List(Of KeyValuePair(Of String, List(Of String())))
        ' Supplier and customer are always offered, and pBoxes drops them if empty. The other
        ' three are added only when present.
        boxes.Add(New KeyValuePair(Of String, List(Of String()))("FURNIZOR", ciiParty(If(ag Is Nothing, Nothing, ag.SelectSingleNode("ram:SellerTradeParty", nsm)))))
        boxes.Add(New KeyValuePair(Of String, List(Of String()))("CUMPĂRĂTOR", ciiParty(If(ag Is Nothing, Nothing, ag.SelectSingleNode("ram:BuyerTradeParty", nsm)))))
        Dim trp = If(ag Is Nothing, Nothing, ag.SelectSingleNode("ram:SellerTaxRepresentativeTradeParty", nsm))
        If trp IsNot Nothing Then boxes.Add(New KeyValuePair(Of String, List(Of String()))("REPREZENTANT FISCAL AL FURNIZORULUI", ciiParty(trp)))
        Dim pyp = If(st Is Nothing, Nothing, st.SelectSingleNode("ram:PayeeTradeParty", nsm))
        If pyp IsNot Nothing Then boxes.Add(New KeyValuePair(Of String, List(Of String()))("BENEFICIARUL PLĂȚII", ciiParty(pyp)))
        Dim shp = If(dv Is Nothing, Nothing, dv.SelectSingleNode("ram:ShipToTradeParty", nsm))
        If shp IsNot Nothing Then boxes.Add(New KeyValuePair(Of String, List(Of String()))("LIVRARE", ciiParty(shp)))
        pBoxes(boxes)

        Dim rows As New List(Of String())
        ' Items are read under the transaction node, and none are read when it is missing.
        For Each ln In nodes(tt, "ram:IncludedSupplyChainTradeLineItem")
            Dim qn = ln.SelectSingleNode("ram:SpecifiedLineTradeDelivery/ram:BilledQuantity", nsm)
            Dim uc = If(qn Is Nothing OrElse qn.Attributes("unitCode") Is Nothing, "", qn.Attributes("unitCode").Value)
            Dim price = num(x(ln, "ram:SpecifiedLineTradeAgreement/ram:NetPriceProductTradePrice/ram:ChargeAmount"))
            Dim bq = x(ln, "ram:SpecifiedLineTradeAgreement/ram:NetPriceProductTradePrice/ram:BasisQuantity")
            ' Same rule as UBL: a basis quantity other than one is appended to the price.
            If bq <> "" AndAlso num(bq, True) <> "1" Then price &= " / " & num(bq, True)
            Dim tx = ln.SelectSingleNode("ram:SpecifiedLineTradeSettlement/ram:ApplicableTradeTax", nsm)
            ' Seven columns in the same order as the UBL rows, so pAmounts can show both with one
            ' grid.
            rows.Add({x(ln, "ram:AssociatedDocumentLineDocument/ram:LineID"),
                      join(Environment.NewLine, x(ln, "ram:SpecifiedTradeProduct/ram:Name"), x(ln, "ram:SpecifiedTradeProduct/ram:Description"),
                           If(x(ln, "ram:SpecifiedTradeProduct/ram:SellerAssignedID") <> "", "Cod: " & x(ln, "ram:SpecifiedTradeProduct/ram:SellerAssignedID"), ""),
                           x(ln, "ram:AssociatedDocumentLineDocument/ram:IncludedNote/ram:Content")),
                      unit(uc), num(If(qn Is Nothing, "", qn.InnerText.Trim), True), price,
                      join(" ", x(tx, "ram:CategoryCode"), pct(x(tx, "ram:RateApplicablePercent"))),
                      num(x(ln, "ram:SpecifiedLineTradeSettlement/ram:SpecifiedTradeSettlementLineMonetarySummation/ram:LineTotalAmount"))})
        Next

        Dim charges As New List(Of String())
        ' Header-level allowances and charges from the settlement. The indicator sits in a
        ' udt:Indicator child.
        For Each a In nodes(st, "ram:SpecifiedTradeAllowanceCharge")
            charges.Add({If(x(a, "ram:ChargeIndicator/udt:Indicator").ToLower = "true", "Taxă suplimentară", "Reducere"),
                      join(" ", x(a, "ram:ReasonCode"), x(a, "ram:Reason")), num(x(a, "ram:BasisAmount")), pct(x(a, "ram:CalculationPercent")),
                      join(" ", x(a, "ram:CategoryTradeTax/ram:CategoryCode"), pct(x(a, "ram:CategoryTradeTax/ram:RateApplicablePercent"))),
                      num(x(a, "ram:ActualAmount"))})
        Next

        Dim vat As New List(Of String())
        ' VAT breakdown from the settlement's ApplicableTradeTax entries.
        For Each s In nodes(st, "ram:ApplicableTradeTax")
            vat.Add({lk(taxCat, x(s, "ram:CategoryCode")), pct(x(s, "ram:RateApplicablePercent")),
                      num(x(s, "ram:BasisAmount")), num(x(s, "ram:CalculatedAmount")), join(" ", x(s, "ram:ExemptionReasonCode"), x(s, "ram:ExemptionReason"))})
        Next

        ' The totals node, which can be Nothing. pAmounts then shows no totals, since every value
        ' reads as "".
        Dim ms2 = If(st Is Nothing, Nothing, st.SelectSingleNode("ram:SpecifiedTradeSettlementHeaderMonetarySummation", nsm))
        ' CII paths in the same eight-slot order as the UBL call. VAT totals come from the
        ' summation node, one per currency.
        pAmounts(cur, rows, charges, vat, ms2, {"ram:LineTotalAmount", "ram:AllowanceTotalAmount", "ram:ChargeTotalAmount", "ram:TaxBasisTotalAmount",
                 "ram:GrandTotalAmount", "ram:TotalPrepaidAmount", "ram:RoundingAmount", "ram:DuePayableAmount"}, nodes(ms2, "ram:TaxTotalAmount"))

        Dim pay As New kvl
        ' Each payment means adds its own rows. The payment reference and terms are added once
        ' after the loop.
        For Each pm In nodes(st, "ram:SpecifiedTradeSettlementPaymentMeans")
            pay.Add("Mod de plată", join(" ", lk(payMeans, x(pm, "ram:TypeCode")), x(pm, "ram:Information")))
            pay.Add("Cont (IBAN)", x(pm, "ram:PayeePartyCreditorFinancialAccount/ram:IBANID"))
            pay.Add("Titular cont", x(pm, "ram:PayeePartyCreditorFinancialAccount/ram:AccountName"))
            pay.Add("Banca (BIC)", x(pm, "ram:PayeeSpecifiedCreditorFinancialInstitution/ram:BICID"))
        Next
        pay.Add("Referință plată", x(st, "ram:PaymentReference"))
        pay.Add("Termeni de plată", x(st, "ram:SpecifiedTradePaymentTerms/ram:Description"))
        pKV("Plată", pay, 1)

        ' Notes come from the exchanged document, not from the transaction.
        pNotes(nodes(ed, "ram:IncludedNote/ram:Content"))
    End Sub

    ''' <summary>A rate as a percentage, "" when there is none.</summary>
    Private Shared Function pct(ByVal s As String) As String
        ' Rates use the quantity format, so "19.00" becomes "19%" and "5.5" becomes "5,5%".
        Return If(s <> "", num(s, True) & "%", "")
    End Function

    ''' <summary>What UBL and CII show alike: the lines, the document level allowances and charges,
    ''' the VAT breakdown, then the totals read from tn: the eight paths t under it (lines,
    ''' allowances, charges, without VAT, with VAT, prepaid, rounding, payable) and one VAT total
    ''' of vt per currency.</summary>
    Private Sub pAmounts(ByVal cur As String, ByVal lines As List(Of String()), ByVal charges As List(Of String()), ByVal vat As List(Of String()),
                         ByVal tn As XmlNode, ByVal t As String(), ByVal vt As List(Of XmlNode))
        ' The three grids come first, each left out when it has no rows. The value column header
        ' names the document currency, for example "Valoare (RON)".
        pGrid("Linii", {"Nr.", "Denumire", "U.M.", "Cantitate", "Preț unitar", "TVA", "Valoare (" & cur & ")"},
              {5, 40, 10, 10, 12, 8, 15}, {False, False, False, True, True, False, True}, lines)
        pGrid("Reduceri și taxe suplimentare la nivel de document", {"Tip", "Motiv", "Bază", "Procent", "TVA", "Valoare"},
              {15, 35, 12, 10, 12, 16}, {False, False, True, True, False, True}, charges)
        pGrid("Defalcare TVA", {"Categorie", "Cotă", "Bază impozabilă", "TVA", "Motiv scutire"},
              {25, 8, 17, 15, 35}, {False, True, True, True, False}, vat)
        ' The first four totals use t(0) to t(3). The VAT rows come next, then t(4) to t(7), so
        ' the table reads from the net amount down to the amount payable.
        Dim tot As New kvl From {
            {"Total valoare linii", num(x(tn, t(0)))},
            {"Total reduceri", num(x(tn, t(1)))},
            {"Total taxe suplimentare", num(x(tn, t(2)))},
            {"Total fără TVA", num(x(tn, t(3)))}}
        For Each v In vt
            ' A VAT total without currencyID is taken to be in the document currency.
            Dim c = If(v.Attributes("currencyID") IsNot Nothing, v.Attributes("currencyID").Value, cur)
            ' A VAT total in another currency is labelled and suffixed with that currency. With
            ' document currency EUR and a total of 95.2 in RON, the row is "Total TVA (RON)" with
            ' "95,20 RON".
            tot.Add("Total TVA" & If(c <> cur, " (" & c & ")", ""), num(v.InnerText.Trim) & If(c <> cur, " " & c, ""))
        Next
        tot.Add("Total cu TVA", num(x(tn, t(4))))
        tot.Add("Sumă plătită în avans", num(x(tn, t(5))))
        tot.Add("Rotunjire", num(x(tn, t(6))))
        tot.Add("TOTAL DE PLATĂ (" & cur & ")", num(x(tn, t(7))))
        ' Half-width, right-aligned, single pair. Totals missing from the XML are dropped by pKV.
        pKV("Totaluri (" & cur & ")", tot, 1, 50, True)
    End Sub

    ''' <summary>The notes with text, under "Note".</summary>
    Private Sub pNotes(ByVal ns As List(Of XmlNode))
        ' Notes that are blank after trimming are skipped. If none are left, there is no "Note"
        ' heading.
        Dim notes = ns.Select(Function(n) n.InnerText.Trim).Where(Function(s) s <> "").ToList
        If notes.Count = 0 Then Exit Sub
        pSection("Note")
        For Each n In notes
            doc.Add(New itx.Paragraph(n, fN))
        Next
    End Sub

    ''' <summary>Any other XML: every element with text or attributes, by path.</summary>
    Private Sub renderGeneric(ByVal root As XmlNode, ByVal title As String)
        ' The root's local name is added to the title, so an unrecognised document shows what it
        ' is.
        pTitle(title & " (" & root.LocalName & ")")
        Dim rows As New List(Of String())
        ' The lambda is declared first so that it can call itself for child elements.
        Dim walk As Action(Of XmlNode, String) = Nothing
        walk = Sub(n As XmlNode, path As String)
                   ' Stops descending once more than 3000 rows exist, which keeps huge documents
                   ' to a bounded table. The check runs on entry, so at most one row beyond 3000
                   ' is added.
                   If rows.Count > 3000 Then Exit Sub
                   ' The path is built from local names joined with "/", starting at the root, for
                   ' example "Invoice/cac:" prefixes are dropped, giving
                   ' "Invoice/AccountingSupplierParty/Party".
                   Dim pth = If(path = "", n.LocalName, path & "/" & n.LocalName)
                   ' Attributes as name=value, comma-separated. Namespace declarations and xsi
                   ' attributes are left out.
                   Dim at = If(n.Attributes Is Nothing, "", String.Join(", ", n.Attributes.Cast(Of XmlAttribute).Where(
                            Function(a) a.Prefix <> "xmlns" AndAlso a.Name <> "xmlns" AndAlso a.Prefix <> "xsi").Select(Function(a) a.LocalName & "=" & a.Value)))
                   ' Only elements without element children show text. For a parent, InnerText
                   ' would repeat everything already shown under its children.
                   Dim txt = If(n.ChildNodes.Cast(Of XmlNode).Any(Function(c) c.NodeType = XmlNodeType.Element), "", n.InnerText.Trim)
                   ' Long text, such as embedded base64, is cut to 300 characters with an
                   ' ellipsis.
                   If txt.Length > 300 Then txt = txt.Substring(0, 300) & "…"
                   ' Elements with neither attributes nor text add no row, but their children are
                   ' still walked.
                   If at <> "" OrElse txt <> "" Then rows.Add({pth, at, txt})
                   For Each c As XmlNode In n.ChildNodes
                       If c.NodeType = XmlNodeType.Element Then walk(c, pth)
                   Next
               End Sub
        walk(root, "")
        ' With no rows, pGrid adds nothing, and the PDF holds only the title.
        pGrid("", {"Element", "Atribute", "Valoare"}, {35, 30, 35}, {False, False, False}, rows)
    End Sub
#End Region

#Region "transport"
    ''' <summary>Builds the e-Transport PDF into ms, and into the file path when it is not "".</summary>
    Public Function buildTransportPDF(ByVal path As String) As Boolean
        ' Title used for the PDF metadata and the error pages. renderTransport draws its own
        ' heading.
        Return build(path, "Declarație e-Transport", AddressOf renderTransport)
    End Function

    ''' <summary>
    ''' Labels for attribute local names. An attribute not listed here is shown under its raw name.
    ''' </summary>
    Private Shared ReadOnly trLabels As New Dictionary(Of String, String) From {
        {"codDeclarant", "Cod declarant"}, {"refDeclarant", "Referință declarant"}, {"declPostAvarie", "Declarație după avarie"},
        {"codTipOperatiune", "Tip operațiune"}, {"uit", "UIT"}, {"codTara", "Țara"}, {"cod", "Cod"}, {"denumire", "Denumire"},
        {"nrVehicul", "Nr. vehicul"}, {"nrRemorca1", "Nr. remorcă 1"}, {"nrRemorca2", "Nr. remorcă 2"},
        {"codTaraOrgTransport", "Țara organizatorului transportului"}, {"codOrgTransport", "Cod organizator transport"},
        {"denumireOrgTransport", "Organizator transport"}, {"codTaraTransportator", "Țara transportatorului"},
        {"codTransportator", "Cod transportator"}, {"denumireTransportator", "Transportator"}, {"dataTransport", "Data transportului"},
        {"codPtf", "Punct de trecere a frontierei"}, {"codBirouVamal", "Birou vamal"}, {"codJudet", "Județ"},
        {"denumireLocalitate", "Localitate"}, {"denumireStrada", "Strada"}, {"numar", "Număr"}, {"bloc", "Bloc"}, {"scara", "Scara"},
        {"etaj", "Etaj"}, {"apartament", "Apartament"}, {"codPostal", "Cod poștal"}, {"alteInfo", "Alte informații"},
        {"tipConfirmare", "Tip confirmare"}, {"observatii", "Observații"}, {"dataModificare", "Data modificării"}}

    ''' <summary>
    ''' Section titles for element names. renderTransport also uses them to name the declaration
    ''' kind after its first child.
    ''' </summary>
    Private Shared ReadOnly trSections As New Dictionary(Of String, String) From {
        {"notificare", "Notificare"}, {"confirmare", "Confirmare"}, {"stergere", "Ștergere"}, {"modifVehicul", "Modificare vehicul"},
        {"corectie", "Corecție"}, {"partenerComercial", "Partener comercial"}, {"dateTransport", "Date transport"},
        {"locStartTraseuRutier", "Loc de început al traseului rutier"}, {"locFinalTraseuRutier", "Loc de sfârșit al traseului rutier"}}

    ''' <summary>Attribute value with the code list text for the coded attributes.</summary>
    Private Function trValue(ByVal name As String, ByVal v As String) As String
        ' Coded attributes get their code list text. For example codTipOperatiune "30" gives "30 -
        ' TTN - Transport pe teritoriul național". Other attributes fall through to the raw value.
        Select Case name
            Case "codTipOperatiune" : Return lk(trt_d, trt_ro, v)
            Case "codTara", "codTaraOrgTransport", "codTaraTransportator" : Return lk(tar_d, tar_ro, v)
            Case "codPtf" : Return lk(ptf_d, ptf_ro, v)
            Case "codBirouVamal" : Return lk(bva_d, bva_ro, v)
            ' County codes here are the numeric e-Transport ones, so "12" gives "12 - Cluj", not
            ' the RO-xx suffix used for invoices.
            Case "codJudet" : Return lk(jud_t, jud_ro, v)
            Case "codScopOperatiune" : Return lk(cso_d, cso_ro, v)
            Case "codUnitateMasura" : Return lk(umt_d, umt_ro, v)
            Case "tipDocument" : Return lk(trd_d, trd_ro, v)
            Case "dataTransport", "dataDocument", "dataModificare" : Return dat(v)
            ' Only "D" is translated, to "Da". Any other value is shown as it is.
            Case "declPostAvarie" : Return If(v = "D", "Da", v)
            Case "tipConfirmare"
                ' Confirmation values other than 10, 20 and 30 leave this inner Select and are
                ' returned unchanged below.
                Select Case v
                    Case "10" : Return "10 - Confirmat"
                    Case "20" : Return "20 - Confirmat parțial"
                    Case "30" : Return "30 - Infirmat"
                End Select
        End Select
        Return v
    End Function

    ''' <summary>The element's attributes (and those of its childless-or-simple children) as rows.</summary>
    Private Function trAttrs(ByVal e As XmlNode) As kvl
        ' Rows are in attribute order. Each label comes from trLabels and each value from trValue.
        Dim r As New kvl
        If e.Attributes IsNot Nothing Then
            For Each a As XmlAttribute In e.Attributes
                ' Namespace declarations and schema-location attributes are skipped, so they never
                ' appear as fields.
                If a.Prefix = "xmlns" OrElse a.Name = "xmlns" OrElse a.Prefix = "xsi" Then Continue For
                r.Add(If(trLabels.ContainsKey(a.LocalName), trLabels(a.LocalName), a.LocalName), trValue(a.LocalName, a.Value))
            Next
        End If
        ' An element whose only child is non-blank text also adds a row, labelled with its own
        ' name.
        If e.ChildNodes.Count = 1 AndAlso e.FirstChild.NodeType = XmlNodeType.Text AndAlso e.InnerText.Trim <> "" Then
            r.Add(e.LocalName, e.InnerText.Trim)
        End If
        Return r
    End Function

    ''' <summary>
    ''' Missing attributes give "", so the goods and document rows can be built without checks.
    ''' </summary>
    Private Function attr(ByVal e As XmlNode, ByVal name As String) As String
        If e.Attributes Is Nothing OrElse e.Attributes(name) Is Nothing Then Return ""
        Return e.Attributes(name).Value
    End Function

    Private Sub renderTransport()
        Dim root = xd.DocumentElement
        ' Only a root named eTransport is rendered as a declaration. Any other XML gets the
        ' generic element list.
        If root.LocalName <> "eTransport" Then
            renderGeneric(root, "Document XML")
            Exit Sub
        End If
        Dim kids = root.ChildNodes.Cast(Of XmlNode).Where(Function(n) n.NodeType = XmlNodeType.Element).ToList
        ' The declaration kind comes from the first element child. For example a first child
        ' notificare gives the title "DECLARAȚIE e-TRANSPORT - NOTIFICARE".
        Dim kind = If(kids.Count > 0 AndAlso trSections.ContainsKey(kids(0).LocalName), " - " & trSections(kids(0).LocalName), "")
        pTitle("DECLARAȚIE e-TRANSPORT" & kind.ToUpper(roc))
        ' The UIT is printed in the title font so it stands out under the title.
        If myTr IsNot Nothing AndAlso myTr.recip_uit <> "" Then
            doc.Add(New itx.Paragraph("UIT: " & myTr.recip_uit, fT) With {.Alignment = itx.Element.ALIGN_CENTER, .SpacingAfter = 6})
        End If
        If myTr IsNot Nothing Then
            ' Upload block from the record. The date appears when there is either an index or a
            ' UIT, so a declaration known only by its UIT still shows when it was uploaded.
            pKV("", New kvl From {
                {"Index încărcare SPV", If(myTr.recip_id > 0, myTr.recip_id.ToString, "")},
                {"Data încărcării", If(myTr.recip_id > 0 OrElse myTr.recip_uit <> "", myTr.recip_data.toRomanianTime.ToString("dd.MM.yyyy HH:mm"), "")},
                {"Stare", myTr.stare_text},
                {"Declarant", myTr.firma}})
        End If
        ' Attributes of the root are the declarant's fields, shown under "Declarant".
        pKV("Declarant", trAttrs(root))
        ' Each top-level section renders itself and its nested sections in turn.
        For Each k In kids
            renderTrElement(k)
        Next
    End Sub

    ''' <summary>
    ''' Renders one section and, recursively, its nested sections. Order: own attributes, goods
    ''' table, other children in XML order, then transport documents and earlier notifications.
    ''' </summary>
    Private Sub renderTrElement(ByVal e As XmlNode)
        Dim title = If(trSections.ContainsKey(e.LocalName), trSections(e.LocalName), e.LocalName)
        ' Section title from trSections, or the raw element name when it is not listed.
        pKV(title, trAttrs(e))
        Dim kids = e.ChildNodes.Cast(Of XmlNode).Where(Function(n) n.NodeType = XmlNodeType.Element).ToList

        ' Goods.
        Dim goods = kids.Where(Function(n) n.LocalName = "bunuriTransportate").ToList
        ' Every bunuriTransportate child becomes one row, numbered from 1, followed by a TOTAL
        ' row.
        If goods.Count > 0 Then
            Dim rows As New List(Of String())
            Dim gn, gb, vl As Decimal
            Dim i = 0
            For Each g In goods
                i += 1
                Dim d As Decimal
                ' Only values that parse are added to the totals. A value that does not parse is
                ' still shown as it stands in its row but adds nothing. For example net weights
                ' 10.5 and 4.25 give a total of 14,75.
                If Decimal.TryParse(attr(g, "greutateNeta"), System.Globalization.NumberStyles.Number, inv, d) Then gn += d
                If Decimal.TryParse(attr(g, "greutateBruta"), System.Globalization.NumberStyles.Number, inv, d) Then gb += d
                If Decimal.TryParse(attr(g, "valoareLeiFaraTva"), System.Globalization.NumberStyles.Number, inv, d) Then vl += d
                ' Nine columns, matching the grid header. The name cell adds the declarant
                ' reference on its own line.
                rows.Add({i.ToString, attr(g, "codTarifar"),
                          join(Environment.NewLine, attr(g, "denumireMarfa"), If(attr(g, "refDeclarant") <> "", "Ref.: " & attr(g, "refDeclarant"), "")),
                          lk(cso_d, cso_ro, attr(g, "codScopOperatiune")), num(attr(g, "cantitate"), True),
                          lk(umt_d, umt_ro, attr(g, "codUnitateMasura"), False), num(attr(g, "greutateNeta")),
                          num(attr(g, "greutateBruta")), num(attr(g, "valoareLeiFaraTva"))})
            Next
            ' The totals fill the last three columns: net weight, gross weight and value without
            ' VAT.
            rows.Add({"", "", "TOTAL", "", "", "", gn.ToString("#,##0.00", roc), gb.ToString("#,##0.00", roc), vl.ToString("#,##0.00", roc)})
            pGrid("Bunuri transportate", {"Nr.", "Cod tarifar", "Denumire marfă", "Scop operațiune", "Cantitate", "U.M.", "Greutate netă (kg)", "Greutate brută (kg)", "Valoare fără TVA (lei)"},
                  {4, 9, 23, 14, 9, 9, 10, 10, 12}, {False, False, False, False, True, False, True, True, True}, rows)
        End If

        For Each k In kids
            Select Case k.LocalName
                ' Goods were rendered above. Documents and earlier notifications are rendered as
                ' grids after this loop, so here they are skipped.
                Case "bunuriTransportate", "documenteTransport", "notificareAnterioara"
                Case "locStartTraseuRutier", "locFinalTraseuRutier"
                    ' A route point and its child elements (at one level) are merged into a single
                    ' section, so the address parts appear under the start or end heading.
                    Dim r = trAttrs(k)
                    For Each l In k.ChildNodes.Cast(Of XmlNode).Where(Function(n) n.NodeType = XmlNodeType.Element)
                        r.AddRange(trAttrs(l))
                    Next
                    pKV(trSections(k.LocalName), r)
                Case Else
                    ' Children that contain elements are rendered recursively as their own
                    ' sections. Leaf children become one label/value section.
                    If k.ChildNodes.Cast(Of XmlNode).Any(Function(n) n.NodeType = XmlNodeType.Element) Then
                        renderTrElement(k)
                    Else
                        pKV(If(trSections.ContainsKey(k.LocalName), trSections(k.LocalName), k.LocalName), trAttrs(k))
                    End If
            End Select
        Next

        ' One row per documenteTransport child, with the type translated and the date formatted.
        ' The grid is left out when there are none.
        Dim docs = kids.Where(Function(n) n.LocalName = "documenteTransport").Select(
            Function(n) New String() {lk(trd_d, trd_ro, attr(n, "tipDocument")), attr(n, "numarDocument"), dat(attr(n, "dataDocument")), attr(n, "observatii")}).ToList
        pGrid("Documente de transport", {"Tip document", "Număr", "Data", "Observații"}, {25, 25, 15, 35}, {False, False, False, False}, docs)

        ' Earlier notifications referenced by UIT, as a grid that is left out when empty.
        Dim prev = kids.Where(Function(n) n.LocalName = "notificareAnterioara").Select(
            Function(n) New String() {attr(n, "uit"), attr(n, "refDeclarant"), attr(n, "observatii")}).ToList
        pGrid("Notificări anterioare", {"UIT", "Referință declarant", "Observații"}, {30, 30, 40}, {False, False, False}, prev)
    End Sub
#End Region
End Class
