Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

''' <summary>
''' Composes an e-invoice (UBL 2.1, CIUS-RO), or modifies / copies an existing one. The XML goes to
''' GridFS and the record to "fa", where the e-Factura jobs verify, upload and follow it.
''' </summary>
Public Class Dialog26
    ''' <summary>
    ''' The invoice to modify or copy. Nothing composes a new invoice.
    ''' </summary>
    Public myFa As proces.oFa = Nothing
    ''' <summary>
    ''' With myFa set, True saves the loaded data as a new invoice and leaves myFa unchanged.
    ''' </summary>
    Public iscopy As Boolean = False

    Const nsCbc As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
    Const nsCac As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"

    ''' <summary>
    ''' The code lists of exml, as Dialog27 takes them: the counties (jud_d, the code of
    ''' CountrySubentity after "RO-", and jud_en, the name as the address regex gives it, at the same
    ''' index) and the units (umt_d, UN/ECE rec. 20, offered in the lines; an unknown code read from
    ''' an invoice is added to the list).
    ''' </summary>
    Dim liste As New exml(New XmlDocument, Form1.pr.db)
    ''' <summary>
    ''' VAT choices of a line: text shown, category (BT-151) and rate.
    ''' </summary>
    Dim tva_t() As String = {"21%", "19%", "11%", "9%", "5%", "0% scutit (E)", "0% taxare inversă (AE)", "0% (Z)", "neplătitor TVA (O)"}
    Dim tva_c() As String = {"S", "S", "S", "S", "S", "E", "AE", "Z", "O"}
    Dim tva_p() As Decimal = {21D, 19D, 11D, 9D, 5D, 0D, 0D, 0D, 0D}

    Dim cfs As New List(Of proces.oCf)
    Dim mySeller As proces.oCf = Nothing
    Dim loaded As Boolean = False
    Dim oldcui_c As String = ""
    ''' <summary>
    ''' Type code and root kept from a loaded invoice: 380 Invoice by default, a credit note stays a
    ''' CreditNote.
    ''' </summary>
    Dim itc As String = "380"
    Dim iscn As Boolean = False
    Dim inv As CultureInfo = CultureInfo.InvariantCulture

    Private Sub Dialog26_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "IxveBex - "
        If IsNothing(myFa) Then
            Me.Text &= "Compune factură"
        ElseIf iscopy Then
            Me.Text &= "Copiază datele facturii"
        Else
            Me.Text &= "Modifică factura"
        End If

        fjud_f.Items.Add("") : fjud_c.Items.Add("")
        fjud_f.Items.AddRange(liste.jud_d) : fjud_c.Items.AddRange(liste.jud_d)
        For i As Integer = 0 To liste.umt_d.Length - 1
            col_um.Items.Add(liste.umt_d(i) & " - " & liste.umt_ro(i))
        Next
        col_tva.Items.AddRange(tva_t)
        fmon.Items.AddRange({"RON", "EUR", "USD", "GBP", "CHF"})
        fmon.Text = "RON"
        fcurs.Text = "1"
        ftara_c.Text = "RO"
        fdata.Value = Date.Today
        fscad.Value = Date.Today.AddDays(30)

        ' The sellers are the active companies, listed as "firma · id" like the other pickers.
        cfs = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.And(Builders(Of proces.oCf).Filter.Ne(Of Long)("_id", -1), Builders(Of proces.oCf).Filter.Eq("activa", True))).Sort(Builders(Of proces.oCf).Sort.Ascending("firma")).ToList
        If Not IsNothing(myFa) AndAlso myFa.cui_f > 0 AndAlso Not cfs.Exists(Function(x) x._id = myFa.cui_f) Then
            ' A seller missing from Firme is kept from the invoice, so the invoice can still be
            ' edited.
            cfs.Insert(0, New proces.oCf With {._id = myFa.cui_f, .firma = myFa.firma_f, .tiptva = 1})
        End If
        For Each c In cfs
            ffirma.Items.Add(c.firma & " · " & c._id.ToString)
        Next

        If Not IsNothing(myFa) AndAlso myFa.file_XML <> Form1.pr.Object0 Then
            Dim c = cfs.Find(Function(x) x._id = myFa.cui_f)
            If Not IsNothing(c) Then ffirma.SelectedItem = c.firma & " · " & c._id.ToString
            Dim xd As New XmlDocument
            Using ms As New System.IO.MemoryStream
                Dim bucket As New GridFSBucket(Form1.pr.db)
                bucket.DownloadToStream(myFa.file_XML, ms)
                ms.Position = 0
                xd.Load(ms)
            End Using
            loadfromXML(xd)
            ' A copy is a new invoice of today.
            If iscopy Then
                Dim zile = (fscad.Value.Date - fdata.Value.Date).Days
                fdata.Value = Date.Today
                fscad.Value = Date.Today.AddDays(Math.Max(zile, 0))
            End If
        End If
        oldcui_c = fcui_c.Text
        loaded = True
        recalcul()
    End Sub

    ''' <summary>
    ''' Fills the form from a UBL Invoice or CreditNote. Fields the form does not show are not kept.
    ''' </summary>
    Private Sub loadfromXML(xd As XmlDocument)
        Dim rt As XmlElement = xd.DocumentElement
        Dim ns As New XmlNamespaceManager(xd.NameTable)
        ns.AddNamespace("cbc", nsCbc)
        ns.AddNamespace("cac", nsCac)
        iscn = rt.LocalName = "CreditNote"
        itc = value_str(rt.SelectSingleNode(If(iscn, "cbc:CreditNoteTypeCode", "cbc:InvoiceTypeCode"), ns))
        If itc = "" Then itc = If(iscn, "381", "380")

        fnr.Text = value_str(rt.SelectSingleNode("cbc:ID", ns))
        Dim d As Date
        If Date.TryParseExact(value_str(rt.SelectSingleNode("cbc:IssueDate", ns)), "yyyy-MM-dd", inv, DateTimeStyles.None, d) Then fdata.Value = d
        Dim sd As String = value_str(rt.SelectSingleNode("cbc:DueDate", ns))
        If sd = "" Then sd = value_str(rt.SelectSingleNode("cac:PaymentMeans/cbc:PaymentDueDate", ns))
        If Date.TryParseExact(sd, "yyyy-MM-dd", inv, DateTimeStyles.None, d) Then fscad.Value = d
        fmon.Text = value_str(rt.SelectSingleNode("cbc:DocumentCurrencyCode", ns)).ToUpper
        If fmon.Text = "" Then fmon.Text = "RON"
        fctr.Text = value_str(rt.SelectSingleNode("cac:ContractDocumentReference/cbc:ID", ns))
        ford.Text = value_str(rt.SelectSingleNode("cac:OrderReference/cbc:ID", ns))

        ' Seller address and account.
        Dim pa As XmlNode = rt.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PostalAddress", ns)
        If Not IsNothing(pa) Then
            fjud_f.SelectedItem = value_str(pa.SelectSingleNode("cbc:CountrySubentity", ns)).Replace("RO-", "")
            floc_f.Text = value_str(pa.SelectSingleNode("cbc:CityName", ns))
            fstr_f.Text = value_str(pa.SelectSingleNode("cbc:StreetName", ns))
        End If
        fiban.Text = value_str(rt.SelectSingleNode("cac:PaymentMeans/cac:PayeeFinancialAccount/cbc:ID", ns))

        ' Buyer: the VAT id marks a VAT payer; otherwise the legal or party id is the code.
        Dim cp As XmlNode = rt.SelectSingleNode("cac:AccountingCustomerParty/cac:Party", ns)
        If Not IsNothing(cp) Then
            Dim tara As String = value_str(cp.SelectSingleNode("cac:PostalAddress/cac:Country/cbc:IdentificationCode", ns)).ToUpper
            If tara <> "" Then ftara_c.Text = tara
            Dim cod As String = value_str(cp.SelectSingleNode("cac:PartyTaxScheme/cbc:CompanyID", ns))
            fplatitor.Checked = cod <> ""
            If cod = "" Then cod = value_str(cp.SelectSingleNode("cac:PartyLegalEntity/cbc:CompanyID", ns))
            If cod = "" Then cod = value_str(cp.SelectSingleNode("cac:PartyIdentification/cbc:ID", ns))
            ' A Romanian code is kept as digits, so "RO123" becomes "123".
            If ftara_c.Text = "RO" AndAlso Form1.pr.verif_cif(cod) Then cod = Regex.Replace(cod, "[^\d]", "")
            fcui_c.Text = cod
            fnume_c.Text = value_str(cp.SelectSingleNode("cac:PartyLegalEntity/cbc:RegistrationName", ns))
            If fnume_c.Text = "" Then fnume_c.Text = value_str(cp.SelectSingleNode("cac:PartyName/cbc:Name", ns))
            fjud_c.SelectedItem = value_str(cp.SelectSingleNode("cac:PostalAddress/cbc:CountrySubentity", ns)).Replace("RO-", "")
            floc_c.Text = value_str(cp.SelectSingleNode("cac:PostalAddress/cbc:CityName", ns))
            fstr_c.Text = value_str(cp.SelectSingleNode("cac:PostalAddress/cbc:StreetName", ns))
        End If

        ' The exchange rate is the VAT total in RON over the VAT total in the invoice currency.
        fcurs.Text = "1"
        If fmon.Text <> "RON" Then
            Dim tdoc As Decimal = 0, tron As Decimal = 0
            For Each tt As XmlNode In rt.SelectNodes("cac:TaxTotal/cbc:TaxAmount", ns)
                Dim cur As String = value_str(tt.Attributes("currencyID"))
                If cur = "RON" Then tron = value_dec(tt) Else tdoc = value_dec(tt)
            Next
            If tdoc <> 0 AndAlso tron <> 0 Then fcurs.Text = Math.Round(tron / tdoc, 4).ToString(inv)
        End If

        DataGridView1.Rows.Clear()
        For Each ln As XmlNode In rt.SelectNodes(If(iscn, "cac:CreditNoteLine", "cac:InvoiceLine"), ns)
            Dim q As XmlNode = ln.SelectSingleNode(If(iscn, "cbc:CreditedQuantity", "cbc:InvoicedQuantity"), ns)
            Dim um As String = ""
            If Not IsNothing(q) Then um = value_str(q.Attributes("unitCode"))
            Dim umi As String = Nothing
            For Each it As String In col_um.Items
                If it.StartsWith(um & " - ") Then umi = it
            Next
            If IsNothing(umi) AndAlso um <> "" Then
                umi = um & " - " & um
                col_um.Items.Add(umi)
            End If
            ' The price is per base quantity, so it is brought to one unit.
            Dim pret As Decimal = value_dec(ln.SelectSingleNode("cac:Price/cbc:PriceAmount", ns))
            Dim bq As Decimal = value_dec(ln.SelectSingleNode("cac:Price/cbc:BaseQuantity", ns))
            If bq <> 0 Then pret = pret / bq
            Dim cat As String = value_str(ln.SelectSingleNode("cac:Item/cac:ClassifiedTaxCategory/cbc:ID", ns))
            Dim pct As Decimal = value_dec(ln.SelectSingleNode("cac:Item/cac:ClassifiedTaxCategory/cbc:Percent", ns))
            Dim tvi As String = Nothing
            For i As Integer = 0 To tva_t.Length - 1
                If tva_c(i) = cat AndAlso tva_p(i) = pct Then tvi = tva_t(i) : Exit For
            Next
            Dim n As Integer = DataGridView1.Rows.Add()
            With DataGridView1.Rows(n)
                .Cells("col_nume").Value = value_str(ln.SelectSingleNode("cac:Item/cbc:Name", ns))
                .Cells("col_cant").Value = value_dec(q).ToString("0.######", inv)
                .Cells("col_um").Value = umi
                .Cells("col_pret").Value = pret.ToString("0.######", inv)
                .Cells("col_tva").Value = tvi
            End With
        Next
    End Sub

    Private Function value_str(nd As XmlNode) As String
        If IsNothing(nd) Then Return ""
        Return nd.InnerText.Trim
    End Function

    Private Function value_dec(nd As XmlNode) As Decimal
        Dim r As Decimal = 0
        If Not IsNothing(nd) Then Decimal.TryParse(nd.InnerText.Trim, NumberStyles.Number, inv, r)
        Return r
    End Function

    ''' <summary>
    ''' Reads a number typed with "." or "," as decimal separator. Returns False for anything else.
    ''' </summary>
    Private Function num(o As Object, ByRef r As Decimal) As Boolean
        r = 0
        If IsNothing(o) Then Return False
        Dim s As String = o.ToString.Trim.Replace(" ", "").Replace(",", ".")
        Return Decimal.TryParse(s, NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingSign, inv, r)
    End Function

    ''' <summary>
    ''' Splits a Firme-style address with reo_adres into county code, locality and street. Bucharest
    ''' sectors become SECTOR1..SECTOR6 as CIUS-RO requires. An address that does not match goes
    ''' whole into the street.
    ''' </summary>
    Private Sub adresa(adr As String, ByRef jud As String, ByRef loc As String, ByRef str As String)
        jud = "" : loc = "" : str = adr
        If IsNothing(Form1.pr.reo_adres) Or adr = "" Then Exit Sub
        Dim m As Match = Form1.pr.reo_adres.Match(Form1.pr.str_dia(adr))
        If Not m.Success Then Exit Sub
        Dim i As Integer = Array.IndexOf(liste.jud_en, m.Groups(1).Value)
        If i >= 0 Then jud = liste.jud_d(i)
        loc = m.Groups(2).Value
        If jud = "B" Then loc = "SECTOR" & Regex.Replace(loc, "[^\d]", "")
        str = m.Groups(3).Value
        If m.Groups(4).Value <> "" Then str &= " nr. " & m.Groups(4).Value
        If m.Groups(5).Value <> "" Then str &= ", bl. " & m.Groups(5).Value
        If m.Groups(6).Value <> "" Then str &= ", sc. " & m.Groups(6).Value
        If m.Groups(7).Value <> "" Then str &= ", et. " & m.Groups(7).Value
        If m.Groups(8).Value <> "" Then str &= ", ap. " & m.Groups(8).Value
        str = str.Trim
    End Sub

    ''' <summary>
    ''' A newly chosen seller fills its address and accounts. While loading, the invoice's own
    ''' values are kept.
    ''' </summary>
    Private Sub ffirma_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ffirma.SelectedIndexChanged
        mySeller = Nothing
        If ffirma.SelectedIndex >= 0 Then mySeller = cfs(ffirma.SelectedIndex)
        If IsNothing(mySeller) Then Exit Sub
        fiban.Items.Clear()
        If Not IsNothing(mySeller.iban) Then fiban.Items.AddRange(mySeller.iban.ToArray)
        If Not loaded Then Exit Sub
        Dim j As String = "", l As String = "", s As String = ""
        adresa(mySeller.adresa, j, l, s)
        fjud_f.SelectedItem = j : floc_f.Text = l : fstr_f.Text = s
        fiban.Text = If(fiban.Items.Count > 0, fiban.Items(0).ToString, "")
        recalcul()
    End Sub

    ''' <summary>
    ''' A changed Romanian code is looked up in the ANAF VAT register, then in Firme, on a
    ''' background worker; the gray background marks the pending lookup.
    ''' </summary>
    Private Sub fcui_c_LostFocus(sender As Object, e As EventArgs) Handles fcui_c.LostFocus
        Dim d As String = fcui_c.Text.Trim
        If d <> oldcui_c AndAlso ftara_c.Text = "RO" AndAlso d.Length < 13 AndAlso Form1.pr.verif_cif(d) Then
            fcui_c.BackColor = Color.LightGray
            Dim bw As New BackgroundWorker
            AddHandler bw.DoWork, AddressOf cuifirma_bw
            AddHandler bw.RunWorkerCompleted, AddressOf cuifirma_ready
            bw.RunWorkerAsync(Regex.Replace(d, "[^\d]", ""))
        End If
        oldcui_c = d
    End Sub

    Private Sub cuifirma_bw(sender As Object, e As DoWorkEventArgs)
        Dim cui As String = e.Argument
        Dim c As proces.oCf = Nothing
        Try
            c = Form1.pr.c2fa(cui)
        Catch ex As Exception
        End Try
        ' The VAT register wins; Firme is used when it gives nothing.
        If IsNothing(c) OrElse c.firma = "" Then
            c = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", Long.Parse(cui))).FirstOrDefault
        End If
        e.Result = c
    End Sub

    Private Sub cuifirma_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        fcui_c.BackColor = Nothing
        Dim c As proces.oCf = Nothing
        If IsNothing(e.Error) Then c = e.Result
        If IsNothing(c) OrElse c.firma = "" Then
            ToolTip1.Show("Codul nu a fost găsit la ANAF și nici în Firme", fcui_c, 5000)
            Exit Sub
        End If
        fnume_c.Text = c.firma
        fplatitor.Checked = c.tiptva > 0
        Dim j As String = "", l As String = "", s As String = ""
        adresa(c.adresa, j, l, s)
        fjud_c.SelectedItem = j : floc_c.Text = l : fstr_c.Text = s
    End Sub

    Private Sub DataGridView1_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles DataGridView1.DefaultValuesNeeded
        e.Row.Cells("col_cant").Value = "1"
        e.Row.Cells("col_um").Value = col_um.Items(0)
        ' A seller that is not a VAT payer invoices without VAT (category O).
        If Not IsNothing(mySeller) AndAlso mySeller.tiptva = 0 Then
            e.Row.Cells("col_tva").Value = tva_t(tva_t.Length - 1)
        Else
            e.Row.Cells("col_tva").Value = tva_t(0)
        End If
    End Sub

    Private Sub DataGridView1_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        e.ThrowException = False
    End Sub

    Private Sub DataGridView1_CellEndEdit(sender As Object, e As EventArgs) Handles DataGridView1.CellEndEdit, DataGridView1.RowsRemoved
        recalcul()
    End Sub

    Private Sub fmon_TextChanged(sender As Object, e As EventArgs) Handles fmon.TextChanged, fcurs.TextChanged
        fcurs.Enabled = fmon.Text.Trim.ToUpper <> "RON"
        recalcul()
    End Sub

    ''' <summary>
    ''' One invoice line as saved: values rounded as written to the XML.
    ''' </summary>
    Private Class oLinie
        Public nume As String = "", um As String = "H87", cat As String = "S"
        Public cant As Decimal = 0, pret As Decimal = 0, pct As Decimal = 0, val As Decimal = 0
    End Class

    ''' <summary>
    ''' Reads the grid into lines, writes each line value and the totals. Returns an error text, or
    ''' "" when every line is complete.
    ''' </summary>
    Private Function linii(ls As List(Of oLinie)) As String
        Dim err As String = ""
        For Each r As DataGridViewRow In DataGridView1.Rows
            If r.IsNewRow Then Continue For
            Dim l As New oLinie
            l.nume = If(r.Cells("col_nume").Value, "").ToString.Trim
            Dim ok As Boolean = num(r.Cells("col_cant").Value, l.cant) And num(r.Cells("col_pret").Value, l.pret)
            Dim um As String = If(r.Cells("col_um").Value, "").ToString
            If um.Contains(" - ") Then l.um = um.Substring(0, um.IndexOf(" - "))
            Dim i As Integer = Array.IndexOf(tva_t, If(r.Cells("col_tva").Value, "").ToString)
            If i >= 0 Then
                l.cat = tva_c(i) : l.pct = tva_p(i)
            Else
                ok = False
            End If
            If l.nume = "" Or l.cant = 0 Or l.pret < 0 Or Not ok Or um = "" Then
                err = "Linia " & (r.Index + 1) & " este incompletă (denumire, cantitate, UM, preț, TVA)."
                r.Cells("col_val").Value = ""
            Else
                l.val = Math.Round(l.cant * l.pret, 2, MidpointRounding.AwayFromZero)
                r.Cells("col_val").Value = l.val.ToString("N2")
                ls.Add(l)
            End If
        Next
        If err = "" AndAlso ls.Count = 0 Then err = "Factura nu are nicio linie."
        Return err
    End Function

    ''' <summary>
    ''' VAT per category and rate, each rounded once on its taxable total.
    ''' </summary>
    Private Function subtotaluri(ls As List(Of oLinie)) As SortedDictionary(Of String, Decimal())
        Dim st As New SortedDictionary(Of String, Decimal())
        For Each l In ls
            Dim k As String = l.cat & "|" & l.pct.ToString(inv)
            If Not st.ContainsKey(k) Then st.Add(k, {0D, 0D})
            st(k)(0) += l.val
        Next
        For Each k In st.Keys
            Dim pct As Decimal = Decimal.Parse(k.Split("|")(1), inv)
            st(k)(1) = Math.Round(st(k)(0) * pct / 100, 2, MidpointRounding.AwayFromZero)
        Next
        Return st
    End Function

    Private Function recalcul() As String
        If Not loaded Then Return ""
        Dim ls As New List(Of oLinie)
        Dim err = linii(ls)
        Dim net As Decimal = ls.Sum(Function(x) x.val)
        Dim tva As Decimal = subtotaluri(ls).Values.Sum(Function(x) x(1))
        ftotal.Text = "Total fără TVA: " & net.ToString("N2") & "    TVA: " & tva.ToString("N2") & "    Total: " & (net + tva).ToString("N2") & " " & fmon.Text.ToUpper
        If err <> "" Then ftotal.Text &= Environment.NewLine & err
        Return err
    End Function

    ''' <summary>
    ''' Checks the form; returns the first problem or "".
    ''' </summary>
    Private Function verifica(ls As List(Of oLinie)) As String
        If IsNothing(mySeller) Then Return "Selectați furnizorul."
        If fnr.Text.Trim = "" Then Return "Completați numărul facturii."
        If fnume_c.Text.Trim = "" Or fcui_c.Text.Trim = "" Then Return "Completați codul și denumirea clientului."
        If ftara_c.Text.Trim.Length <> 2 Then Return "Țara clientului se scrie cu două litere (ex. RO)."
        If ftara_c.Text = "RO" Then
            If fjud_c.Text = "" Or floc_c.Text.Trim = "" Or fstr_c.Text.Trim = "" Then Return "Completați adresa clientului (județ, localitate, stradă)."
        End If
        If fjud_f.Text = "" Or floc_f.Text.Trim = "" Or fstr_f.Text.Trim = "" Then Return "Completați adresa furnizorului (județ, localitate, stradă)."
        If fscad.Value.Date < fdata.Value.Date Then Return "Scadența nu poate fi înainte de data facturii."
        Dim c As Decimal
        If fmon.Text.Trim.Length <> 3 Then Return "Moneda se scrie cu trei litere (ex. RON)."
        If fmon.Text.Trim.ToUpper <> "RON" AndAlso (Not num(fcurs.Text, c) OrElse c <= 0) Then Return "Completați cursul monedei."
        Return linii(ls)
    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim ls As New List(Of oLinie)
        Dim err As String = verifica(ls)
        If err <> "" Then
            Form1.pr.probleme(err)
            Exit Sub
        End If
        Using ms As New System.IO.MemoryStream
            Dim sum As Decimal = genxml(ls, ms)
            savefa(ms, sum)
        End Using
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function am(v As Decimal) As String
        Return v.ToString("0.00", inv)
    End Function

    ''' <summary>
    ''' Writes the UBL 2.1 invoice (or credit note) in CIUS-RO form into ms and returns the total
    ''' with VAT.
    ''' </summary>
    Private Function genxml(ls As List(Of oLinie), ms As System.IO.MemoryStream) As Decimal
        Dim mon As String = fmon.Text.Trim.ToUpper
        Dim curs As Decimal = 1
        If mon <> "RON" Then num(fcurs.Text, curs)
        Dim st = subtotaluri(ls)
        Dim net As Decimal = ls.Sum(Function(x) x.val)
        Dim tva As Decimal = st.Values.Sum(Function(x) x(1))
        ' Category O excludes VAT ids on the invoice; other categories need the seller's VAT id.
        Dim cuO As Boolean = ls.Exists(Function(x) x.cat = "O")
        Dim tvaF As Boolean = mySeller.tiptva > 0 AndAlso Not cuO
        Dim tvaC As Boolean = fplatitor.Checked AndAlso Not cuO
        Dim tara As String = ftara_c.Text.Trim.ToUpper
        Dim cod_c As String = fcui_c.Text.Trim

        Dim w As New XmlTextWriter(ms, New System.Text.UTF8Encoding(False))
        w.Formatting = Formatting.Indented
        w.WriteStartDocument()
        w.WriteStartElement(If(iscn, "CreditNote", "Invoice"), "urn:oasis:names:specification:ubl:schema:xsd:" & If(iscn, "CreditNote", "Invoice") & "-2")
        w.WriteAttributeString("xmlns", "cac", Nothing, nsCac)
        w.WriteAttributeString("xmlns", "cbc", Nothing, nsCbc)
        cbc(w, "CustomizationID", "urn:cen.eu:en16931:2017#compliant#urn:efactura.mfinante.ro:CIUS-RO:1.0.1")
        cbc(w, "ID", fnr.Text.Trim)
        cbc(w, "IssueDate", fdata.Value.ToString("yyyy-MM-dd"))
        If Not iscn Then cbc(w, "DueDate", fscad.Value.ToString("yyyy-MM-dd"))
        cbc(w, If(iscn, "CreditNoteTypeCode", "InvoiceTypeCode"), itc)
        cbc(w, "DocumentCurrencyCode", mon)
        If mon <> "RON" Then cbc(w, "TaxCurrencyCode", "RON")
        If ford.Text.Trim <> "" Then
            w.WriteStartElement("OrderReference", nsCac) : cbc(w, "ID", ford.Text.Trim) : w.WriteEndElement()
        End If
        If fctr.Text.Trim <> "" Then
            w.WriteStartElement("ContractDocumentReference", nsCac) : cbc(w, "ID", fctr.Text.Trim) : w.WriteEndElement()
        End If

        ' Seller: the legal id is the CUI, the VAT id RO + CUI for VAT payers.
        w.WriteStartElement("AccountingSupplierParty", nsCac)
        party(w, "RO", fjud_f.Text, floc_f.Text.Trim, fstr_f.Text.Trim, If(tvaF, "RO" & mySeller._id, ""), mySeller.firma, mySeller._id.ToString)
        w.WriteEndElement()

        ' Buyer: a Romanian VAT payer gets RO + CUI; a foreign code is written as typed.
        w.WriteStartElement("AccountingCustomerParty", nsCac)
        Dim vat_c As String = ""
        If tvaC Then vat_c = If(tara = "RO" AndAlso Not cod_c.ToUpper.StartsWith("RO"), "RO" & cod_c, cod_c)
        party(w, tara, If(tara = "RO", fjud_c.Text, ""), floc_c.Text.Trim, fstr_c.Text.Trim, vat_c, fnume_c.Text.Trim, cod_c)
        w.WriteEndElement()

        ' Payment by transfer to the chosen account (code 42); a credit note carries its due date
        ' here.
        If fiban.Text.Trim <> "" Or iscn Then
            w.WriteStartElement("PaymentMeans", nsCac)
            cbc(w, "PaymentMeansCode", If(fiban.Text.Trim <> "", "42", "1"))
            If iscn Then cbc(w, "PaymentDueDate", fscad.Value.ToString("yyyy-MM-dd"))
            If fiban.Text.Trim <> "" Then
                w.WriteStartElement("PayeeFinancialAccount", nsCac) : cbc(w, "ID", fiban.Text.Trim.Replace(" ", "")) : w.WriteEndElement()
            End If
            w.WriteEndElement()
        End If

        w.WriteStartElement("TaxTotal", nsCac)
        cbc(w, "TaxAmount", am(tva), mon)
        For Each kv In st
            Dim cat As String = kv.Key.Split("|")(0)
            w.WriteStartElement("TaxSubtotal", nsCac)
            cbc(w, "TaxableAmount", am(kv.Value(0)), mon)
            cbc(w, "TaxAmount", am(kv.Value(1)), mon)
            w.WriteStartElement("TaxCategory", nsCac)
            taxcat(w, cat, kv.Key.Split("|")(1), True)
            w.WriteEndElement()
            w.WriteEndElement()
        Next
        w.WriteEndElement()
        ' In another currency the VAT total is also given in RON.
        If mon <> "RON" Then
            w.WriteStartElement("TaxTotal", nsCac)
            cbc(w, "TaxAmount", am(Math.Round(tva * curs, 2, MidpointRounding.AwayFromZero)), "RON")
            w.WriteEndElement()
        End If

        w.WriteStartElement("LegalMonetaryTotal", nsCac)
        cbc(w, "LineExtensionAmount", am(net), mon)
        cbc(w, "TaxExclusiveAmount", am(net), mon)
        cbc(w, "TaxInclusiveAmount", am(net + tva), mon)
        cbc(w, "PayableAmount", am(net + tva), mon)
        w.WriteEndElement()

        Dim n As Integer = 0
        For Each l In ls
            n += 1
            w.WriteStartElement(If(iscn, "CreditNoteLine", "InvoiceLine"), nsCac)
            cbc(w, "ID", n.ToString)
            w.WriteStartElement(If(iscn, "CreditedQuantity", "InvoicedQuantity"), nsCbc)
            w.WriteAttributeString("unitCode", l.um)
            w.WriteString(l.cant.ToString("0.######", inv))
            w.WriteEndElement()
            cbc(w, "LineExtensionAmount", am(l.val), mon)
            w.WriteStartElement("Item", nsCac)
            cbc(w, "Name", l.nume)
            w.WriteStartElement("ClassifiedTaxCategory", nsCac)
            taxcat(w, l.cat, l.pct.ToString(inv), False)
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteStartElement("Price", nsCac)
            cbc(w, "PriceAmount", l.pret.ToString("0.00####", inv), mon)
            w.WriteEndElement()
            w.WriteEndElement()
        Next

        w.WriteEndElement()
        w.WriteEndDocument()
        w.Flush()
        ms.Position = 0
        Return net + tva
    End Function

    Private Sub cbc(w As XmlTextWriter, name As String, value As String, Optional currency As String = "")
        w.WriteStartElement(name, nsCbc)
        If currency <> "" Then w.WriteAttributeString("currencyID", currency)
        w.WriteString(value)
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Category, rate (not for O) and, in the VAT breakdown, the exemption reason that E, AE and O
    ''' require.
    ''' </summary>
    Private Sub taxcat(w As XmlTextWriter, cat As String, pct As String, motiv As Boolean)
        cbc(w, "ID", cat)
        If cat <> "O" Then cbc(w, "Percent", Decimal.Parse(pct, inv).ToString("0.##", inv))
        If motiv Then
            Select Case cat
                Case "E" : cbc(w, "TaxExemptionReason", "Operațiune scutită de TVA")
                Case "AE" : cbc(w, "TaxExemptionReasonCode", "VATEX-EU-AE")
                Case "O" : cbc(w, "TaxExemptionReasonCode", "VATEX-EU-O")
            End Select
        End If
        w.WriteStartElement("TaxScheme", nsCac) : cbc(w, "ID", "VAT") : w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes a cac:Party: address, VAT id when given, and legal name with its id.
    ''' </summary>
    Private Sub party(w As XmlTextWriter, tara As String, jud As String, loc As String, str As String, vat As String, nume As String, cod As String)
        w.WriteStartElement("Party", nsCac)
        w.WriteStartElement("PostalAddress", nsCac)
        If str <> "" Then cbc(w, "StreetName", str)
        If loc <> "" Then cbc(w, "CityName", loc)
        If jud <> "" Then cbc(w, "CountrySubentity", "RO-" & jud)
        w.WriteStartElement("Country", nsCac) : cbc(w, "IdentificationCode", tara) : w.WriteEndElement()
        w.WriteEndElement()
        If vat <> "" Then
            w.WriteStartElement("PartyTaxScheme", nsCac)
            cbc(w, "CompanyID", vat)
            w.WriteStartElement("TaxScheme", nsCac) : cbc(w, "ID", "VAT") : w.WriteEndElement()
            w.WriteEndElement()
        End If
        w.WriteStartElement("PartyLegalEntity", nsCac)
        cbc(w, "RegistrationName", nume)
        If cod <> "" Then cbc(w, "CompanyID", cod)
        w.WriteEndElement()
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Stores the XML and the "fa" record. A new invoice or a copy gets a new record; a modified one
    ''' keeps its record and replaces its file. The record then waits for approval (state 1), or
    ''' for verification (state 2) when approval is not required, as for imported invoices.
    ''' </summary>
    Private Sub savefa(ms As System.IO.MemoryStream, sum As Decimal)
        Dim fa As proces.oFa
        Dim bucket As New GridFSBucket(Form1.pr.db)
        If IsNothing(myFa) Or iscopy Then
            fa = New proces.oFa With {._id = ObjectId.GenerateNewId}
        Else
            fa = myFa
            If fa.file_XML <> Form1.pr.Object0 Then
                Try
                    bucket.Delete(fa.file_XML)
                Catch ex As Exception
                End Try
            End If
        End If
        Dim tara As String = ftara_c.Text.Trim.ToUpper
        Dim cod_c As String = Regex.Replace(fcui_c.Text, "[^\d]", "")
        With fa
            .cui = mySeller._id
            .firma = mySeller.firma
            .tip = "T"
            .standard = If(iscn, "CN", "UBL")
            .firma_f = mySeller.firma
            .cui_f = mySeller._id
            .firma_c = fnume_c.Text.Trim
            ' A foreign buyer keeps cui_c 0, which uploads the invoice with extern=DA.
            .cui_c = 0
            If tara = "RO" AndAlso Form1.pr.verif_cif(fcui_c.Text) AndAlso cod_c.Length < 19 Then .cui_c = Long.Parse(cod_c)
            .fact_itc = CInt(itc)
            .fact_id = fnr.Text.Trim
            .fact_data = fdata.Value.Date
            .fact_sum = If(iscn, -Math.Abs(sum), sum)
            .fact_mon = fmon.Text.Trim.ToUpper
            .fact_ctr = fctr.Text.Trim
            .fact_ord = ford.Text.Trim
            .nou = False
            .recip_id = 0
            .recip_data = Date.Now
            .rasp_id = 0
            .mesaj_id = 0
            .file_ZIP = Form1.pr.Object0
            .email_fa_id = Form1.pr.Object0
            .email_fa_stare = 0
            If Form1.pr.mySet.noeaprob Then
                .stare_tip = 2
                .stare_text = "Așteaptă verificarea"
            Else
                .stare_tip = 1
                .stare_text = "Aprobă?"
            End If
            .time_init = Nothing
            .time_start = Date.Now
            .time_stop = Date.Now.AddDays(1)
            .usn = Form1.pr.myUsername
            ms.Position = 0
            .file_XML = bucket.UploadFromStream(._id.ToString & "_fact.xml", ms)
            .file_hash = Form1.pr.gethash(ms)
        End With
        Form1.pr.db.GetCollection(Of proces.oFa)("fa").ReplaceOne(Builders(Of proces.oFa).Filter.Eq("_id", fa._id), fa, New ReplaceOptions With {.IsUpsert = True})
    End Sub

End Class
