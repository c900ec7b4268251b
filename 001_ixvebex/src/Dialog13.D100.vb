' Runs as a BackgroundWorker DoWork handler that creates zero-value D100 and D101 declaration XMLs
' for the selected companies, either for every month of a year or for one month. For each month it
' reads each company's obligation vector and the mode string to work out which obligation codes
' fall due, and for which reference month. It then drops codes already covered by D100/D101
' records stored in the de collection. The remaining codes become obligatie elements of one D100
' per company and month, except that codes 103, 104 and 105 in December each get a separate D101.
' Each XML is uploaded to GridFS before its de record is inserted, and the text left in each
' company's obs field says why nothing was generated.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    Private Sub generare_d100_bw(sender As Object, e As DoWorkEventArgs)
        ' The argument is read late-bound as an array: item 0 is the proces that gives the
        ' database, the treasury code table and the user name; item 1 is the period string; item 2
        ' is the mode string that chooses the due-date rules.
        Dim args As Object = e.Argument
        Dim prc As proces = args(0)
        Dim lunaStart As Integer = 1
        Dim lunaStop As Integer = 12
        ' The period is either "yyyy", which covers all twelve months, or "yyyy.MM", which has
        ' length 7 and covers a single month. For example "2023.04" gives lunaStart = lunaStop =
        ' 4.
        Dim an As String = args(1).substring(0, 4)
        ' nrGen counts generated documents across all companies and months. It is never reset, so
        ' the progress text at the end of each month shows the running total.
        Dim nrGen As Integer = 0
        If args(1).length = 7 Then
            lunaStart = Convert.ToInt32(args(1).substring(5, 2))
            lunaStop = lunaStart
        End If
        bgw.ReportProgress(0, New Object() {0, "Centralizare documente"})
        Dim bucket As New GridFSBucket(prc.db)
        Dim colDe As IMongoCollection(Of proces.oDe) = prc.db.GetCollection(Of proces.oDe)("de")
        For luna As Integer = lunaStart To lunaStop
            ' dataLuna is the first day of the processed month. For dataLuna 2023.06.01 the
            ' derived dates are decAnPrec 2022.12.01, lunaPrec 2023.05.01 and decAn 2023.12.01. In
            ' January, lunaPrec equals decAnPrec.
            Dim dataLuna As DateTime = DateTime.ParseExact(an & "." & luna.ToString("D2") & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
            Dim decAnPrec As New DateTime(dataLuna.AddYears(-1).Year, 12, 1)
            Dim lunaPrec As DateTime = dataLuna.AddMonths(-1)
            Dim decAn As New DateTime(dataLuna.Year, 12, 1)
            Dim idx As Integer = 0
            ' The progress percentage is idx / total * 100, rounded by CInt. For example, company
            ' 1 of 3 gives 33.
            Dim total As Integer = cfs.Count
            For Each kv As KeyValuePair(Of Long, proces.oCf) In cfs
                idx += 1
                Dim obs As String = ""
                ' A company is processed only if it is selected, its _id is below the fixed
                ' threshold, and its address, representative and representative function are all
                ' non-empty. Any other company goes to the explanatory branch further down.
                If sels.Contains(kv.Key) AndAlso kv.Value._id < 61917364224.0 AndAlso kv.Value.adresa <> "" AndAlso kv.Value.rep <> "" AndAlso kv.Value.repfun <> "" Then
                    bgw.ReportProgress(CInt(idx / total * 100), New Object() {0, kv.Value.firma})
                    ' This snapshot of nrGen lets the code tell, after this company's months are
                    ' done, whether any new document was created for it.
                    Dim nrGenFirma As Integer = nrGen
                    Dim luniObl As New SortedDictionary(Of String, List(Of String))
                    Dim decls As List(Of proces.oDe)
                    Dim nume As String = kv.Value.rep
                    Dim prenume As String = ""
                    ' The representative name is split on spaces. "A B C", with a one-letter
                    ' middle part, gives nume A and prenume C. "A Bb Cc" gives nume A and prenume
                    ' "Bb Cc". A single word stays whole in nume and leaves prenume empty.
                    Dim parti As New List(Of String)(nume.Split(" "c))
                    If parti.Count = 3 AndAlso parti(1).Length = 1 Then
                        nume = parti(0)
                        prenume = parti(2)
                    ElseIf parti.Count > 1 Then
                        nume = parti(0)
                        parti.RemoveAt(0)
                        prenume = String.Join(" ", parti)
                    End If
                    ' Only the first comma-separated phone number is written into the XML.
                    Dim telefon As String = kv.Value.tel.Split(","c)(0)
                    Dim email As String = kv.Value.emaildecl
                    If kv.Value.vector.Count > 0 Then
                        For Each vect As proces.oVect In kv.Value.vector
                            Dim deDeclarat As Boolean = False
                            ' dataRef is the month the obligation is declared for, and it defaults
                            ' to the processed month. The "termen în" mode moves it to the
                            ' previous month or to a December, while any other mode keeps it.
                            Dim dataRef As DateTime = dataLuna
                            If args(2) = "termen în" Then
                                ' For codes 120, 121 and 130: in June of 2022 through 2026 the
                                ' previous December is declared. Otherwise, except in January of
                                ' those years, the previous month is declared when its number is a
                                ' multiple of per. For example, April with per 3 checks March, 3
                                ' Mod 3 = 0, so 2023.03 is declared. per must be non-zero, or Mod
                                ' throws.
                                If Array.IndexOf(New String() {"120", "121", "130"}, vect.obe) >= 0 Then
                                    If dataLuna.Month = 6 AndAlso dataLuna.Year >= 2022 AndAlso dataLuna.Year <= 2026 Then
                                        dataRef = decAnPrec
                                        deDeclarat = True
                                    ElseIf (dataLuna.Month <> 1 OrElse dataLuna.Year < 2022 OrElse dataLuna.Year > 2026) AndAlso lunaPrec.Month Mod vect.per = 0 Then
                                        dataRef = lunaPrec
                                        deDeclarat = True
                                    End If
                                ElseIf Array.IndexOf(New String() {"100", "102", "103", "104", "105"}, vect.obe) >= 0 Then
                                    If dataLuna.Month = 6 AndAlso dataLuna.Year >= 2022 AndAlso dataLuna.Year <= 2026 Then
                                        dataRef = decAnPrec
                                        deDeclarat = True
                                    ElseIf dataLuna.Month >= 4 OrElse dataLuna.Year < 2022 OrElse dataLuna.Year > 2026 Then
                                        If vect.ter = dataLuna.Month Then
                                            dataRef = decAnPrec
                                            ' A term month of 12 can only match in December, so in
                                            ' that case the December of the current year, which is
                                            ' dataLuna itself, is declared instead of the previous
                                            ' one.
                                            If vect.ter = 12 Then
                                                dataRef = decAn
                                            End If
                                            deDeclarat = True
                                        ElseIf dataLuna.Month > 1 AndAlso lunaPrec.Month Mod vect.per = 0 Then
                                            dataRef = lunaPrec
                                            deDeclarat = True
                                        End If
                                    End If
                                ElseIf Array.IndexOf(New String() {"106", "150", "710", "614", "604", "605", "606", "608", "609", "617", "621", "620", "690", "612", "140", "631", "632", "633", "634", "635", "636", "637", "638", "639", "640", "641", "810", "750", "755", "756", "780", "781", "111", "211", "216", "212", "217", "213", "214", "215", "221", "222", "224", "225", "231", "232", "233", "238", "235", "236", "234", "237", "270", "226", "227", "945", "941", "942", "943", "944", "450", "455", "456", "758", "713", "712", "711", "701", "504", "536", "537", "535", "539", "538", "825", "116", "117", "706", "707", "228", "245", "246", "628", "244", "242", "243", "261", "275", "510", "251", "252", "253", "254", "255", "256", "257", "258", "259", "107", "127", "128", "754", "759", "541", "763", "626", "161", "766", "767", "108", "551", "552", "553", "708", "709", "162", "642"}, vect.obe) >= 0 Then
                                    If vect.ter = dataLuna.Month Then
                                        dataRef = decAnPrec
                                        deDeclarat = True
                                    ElseIf lunaPrec.Month Mod vect.per = 0 Then
                                        dataRef = lunaPrec
                                        deDeclarat = True
                                    End If
                                End If
                            ElseIf Array.IndexOf(New String() {"104", "100", "120", "102", "103", "105", "106", "150", "121", "710", "614", "604", "605", "606", "608", "609", "617", "621", "620", "690", "612", "140", "631", "632", "633", "634", "635", "636", "637", "638", "639", "640", "641", "810", "750", "755", "756", "780", "781", "111", "211", "216", "212", "217", "213", "214", "215", "221", "222", "224", "225", "231", "232", "233", "238", "235", "236", "234", "237", "270", "226", "227", "945", "941", "942", "943", "944", "450", "455", "456", "758", "713", "712", "711", "701", "504", "536", "537", "535", "539", "538", "825", "116", "117", "706", "707", "228", "245", "246", "628", "244", "242", "243", "261", "275", "510", "251", "252", "253", "254", "255", "256", "257", "258", "259", "130", "107", "127", "128", "754", "759", "541", "763", "626", "161", "766", "767", "108", "551", "552", "553", "708", "709", "162", "642"}, vect.obe) >= 0 AndAlso dataLuna.Month Mod vect.per = 0 Then
                                deDeclarat = True
                            End If
                            Dim lunaInc As String
                            ' lunaInc is the first month of the period ending at dataRef, and it
                            ' is used to test whether the vector entry was still active. With per
                            ' 3, dataRef 2023.03 gives 3 Mod 3 = 0 and lunaInc 2023.01. dataRef
                            ' 2023.05 gives a non-zero remainder, so lunaInc stays 2023.05.
                            If dataRef.Month Mod vect.per <> 0 Then
                                lunaInc = dataRef.ToString("yyyy.MM")
                            Else
                                lunaInc = dataRef.AddMonths(-vect.per + 1).ToString("yyyy.MM")
                            End If
                            Dim lunaRef As String = dataRef.ToString("yyyy.MM")
                            ' The yyyy.MM strings sort in date order, so plain string comparison
                            ' checks the active range. An empty luna_stop means the entry has no
                            ' end.
                            If deDeclarat AndAlso vect.luna_start <= lunaRef AndAlso (vect.luna_stop >= lunaInc Or vect.luna_stop = "") Then
                                ' luniObl is sorted by its yyyy.MM key, so the due months of one
                                ' company are handled in chronological order, each with its list
                                ' of obligation codes.
                                If Not luniObl.ContainsKey(lunaRef) Then
                                    luniObl.Add(lunaRef, New List(Of String))
                                End If
                                luniObl(lunaRef).Add(vect.obe)
                            End If
                        Next
                        If luniObl.Count > 0 Then
                            For Each kvLuna As KeyValuePair(Of String, List(Of String)) In luniObl
                                Dim dataDecl As DateTime = DateTime.ParseExact(kvLuna.Key & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
                                ' deGenerat starts as a copy of the due codes. Codes that existing
                                ' declarations already cover are removed from it, and whatever is
                                ' left is generated.
                                Dim deGenerat As New List(Of String)
                                For Each obCod As String In kvLuna.Value
                                    deGenerat.Add(obCod)
                                Next
                                ' This finds the stored D100 and D101 records for this company and
                                ' reference month, including ones created earlier in this same
                                ' run.
                                decls = colDe.Find(Builders(Of proces.oDe).Filter.And(Builders(Of proces.oDe).Filter.Eq(Of Long)("cui", kv.Value._id), Builders(Of proces.oDe).Filter.Eq(Of String)("luna", kvLuna.Key), Builders(Of proces.oDe).Filter.In(Of String)("tip", New String() {"D100", "D101"}))).ToList()
                                For Each decl As proces.oDe In decls
                                    For Each plata As proces.oPlata In decl.plati
                                        Dim oblig As String = plata.oblig
                                        If Not kvLuna.Value.Contains(oblig) Then
                                            ' A stored payment with code 101 to 107, compared as a
                                            ' three-character string, counts as covering the
                                            ' grouped code 100 when 100 is due and the exact code
                                            ' is not. Codes 121 to 127 cover 120 in the same way.
                                            If plata.oblig >= "101" AndAlso plata.oblig <= "107" AndAlso kvLuna.Value.Contains("100") Then
                                                oblig = "100"
                                            End If
                                            If plata.oblig >= "121" AndAlso plata.oblig <= "127" AndAlso kvLuna.Value.Contains("120") Then
                                                oblig = "120"
                                            End If
                                        End If
                                        If kvLuna.Value.Contains(oblig) Then
                                            deGenerat.Remove(oblig)
                                        End If
                                    Next
                                Next
                                ' A D100 XML is started only when something is left to declare. It
                                ' is written into memory so it can be uploaded afterwards.
                                If deGenerat.Count > 0 Then
                                    Dim ms As New MemoryStream()
                                    Dim xw As New XmlTextWriter(ms, Encoding.UTF8)
                                    xw.Formatting = Formatting.Indented
                                    xw.WriteStartDocument()
                                    ' The root element is written with an empty namespace, and the
                                    ' xmlns and xsi attributes are added by hand as ordinary
                                    ' attributes.
                                    xw.WriteStartElement("declaratie100", "")
                                    xw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                                    xw.WriteAttributeString("xmlns", "mfp:anaf:dgti:d100:declaratie:v2")
                                    xw.WriteAttributeString("luna", kvLuna.Key.Substring(5, 2))
                                    xw.WriteAttributeString("an", kvLuna.Key.Substring(0, 4))
                                    xw.WriteAttributeString("d_anulare", "0")
                                    xw.WriteAttributeString("d_succ", "0")
                                    xw.WriteAttributeString("d_dizolv", "0")
                                    xw.WriteAttributeString("nume_declar", nume)
                                    xw.WriteAttributeString("prenume_declar", prenume)
                                    xw.WriteAttributeString("functie_declar", kv.Value.repfun)
                                    xw.WriteAttributeString("cui", CStr(kv.Value._id))
                                    xw.WriteAttributeString("den", kv.Value.firma)
                                    xw.WriteAttributeString("adresa", kv.Value.adresa)
                                    If telefon <> "" Then
                                        xw.WriteAttributeString("telefon", telefon)
                                    End If
                                    If email <> "" Then
                                        xw.WriteAttributeString("mail", email)
                                    End If
                                    xw.WriteAttributeString("totalPlata_A", "0")
                                    xw.WriteAttributeString("xsi:schemaLocation", "mfp:anaf:dgti:d100:declaratie:v2 D100.xsd")
                                    ' The D100 record is built before its obligations are known.
                                    ' It is saved further down only if at least one obligatie was
                                    ' added to it, because December codes 103 to 105 are routed to
                                    ' separate D101 documents.
                                    Dim declD100 As New proces.oDe With {._id = ObjectId.GenerateNewId(), .tip = "D100", .cui = kv.Value._id, .firma = kv.Value.firma, .luna = kvLuna.Key, .soft = "J", .stare_tip = 1, .stare_text = "Așteaptă semnarea", .time_stop = DateTime.Now.AddDays(1), .usn = prc.myUsername}
                                    For Each ob As String In deGenerat
                                        Dim codObl As String = ob
                                        Dim codBug As String = "5503XXXXXX"
                                        ' The grouped codes 100 and 120 are written as 103 and
                                        ' 121, and the treasury table is looked up under the
                                        ' mapped code. When the table has no entry, the fixed
                                        ' placeholder budget code is kept.
                                        Select Case codObl
                                            Case "100"
                                                codObl = "103"
                                            Case "120"
                                                codObl = "121"
                                        End Select
                                        If prc.trez_obl.ContainsKey(codObl) Then
                                            codBug = prc.trez_obl(codObl).cod
                                        End If
                                        ' In December, codes 103, 104 and 105 are declared on
                                        ' their own D101 covering the whole year. Each gets its
                                        ' own stream, XML, upload and de record, and nothing is
                                        ' added to the D100.
                                        If Array.IndexOf(New String() {"103", "104", "105"}, codObl) >= 0 AndAlso kvLuna.Key.Substring(5, 2) = "12" Then
                                            Dim ms101 As New MemoryStream()
                                            Dim xw101 As New XmlTextWriter(ms101, Encoding.UTF8)
                                            xw101.Formatting = Formatting.Indented
                                            xw101.WriteStartDocument()
                                            xw101.WriteStartElement("declaratie101", "")
                                            xw101.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                                            xw101.WriteAttributeString("xmlns", "mfp:anaf:dgti:d101:declaratie:v9")
                                            xw101.WriteAttributeString("d_rec", "0")
                                            xw101.WriteAttributeString("d_reg", "0")
                                            xw101.WriteAttributeString("d_reglem", "0")
                                            xw101.WriteAttributeString("d_anulare", "0")
                                            xw101.WriteAttributeString("d_succ", "0")
                                            xw101.WriteAttributeString("cod_obligatie", codObl)
                                            xw101.WriteAttributeString("luna_i", "01")
                                            xw101.WriteAttributeString("an_i", kvLuna.Key.Substring(0, 4))
                                            xw101.WriteAttributeString("luna", "12")
                                            xw101.WriteAttributeString("an", kvLuna.Key.Substring(0, 4))
                                            xw101.WriteAttributeString("d_alte", "0")
                                            xw101.WriteAttributeString("Data_I", "01.01." & kvLuna.Key.Substring(0, 4))
                                            xw101.WriteAttributeString("Data_S", "31.12." & kvLuna.Key.Substring(0, 4))
                                            ' scadenta is built in yyMMdd form from the following
                                            ' year: its month is 06 when the declared year is 2021
                                            ' through 2025 and 03 otherwise, and its day is always
                                            ' 25. For 2023.12 this gives "240625".
                                            Dim scad As String = dataDecl.AddYears(1).ToString("yy")
                                            If kvLuna.Key.Substring(0, 4) >= "2021" AndAlso kvLuna.Key.Substring(0, 4) <= "2025" Then
                                                scad &= "06"
                                            Else
                                                scad &= "03"
                                            End If
                                            scad &= "25"
                                            xw101.WriteAttributeString("scadenta", scad)
                                            xw101.WriteAttributeString("cod_bug", codBug)
                                            ' nr_evid is a digit string followed by the two-digit
                                            ' sum of its digits modulo 100. For code 103 and key
                                            ' 2023.12 the base is "111030112232406250000", whose
                                            ' digits sum to 34, so "34" is appended.
                                            Dim nrEvid As String = "11" & codObl & "01" & kvLuna.Key.Substring(5, 2) & kvLuna.Key.Substring(2, 2) & scad & "0000"
                                            Dim suma As Integer = 0
                                            For Each cifra As Char In nrEvid
                                                suma += Integer.Parse(CStr(cifra))
                                            Next
                                            nrEvid = nrEvid & (suma Mod 100).ToString("00")
                                            xw101.WriteAttributeString("nr_evid", nrEvid)
                                            xw101.WriteAttributeString("totalPlata_A", "0")
                                            xw101.WriteAttributeString("nume_declar", nume)
                                            xw101.WriteAttributeString("prenume_declar", prenume)
                                            xw101.WriteAttributeString("functie_declar", kv.Value.repfun)
                                            xw101.WriteAttributeString("cif", CStr(kv.Value._id))
                                            xw101.WriteAttributeString("caen", CStr(kv.Value.caen))
                                            xw101.WriteAttributeString("denumire", kv.Value.firma)
                                            xw101.WriteAttributeString("adresa", kv.Value.adresa)
                                            If telefon <> "" Then
                                                xw101.WriteAttributeString("telefon", telefon)
                                            End If
                                            If email <> "" Then
                                                xw101.WriteAttributeString("email", email)
                                            End If
                                            xw101.WriteAttributeString("xsi:schemaLocation", "mfp:anaf:dgti:d101:declaratie:v9 D101.xsd")
                                            xw101.WriteEndDocument()
                                            xw101.Flush()
                                            ' The writer is flushed and the stream is rewound
                                            ' first, so the GridFS upload reads the whole XML from
                                            ' the start and not from the end of the stream.
                                            ms101.Position = 0
                                            Dim decl101 As New proces.oDe With {._id = ObjectId.GenerateNewId(), .tip = "D101", .cui = kv.Value._id, .firma = kv.Value.firma, .luna = kvLuna.Key, .soft = "J", .stare_tip = 1, .stare_text = "Așteaptă semnarea", .time_stop = DateTime.Now.AddDays(1), .usn = prc.myUsername}
                                            decl101.plati.Add(New proces.oPlata With {.cui = kv.Value._id, .buget = codBug, .oblig = codObl, .val = 0})
                                            ' The GridFS file is uploaded before the record is
                                            ' inserted, so the stored record already carries the
                                            ' id of its XML file.
                                            decl101.file_XML = bucket.UploadFromStream(decl101._id.ToString() & "_decl.xml", ms101)
                                            colDe.InsertOne(decl101)
                                            ms101.Close()
                                            ' Each D101 counts as one generated document, whether
                                            ' or not a D100 is also saved for the same month.
                                            nrGen += 1
                                        Else
                                            xw.WriteStartElement("obligatie", "")
                                            ' The obligation falls due on the 25th of the month
                                            ' after the declared month. For codes 121 and 130 in
                                            ' December of 2021 through 2025 it falls due six
                                            ' months later, so 2023.12 gives 25.06.2024.
                                            Dim dataScad As DateTime = dataDecl.AddMonths(1)
                                            If (codObl = "121" Or codObl = "130") AndAlso kvLuna.Key.Substring(0, 4) >= "2021" AndAlso kvLuna.Key.Substring(0, 4) <= "2025" AndAlso kvLuna.Key.Substring(5, 2) = "12" Then
                                                dataScad = dataDecl.AddMonths(6)
                                            End If
                                            ' This nr_evid uses prefix 10 and includes the due
                                            ' month as MMyy, then appends the same digit-sum
                                            ' check. Code 121 for 2023.12 gives the base
                                            ' "101210112232506240000", whose digits sum to 33, so
                                            ' "33" is appended.
                                            Dim nrEvid2 As String = "10" & codObl & "01" & kvLuna.Key.Substring(5, 2) & kvLuna.Key.Substring(2, 2) & "25" & dataScad.ToString("MMyy") & "0000"
                                            Dim suma2 As Integer = 0
                                            For Each cifra As Char In nrEvid2
                                                suma2 += Integer.Parse(CStr(cifra))
                                            Next
                                            nrEvid2 &= (suma2 Mod 100).ToString("00")
                                            xw.WriteAttributeString("cod_oblig", codObl)
                                            xw.WriteAttributeString("cod_bugetar", codBug)
                                            xw.WriteAttributeString("scadenta", "25." & dataScad.ToString("MM.yyyy"))
                                            xw.WriteAttributeString("nr_evid", nrEvid2)
                                            xw.WriteAttributeString("suma_dat", "0")
                                            xw.WriteAttributeString("suma_ded", "0")
                                            ' Some amount attributes are written only for declared
                                            ' months in fixed yyyy.MM ranges, again compared as
                                            ' strings.
                                            If kvLuna.Key >= "2020.12" AndAlso kvLuna.Key < "2024.01" Then
                                                xw.WriteAttributeString("suma_spons", "0")
                                                xw.WriteAttributeString("suma_AMEF", "0")
                                            End If
                                            If kvLuna.Key >= "2020.03" AndAlso kvLuna.Key < "2022.01" Then
                                                xw.WriteAttributeString("suma_bonif", "0")
                                            End If
                                            If kvLuna.Key >= "2021.12" Then
                                                xw.WriteAttributeString("suma_redu", "0")
                                            End If
                                            xw.WriteAttributeString("suma_plata", "0")
                                            xw.WriteAttributeString("suma_rest", "0")
                                            If codObl = "121" Then
                                                Dim cota As String = "1"
                                                ' For code 121, the rate is 3 from 2024 on for
                                                ' companies whose caen value is in the list, and 1
                                                ' in every other case.
                                                If kvLuna.Key.Substring(0, 4) >= "2024" AndAlso Array.IndexOf(New Integer() {5821, 5829, 6201, 6209, 5510, 5520, 5530, 5590, 5610, 5621, 5629, 5630, 6910, 8621, 8622, 8623, 8690}, kv.Value.caen) >= 0 Then
                                                    cota = "3"
                                                End If
                                                xw.WriteAttributeString("cota", cota)
                                            End If
                                            xw.WriteEndElement()
                                            ' Each obligatie written into the XML also gets a
                                            ' matching zero-value payment on the D100 record.
                                            ' Later runs use these payments to find codes that are
                                            ' already declared.
                                            declD100.plati.Add(New proces.oPlata With {.cui = kv.Value._id, .buget = codBug, .oblig = codObl, .val = 0})
                                        End If
                                    Next
                                    xw.WriteEndElement()
                                    xw.WriteEndDocument()
                                    xw.Flush()
                                    ' If every remaining code went to a D101, the finished D100
                                    ' XML is thrown away without being uploaded or stored.
                                    If declD100.plati.Count > 0 Then
                                        ms.Position = 0
                                        declD100.file_XML = bucket.UploadFromStream(declD100._id.ToString() & "_decl.xml", ms)
                                        colDe.InsertOne(declD100)
                                        nrGen += 1
                                    End If
                                    ' The memory stream is closed whether or not its D100 was
                                    ' uploaded.
                                    ms.Close()
                                End If
                            Next
                            ' When none of this company's due months produced a new document, the
                            ' observation says that all obligations were already declared.
                            If nrGen = nrGenFirma Then
                                obs &= "Toate obligațiile au fost declarate" & Environment.NewLine
                            End If
                        Else
                            obs &= "Nu există obligații de declarat" & Environment.NewLine
                        End If
                    Else
                        obs &= "Vectorul nu este definit" & Environment.NewLine
                    End If
                Else
                    ' These messages list every reason that applies. A company that meets all the
                    ' field checks but is not selected is left with an empty observation.
                    If kv.Value._id > 61917364224.0 Then
                        obs &= "Nu este o persoană juridică" & Environment.NewLine
                    End If
                    If kv.Value.adresa = "" Then
                        obs &= "Adresa nu este definită" & Environment.NewLine
                    End If
                    If kv.Value.rep = "" Then
                        obs &= "Reprezentantul nu este definit" & Environment.NewLine
                    End If
                    If kv.Value.repfun = "" Then
                        obs &= "Funcția reprezentantului nu este definită" & Environment.NewLine
                    End If
                End If
                ' obs is rebuilt for each month, so after a whole-year run each company keeps the
                ' observation from the last month processed.
                kv.Value.obs = obs
            Next
            bgw.ReportProgress(100, New Object() {0, CStr(nrGen) & " declarații generate"})
        Next
    End Sub
End Class
