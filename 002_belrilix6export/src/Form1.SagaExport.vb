Imports System.Xml.Serialization
Imports MongoDB
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.Builders
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports System.Web.HttpUtility
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs on the background worker and first groups the selected month's Z reports by device and
    ''' Z number. It then either deletes the matching SAGA documents (argument "DEL") or checks SAGA
    ''' reference data and writes outgoing documents, ledger entries and payments. e.Result is a
    ''' two-element array: {"", ""} on success, {"E", message} on a blocking error, or {"I",
    ''' message} when some payments were skipped.
    ''' </summary>
    Private Sub export_saga_bw(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim conn
        Dim rdr = Nothing
        Dim cont_inctot As String = ""
        ' Default result for success; every early exit below overwrites it with an "E" pair before
        ' leaving.
        e.Result = {"", ""}
        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Conectare la SAGA"})
        ' The checks below treat a String result as an error message and Nothing as a failed
        ' connection, so no query runs on either.
        conn = sagaconn("")
        If TypeOf conn Is String Then
            e.Result = {"E", conn.ToString}
            Exit Sub
        End If
        If IsNothing(conn) Then
            e.Result = {"E", "Conexiune eșuată la baza de date SAGA"}
            Exit Sub
        End If
        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Calcul"})
        ' Sorted by device id, so devices and their Z reports are handled in key order; the nested
        ' zets, incasari and iesiri collections accumulate totals per Z report.
        Dim amefs As New SortedDictionary(Of String, oAmef_saga)
        ' Same filter as the grid refresh: this firm's receipts with nrB above myZzero, dated from
        ' selLuna up to but not including selendLuna.
        Dim rzs As List(Of Receipt) = Database.GetCollection(Of Receipt)("rz").Find(Builders(Of Receipt).Filter.And(
                                                                  Builders(Of Receipt).Filter.Eq(Of Long)("cui", _currentFirm.Id),
                                                                  Builders(Of Receipt).Filter.Gt(Of Integer)("nrB", myZzero),
                                                                  Builders(Of Receipt).Filter.Gte(Of DateTime)("data", selLuna),
                                                                  Builders(Of Receipt).Filter.Lt(Of DateTime)("data", selendLuna)
                                                                  )).ToList
        ' nre counts distinct device and Z number pairs and later serves as the denominator of the
        ' export progress percentage.
        Dim nre As Integer = 0
        ' ccn collects names that fail a lookup, comma separated; it is never cleared, so an entry
        ' from an earlier check also stops every later check.
        Dim ccn As String = ""
        Dim conts_fct As New List(Of String)
        ' Maps the sale types used in post-sale mode to the account written in ies_det; a Quotas
        ' value that is not a key here is rejected before export.
        Dim conts_tps As New Dictionary(Of String, String)
        conts_tps.Add("Nedefinit", "007")
        conts_tps.Add("Marfuri", "707")
        conts_tps.Add("Produse finite", "701")
        conts_tps.Add("Ambalaje", "708")
        conts_tps.Add("Produse reziduale", "703")
        conts_tps.Add("Semifabricate", "702")
        conts_tps.Add("Discount financiar iesiri", "667")
        conts_tps.Add("Servicii vandute", "704")
        conts_tps.Add("Discount comercial iesiri", "709")

        ' cont_inctot gathers "payment-device" pairs whose payment type has no account; they do
        ' not stop the run but produce the "I" result at the end.
        cont_inctot = ""
        For Each rz As Receipt In rzs
            ' A receipt from a device the firm does not know aborts the whole run, while receipts
            ' of known but unselected devices are only skipped.
            If _currentFirm.amefs.ContainsKey(rz.Nui) Then
                If _currentFirm.amefs(rz.Nui).IsSelected Then
                    If Not amefs.ContainsKey(rz.Nui) Then
                        amefs.Add(rz.Nui, New oAmef_saga)
                    End If
                    If Not amefs(rz.Nui).zets.ContainsKey(rz.ZNumber) Then
                        ' The Z report's date comes from the first receipt seen for it, stored as
                        ' yyyy-MM-dd, the form used inside the {d '...'} date literals of the SQL
                        ' below.
                        amefs(rz.Nui).zets.Add(rz.ZNumber, New oZet_saga With {.data = rz.data_RO.ToString("yyyy-MM-dd")})
                        nre += 1
                    End If
                    amefs(rz.Nui).acti = _currentFirm.amefs(rz.Nui).Activity
                    ' Receipts with the same device and Z number add into one entry, so
                    ' ReceiptCount and the totals below are sums.
                    amefs(rz.Nui).zets(rz.ZNumber).ReceiptCount += rz.ReceiptCount
                    For Each pl As KeyValuePair(Of String, Decimal) In rz.PaymentLines
                        Dim cti As String = ""
                        ' In post-sale mode each payment line gets one of two fixed account
                        ' strings, chosen only by whether the payment type is 3; otherwise the
                        ' device's PaymentAccounts mapping decides.
                        If IsPostSale Then
                            If pl.Key = 3 Then
                                cti = "0000000000000001"
                            Else
                                cti = "0000000000000002"
                            End If
                        Else
                            If _currentFirm.amefs(rz.Nui).PaymentAccounts.ContainsKey(pl.Key) Then
                                cti = _currentFirm.amefs(rz.Nui).PaymentAccounts(pl.Key)
                            Else
                                ' The key is used as a 1-based index into afis_incas, so type "2"
                                ' reads afis_incas(1); the Contains test on the joined text keeps
                                ' each pair listed once.
                                If Not cont_inctot.Contains(afis_incas(pl.Key - 1) & "-" & rz.Nui) Then
                                    cont_inctot += afis_incas(pl.Key - 1) & "-" & rz.Nui & ", "
                                End If
                            End If
                        End If
                        ' An empty cti means the payment type had no account, so its amount stays
                        ' out of incasari and is never exported.
                        If cti <> "" Then
                            If Not amefs(rz.Nui).zets(rz.ZNumber).incasari.ContainsKey(pl.Key) Then
                                amefs(rz.Nui).zets(rz.ZNumber).incasari.Add(pl.Key, New oInc_saga With {.cont = cti})
                            End If
                            ' Lines of one payment type add up across receipts: two receipts
                            ' paying 10.00 and 15.50 in type 1 give a single incasari entry of
                            ' 25.50.
                            amefs(rz.Nui).zets(rz.ZNumber).incasari(pl.Key).total += pl.Value
                        End If
                    Next
                    For Each cz As KeyValuePair(Of String, ReceiptLine) In rz.coteZ
                        Dim cts As String = ""
                        ' A VAT rate without a sales account is fatal outside post-sale mode; in
                        ' post-sale mode it falls back to the "Nedefinit" type, which conts_tps
                        ' maps.
                        If _currentFirm.amefs(rz.Nui).Quotas.ContainsKey(cz.Key) Then
                            cts = _currentFirm.amefs(rz.Nui).Quotas(cz.Key)
                        ElseIf IsPostSale Then
                            cts = "Nedefinit"
                        Else
                            e.Result = {"E", "Contul vânzări cu TVA " & cz.Key & "% nedefinit în BelriLix pentru AMEF " & rz.Nui}
                            conn.Close()
                            Exit Sub
                        End If
                        If cts <> "" Then
                            If Not amefs(rz.Nui).zets(rz.ZNumber).iesiri.ContainsKey(cz.Key) Then
                                amefs(rz.Nui).zets(rz.ZNumber).iesiri.Add(cz.Key, New oIes_saga)
                            End If
                            ' The account is set again on each receipt, but every receipt of a
                            ' device reads the same Quotas entry for the rate.
                            amefs(rz.Nui).zets(rz.ZNumber).iesiri(cz.Key).cont = cts
                            amefs(rz.Nui).zets(rz.ZNumber).iesiri(cz.Key).total += cz.Value.valOp
                            amefs(rz.Nui).zets(rz.ZNumber).iesiri(cz.Key).Vat += cz.Value.Vat
                            ' The Z report's total and Vat sum over all rates, so total minus Vat
                            ' later gives the taxable base written to iesiri.
                            amefs(rz.Nui).zets(rz.ZNumber).total += cz.Value.valOp
                            amefs(rz.Nui).zets(rz.ZNumber).Vat += cz.Value.Vat
                        End If
                    Next
                End If
            Else
                e.Result = {"E", "AMEF " & rz.Nui & " nedefinit în BelriLix"}
                conn.Close()
                Exit Sub
            End If
        Next
        ' Deletion removes, for each collected Z report, the iesiri rows with the same document
        ' number and date, together with their detail rows, invoice notes and ledger entries.
        If e.Argument = "DEL" Then
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Ștergere"})
            For Each amef As KeyValuePair(Of String, oAmef_saga) In amefs
                For Each zet As KeyValuePair(Of String, oZet_saga) In amef.Value.zets
                    Dim pch_ndp As String = ""
                    ' With ZWithNui the number is "Z<number>-<device>", otherwise "Z" plus the Z
                    ' number parsed as an integer, so "0042" gives "Z42" and a non-numeric key
                    ' gives "Z0"; export builds the number the same way, so deletes find what
                    ' export wrote.
                    If _currentFirm.ZWithNui Then
                        pch_ndp = "Z" & zet.Key & "-" & amef.Key
                    Else
                        Dim xx As Integer = 0
                        Integer.TryParse(zet.Key, xx)
                        pch_ndp = "Z" & xx.ToString
                    End If
                    rdr = DbQuery("SELECT id_iesire FROM iesiri WHERE nr_iesire='" & pch_ndp & "' AND data={d '" & zet.Value.data & "'}", conn)
                    Dim id As Object
                    ' ies_det and note_facturi are keyed by the iesiri id, so they are removed per
                    ' id before the iesiri row itself goes.
                    While rdr.Read
                        id = rdr("id_iesire")
                        DbExecute("DELETE FROM ies_det WHERE id_iesire=" & id, conn)
                        DbExecute("DELETE FROM note_facturi WHERE id_factura=" & id, conn)
                    End While
                    DbExecute("DELETE FROM registru WHERE ndp='" & pch_ndp & "' AND data={d '" & zet.Value.data & "'}", conn)
                    DbExecute("DELETE FROM iesiri WHERE nr_iesire='" & pch_ndp & "' AND data={d '" & zet.Value.data & "'}", conn)
                    _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Șters " & pch_ndp})
                Next
            Next
            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, "Gata"})
        Else
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Conturi"})
            ' Resolves each selected device's client to a SAGA analytic by code, name or analytic;
            ' a value found nowhere in clienti must at least exist in conturi, otherwise it is
            ' reported.
            For Each amef As KeyValuePair(Of String, oAmef) In _currentFirm.amefs
                If amef.Value.IsSelected AndAlso amef.Value.client <> "" Then
                    rdr = DbQuery("SELECT analitic FROM clienti WHERE cod=? OR denumire=? OR analitic =?", conn, amef.Value.client, amef.Value.client, amef.Value.client)
                    If rdr.Read Then
                        ' The resolved analytic is written back into the firm's device settings,
                        ' which the later client steps read.
                        amef.Value.client = rdr("analitic").Trim
                    Else
                        rdr = DbQuery("SELECT COUNT(cont) As tot FROM conturi WHERE cont =?", conn, amef.Value.client)
                        If rdr.Read Then
                            If rdr("tot") = 0 Then
                                ccn += amef.Value.client & ", "
                            End If
                        End If
                    End If
                End If
            Next
            If ccn <> "" Then
                e.Result = {"E", "Clienții " & ccn & "nu sunt definiți în SAGA"}
                ' rdr is set here, because ccn can only be non-empty after the loop above ran a
                ' query.
                rdr.Close()
                conn.Close()
                Exit Sub
            End If
            ' Post-sale mode only checks that each rate's sale type is a conts_tps key; otherwise
            ' every sales, payment and client account must exist in conturi.
            If IsPostSale Then
                For Each amef As KeyValuePair(Of String, oAmef) In _currentFirm.amefs
                    If amef.Value.IsSelected Then
                        For Each ctc As Integer In afis_cotas
                            If amef.Value.Quotas.ContainsKey(ctc) Then
                                If Not conts_tps.ContainsKey(amef.Value.Quotas(ctc)) Then
                                    ccn += amef.Value.Quotas(ctc) & ", "
                                End If
                            End If
                        Next
                    End If
                Next
                If ccn <> "" Then
                    e.Result = {"E", "Tipurile " & ccn & "nu sunt definite în SAGA PS"}
                    If rdr IsNot Nothing Then rdr.Close()
                    conn.Close()
                    Exit Sub
                End If
            Else
                For Each amef As KeyValuePair(Of String, oAmef) In _currentFirm.amefs
                    If amef.Value.IsSelected Then
                        For Each ctc As Integer In afis_cotas
                            If amef.Value.Quotas.ContainsKey(ctc) Then
                                If Not conts_fct.Contains(amef.Value.Quotas(ctc)) Then
                                    conts_fct.Add(amef.Value.Quotas(ctc))
                                End If
                            End If
                        Next
                        ' Payment types 1 to 9 are checked, matching the nine ampl columns of the
                        ' grid.
                        For p As Integer = 1 To 9
                            If amef.Value.PaymentAccounts.ContainsKey(p) Then
                                If Not conts_fct.Contains(amef.Value.PaymentAccounts(p)) Then
                                    conts_fct.Add(amef.Value.PaymentAccounts(p))
                                End If
                            End If
                        Next
                        ' Inside this branch IsPostSale is already false, so only the client
                        ' conditions decide.
                        If Not IsPostSale AndAlso amef.Value.client <> "" AndAlso Not conts_fct.Contains(amef.Value.client) Then
                            conts_fct.Add(amef.Value.client)
                        End If
                    End If
                Next
                For Each ctf As String In conts_fct
                    rdr = DbQuery("SELECT COUNT(cont) As tot FROM conturi WHERE cont =?", conn, ctf)
                    If rdr.Read Then
                        If rdr("tot") = 0 Then
                            ccn += ctf & ", "
                        End If
                    End If
                Next
                If ccn <> "" Then
                    e.Result = {"E", "Conturile " & ccn & "nu sunt definite în SAGA C"}
                    rdr.Close()
                    conn.Close()
                    Exit Sub
                End If
            End If
            ' Activities are checked across all the firm's devices, selected or not, against
            ' bug_categorii.
            conts_fct = New List(Of String)
            For Each amef In _currentFirm.amefs
                If amef.Value.Activity <> "" AndAlso Not conts_fct.Contains(amef.Value.Activity) Then
                    conts_fct.Add(amef.Value.Activity)
                End If
            Next
            For Each ctf As String In conts_fct
                rdr = DbQuery("SELECT COUNT(cod) As tot FROM bug_categorii WHERE cod =?", conn, ctf)
                If rdr.Read Then
                    If rdr("tot") = 0 Then
                        ccn += ctf & ", "
                    End If
                End If
            Next
            If ccn <> "" Then
                e.Result = {"E", "Activitățile " & ccn & "nu sunt definite în SAGA"}
                rdr.Close()
                conn.Close()
                Exit Sub
            End If
            ' The warehouse setting may hold the SAGA code or the name; a match by name replaces
            ' it with the real code. A non-empty setting matching neither leaves gest_denumire
            ' empty and is reported.
            For Each amef As KeyValuePair(Of String, oAmef_saga) In amefs
                amef.Value.gest_cod = _currentFirm.amefs(amef.Key).WarehouseCode
                If amef.Value.gest_cod <> "" Then
                    rdr = DbQuery("SELECT denumire FROM gestiuni WHERE cod=?", conn, amef.Value.gest_cod)
                    If rdr.Read Then
                        amef.Value.gest_denumire = rdr("denumire").Trim
                    Else
                        rdr = DbQuery("SELECT cod,denumire FROM gestiuni WHERE denumire=?", conn, amef.Value.gest_cod)
                        If rdr.Read Then
                            amef.Value.gest_cod = rdr("cod").Trim
                            amef.Value.gest_denumire = rdr("denumire").Trim
                        End If
                    End If
                    If amef.Value.gest_denumire = "" Then
                        ccn += amef.Value.gest_cod & ", "
                    End If
                End If
            Next
            If ccn <> "" Then
                e.Result = {"E", "Gestiunile " & ccn & "nu sunt definite în SAGA"}
                rdr.Close()
                conn.Close()
                Exit Sub
            End If
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Client PF"})
            ' The client is looked up by analytic in clienti first; if the analytic exists only as
            ' a conturi account, the client gets no code and the name "PERSOANE FIZICE".
            For Each amef As KeyValuePair(Of String, oAmef_saga) In amefs
                amef.Value.client_analitic = _currentFirm.amefs(amef.Key).client
                If amef.Value.client_analitic <> "" Then
                    rdr = DbQuery("SELECT cod,denumire FROM clienti WHERE analitic=?", conn, amef.Value.client_analitic)
                    If rdr.Read Then
                        amef.Value.client_cod = rdr("cod").Trim
                        amef.Value.client_denumire = rdr("denumire").Trim
                    Else
                        rdr = DbQuery("SELECT denumire FROM conturi WHERE cont=?", conn, amef.Value.client_analitic)
                        If rdr.Read Then
                            amef.Value.client_cod = ""
                            amef.Value.client_denumire = "PERSOANE FIZICE"
                        End If
                    End If
                End If
                ' When no client name was found, the device uses the "PERSOANE FIZICE" client,
                ' which is created if clienti lacks it.
                If amef.Value.client_denumire = "" Then
                    amef.Value.client_denumire = "PERSOANE FIZICE"
                    rdr = DbQuery("SELECT cod,analitic FROM clienti WHERE denumire='" & amef.Value.client_denumire & "'", conn)
                    If rdr.Read Then
                        amef.Value.client_cod = rdr("cod").Trim
                        amef.Value.client_analitic = rdr("analitic").Trim
                    Else
                        Dim i As Integer = 0
                        ' The new code is one above the top code when it parses as an integer,
                        ' padded to five digits: "00041" gives "00042" and analytic "4111.00042".
                        ' An empty table or a non-numeric code gives "00001". A client row and a
                        ' matching account row are both inserted.
                        rdr = DbQuery("SELECT TOP 1 cod FROM clienti ORDER BY cod DESC", conn)
                        If rdr.Read Then Integer.TryParse(rdr("cod"), i)
                        i += 1
                        amef.Value.client_cod = i.ToString("00000")
                        amef.Value.client_analitic = "4111." & amef.Value.client_cod
                        DbExecute("INSERT INTO clienti (cod,denumire,analitic) VALUES ('" & amef.Value.client_cod & "','" & amef.Value.client_denumire & "','" & amef.Value.client_analitic & "')", conn)
                        DbExecute("INSERT INTO conturi (cont,denumire,tip) VALUES ('" & amef.Value.client_analitic & "','" & amef.Value.client_denumire & "','A')", conn)
                    End If
                End If
            Next
            ' id_numar holds the last id handed out; each inserted iesiri, ies_det, note and
            ' ledger id comes from incrementing nr_ie, and the final value is written back at the
            ' end.
            rdr = DbQuery("SELECT id_numar FROM societ", conn)
            Dim nr_ie = 0
            Dim nr_zz = 0
            If rdr.Read Then
                nr_ie = rdr("id_numar")
            End If
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Export..."})
            For Each amef As KeyValuePair(Of String, oAmef_saga) In amefs
                For Each zet As KeyValuePair(Of String, oZet_saga) In amef.Value.zets
                    Dim pch_ndp As String = ""
                    If _currentFirm.ZWithNui Then
                        pch_ndp = "Z" & zet.Key & "-" & amef.Key
                    Else
                        Dim xx As Integer = 0
                        Integer.TryParse(zet.Key, xx)
                        pch_ndp = "Z" & xx.ToString
                    End If
                    ' A Z report whose number and date already appear in registru is skipped
                    ' entirely, so a second export run does not duplicate documents.
                    rdr = DbQuery("SELECT ndp FROM registru WHERE ndp='" & pch_ndp & "' AND data={d '" & zet.Value.data & "'}", conn)
                    If Not rdr.Read Then
                        ' The header's taxable base is total minus Vat, formatted to two decimals
                        ' with _numberFormat; the two variants differ only by tip_o being set to
                        ' '007' in post-sale mode.
                        If _currentFirm.IncludeOutgoing Then
                            nr_ie += 1
                            If IsPostSale Then
                                DbExecute("INSERT INTO iesiri (nr_iesire,id_iesire,cod,denumire,data,scadent,baza_tva,tva,validat,total,cont_cli,tip,tip_o,nr_bonuri) VALUES ('" & pch_ndp & "'," & nr_ie & ",?,?,{d '" & zet.Value.data & "'},{d '" & zet.Value.data & "'}," & (zet.Value.total - zet.Value.Vat).ToString("F2", _numberFormat) & "," & zet.Value.Vat.ToString("F2", _numberFormat) & ",'V'," & zet.Value.total.ToString("F2", _numberFormat) & ",?,'B','007'," & zet.Value.ReceiptCount & ")", conn, amef.Value.client_cod, amef.Value.client_denumire, amef.Value.client_analitic)
                            Else
                                DbExecute("INSERT INTO iesiri (nr_iesire,id_iesire,cod,denumire,data,scadent,baza_tva,tva,validat,total,cont_cli,tip,nr_bonuri) VALUES ('" & pch_ndp & "'," & nr_ie & ",?,?,{d '" & zet.Value.data & "'},{d '" & zet.Value.data & "'}," & (zet.Value.total - zet.Value.Vat).ToString("F2", _numberFormat) & "," & zet.Value.Vat.ToString("F2", _numberFormat) & ",'V'," & zet.Value.total.ToString("F2", _numberFormat) & ",?,'B'," & zet.Value.ReceiptCount & ")", conn, amef.Value.client_cod, amef.Value.client_denumire, amef.Value.client_analitic)
                            End If
                        End If
                        ' nr_nt keeps the header id, which details and notes point to, while nr_ie
                        ' moves on for their own ids; without IncludeOutgoing no header exists and
                        ' nr_nt is just the last id used.
                        Dim nr_nt As Integer = nr_ie
                        If _currentFirm.IncludeOutgoing Then
                            For Each iesi As KeyValuePair(Of String, oIes_saga) In zet.Value.iesiri
                                ' Rates whose rounded total is not above myZzero are skipped; with
                                ' myZzero at -1 a rate with a zero total is still written.
                                If Math.Round(iesi.Value.total, 2) > myZzero Then
                                    Dim pl_tot As String = (iesi.Value.total - iesi.Value.Vat).ToString("F2", _numberFormat)
                                    Dim cota_tva As String = iesi.Value.Vat.ToString("F2", _numberFormat)
                                    Dim cota_total As String = iesi.Value.total.ToString("F2", _numberFormat)
                                    Dim contvanz As String = iesi.Value.cont
                                    Dim tip_cont As String = "Nedefinit"
                                    ' In post-sale mode the stored cont is a sale type name: it
                                    ' fills den_tip and conts_tps supplies the account. Otherwise
                                    ' den_tip stays "Nedefinit".
                                    If IsPostSale Then
                                        tip_cont = contvanz
                                        contvanz = conts_tps(contvanz)
                                    End If
                                    nr_ie += 1
                                    ' Each detail is one unit priced at the rate's base: a rate
                                    ' with total 119.00 and Vat 19.00 gives quantity 1, unit price
                                    ' and value 100.00, VAT 19.00 and total 119.00.
                                    DbExecute("INSERT INTO ies_det (id_u,id_iesire,gestiune,den_gest,denumire,den_tip,um,tva_art,cantitate,pret_unitar,valoare,tva_ded,total,cont,categorie) VALUES (" & nr_ie & "," & nr_nt & ",?,?,'Vanzare cu TVA" & iesi.Key & "% prin AMEF',?,''," & iesi.Key & ",1," & pl_tot & "," & pl_tot & "," & cota_tva & "," & cota_total & ",?,?)", conn, amef.Value.gest_cod, amef.Value.gest_denumire, tip_cont, contvanz, amef.Value.acti)
                                    If Not IsPostSale Then
                                        ' Outside post-sale mode each detail gets two ledger
                                        ' lines. The first debits the client and credits the sales
                                        ' account with the base. The second, written only when
                                        ' there is VAT, debits the client and credits 4427 with
                                        ' the VAT.
                                        DbExecute("INSERT INTO registru (id_nota,validat,cont_d,cont_c,suma,explicatie,data,id_cont_d,id_cont_c,categorie,ndp,fel_d,tip,cod)VALUES (" & nr_nt & ",'l',?,?," & pl_tot & ",?,{d '" & zet.Value.data & "'},?,?,?,'" & pch_ndp & "','Iesiri','A','')", conn, amef.Value.client_analitic, iesi.Value.cont, "Iesire " & amef.Value.client_denumire, amef.Value.client_analitic, iesi.Value.cont, amef.Value.acti)
                                        If iesi.Value.Vat > 0 Then
                                            DbExecute("INSERT INTO registru (id_nota,validat,cont_d,cont_c,suma,explicatie,data,id_cont_d,id_cont_c,categorie,ndp,fel_d,tip,cod)VALUES (" & nr_nt & ",'l',?,'4427'," & cota_tva & ",?,{d '" & zet.Value.data & "'},?,'4427',?,'" & pch_ndp & "','Iesiri','A','')", conn, amef.Value.client_analitic, "TVA " & amef.Value.client_denumire, amef.Value.client_analitic, amef.Value.acti)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' Payments post against the client account or, without outgoing documents,
                        ' against the rate 0 account when that rate exists; a payment whose
                        ' account equals it is skipped, since both sides would be the same.
                        Dim cont_cli As String = amef.Value.client_analitic
                        If Not _currentFirm.IncludeOutgoing AndAlso zet.Value.iesiri.ContainsKey(0) Then
                            cont_cli = zet.Value.iesiri(0).cont
                        End If
                        For Each inc As KeyValuePair(Of String, oInc_saga) In zet.Value.incasari
                            If inc.Value.cont <> cont_cli Then
                                Dim suma As String = inc.Value.total.ToString("F2", _numberFormat)
                                Dim fel_i As String = ""
                                If inc.Value.cont = "5311" Then fel_i = "Casa"
                                nr_ie += 1
                                ' The invoice note links the payment to header id nr_nt, so it is
                                ' written only when a header exists.
                                If _currentFirm.IncludeOutgoing Then DbExecute("INSERT INTO note_facturi (id_nota,id_factura,data,suma) VALUES(" & nr_ie & "," & nr_nt & ",{d '" & zet.Value.data & "'}," & suma & ")", conn)
                                If IsPostSale Then
                                    Dim cota_tva As String = "0"
                                    ' The payment's share of VAT follows its share of the Z total:
                                    ' 59.50 paid of a 119.00 total with 19.00 VAT gives 9.50, and
                                    ' a zero total leaves "0".
                                    If zet.Value.total <> 0 Then
                                        cota_tva = Math.Round((inc.Value.total / zet.Value.total) * zet.Value.Vat, 2).ToString("F2", _numberFormat)
                                    End If
                                    DbExecute("INSERT INTO registru (id_nota,ip,suma,explicatie,data,id_cont_d,id_cont_c,categorie,ndp,tip_o,cod,tva) VALUES (" & nr_ie & ",'IF'," & suma & ",?,{d '" & zet.Value.data & "'},?,?,?,'" & pch_ndp & "','007',?," & cota_tva & ")", conn, "Incas. " & amef.Value.client_denumire, inc.Value.cont, amef.Value.client_analitic, amef.Value.acti, amef.Value.client_cod)
                                Else
                                    DbExecute("INSERT INTO registru (id_nota,validat,cont_d,cont_c,suma,explicatie,data,id_cont_d,id_cont_c,categorie,ndp,fel_d,tip,cod) VALUES (" & nr_ie & ",'l',?,?," & suma & ",?,{d '" & zet.Value.data & "'},?,?,?,'" & pch_ndp & "','" & fel_i & "','A',?)", conn, inc.Value.cont, cont_cli, "Incas. " & amef.Value.client_denumire, inc.Value.cont, cont_cli, amef.Value.acti, amef.Value.client_cod)
                                End If
                            End If
                        Next
                        nr_zz += 1
                        ' Progress is the share of Z reports written among all nre collected;
                        ' skipped reports do not advance it.
                        _backgroundWorker.ReportProgress(CInt(nr_zz / nre * 100), {ProgressBarStyle.Blocks, "Export " & pch_ndp})
                    End If
                Next
            Next
            ' Stores the last id used so the next run continues the numbering; this runs even when
            ' no Z report was written.
            DbExecute("UPDATE societ SET id_numar=" & nr_ie, conn)
            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, nr_zz & " Z-uri exportate"})
        End If
        If rdr IsNot Nothing Then rdr.Close()
        conn.Close()
        ' This only replaces a success result, because every early exit returns before this line,
        ' so an "E" result is never overwritten.
        If cont_inctot <> "" Then e.Result = {"I", "Nu s-au exportat încasările " & cont_inctot & "conturile nefiind definite în BelriLix"}
    End Sub
End Class
