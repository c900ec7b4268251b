' Sets up the transport dialog when it opens. It fills every code combo box from paired arrays on
' ex, then picks the window title and starting selections. It can reload an existing transport's
' XML from GridFS, and it can prefill addresses, goods lines and a document row from an invoice or
' credit note XML in GridFS. The XML is read through namespace-qualified XPath with the class
' fields rt and nsmgr. After all controls are filled, it records the original party codes, sets
' loaded and runs recalcul and the operation-type handler, in that order.
Imports IO = System.IO
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports ixvebex.Form1
Partial Public Class Dialog27
    Inherits Form

    Private Sub Dialog27_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With "." as the decimal separator and no group separator, "F2" always gives invariant
        ' text such as 1234.5 becoming "1234.50", so zero is "0.00".
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ""
        zero = 0.ToString("F2", nfi)

        Me.Text = "IxveBex - "
        ' iscopy is tested first, so copy mode sets the title even when myTr is already set.
        If iscopy Then
            Me.Text = Me.Text & "Copiază datele transportului"
        ElseIf Not IsNothing(myTr) Then
            Me.Text = Me.Text & "Modifică transportul"
        Else
            Me.Text = Me.Text & "Compune transport nou"
        End If

        ' Each list is built from two arrays read at the same index, keys from the *_d array and
        ' labels from the *_ro array. Dictionary.Add throws if a key repeats, so each key array
        ' must hold unique values.
        Dim tmpDict As Dictionary(Of String, String)
        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.trt_d.Length - 1
            tmpDict.Add(ex.trt_d(i), ex.trt_ro(i))
        Next
        With codTipOperatiune
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            ' This preselects the entry whose key is "30", while most other lists start at index
            ' 0.
            .SelectedValue = "30"
        End With

        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.trd_d.Length - 1
            tmpDict.Add(ex.trd_d(i), ex.trd_ro(i))
        Next
        With tipDocument
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedIndex = 0
        End With

        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.tar_d.Length - 1
            tmpDict.Add(ex.tar_d(i), ex.tar_ro(i))
        Next
        With partenerComercialcodTara
            ' Both country combos share one dictionary, but each gets its own BindingSource, so
            ' the two keep independent current positions and selecting in one does not move the
            ' other.
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "RO"
        End With
        With codTaraOrgTransport
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "RO"
        End With

        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.ptf_d.Length - 1
            tmpDict.Add(ex.ptf_d(i), ex.ptf_ro(i))
        Next
        With StartcodPtf
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = ""
        End With
        With FinalcodPtf
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = ""
        End With

        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.bva_d.Length - 1
            tmpDict.Add(ex.bva_d(i), ex.bva_ro(i))
        Next
        With StartcodBirouVamal
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = ""
        End With
        With FinalcodBirouVamal
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = ""
        End With

        tmpDict = New Dictionary(Of String, String)
        ' The "" key is added first, so the county lists have a real blank entry that
        ' SelectedValue = "" can select. Later code can pick a county or leave it blank.
        tmpDict.Add("", "")
        For i = 0 To ex.jud_t.Length - 1
            tmpDict.Add(ex.jud_t(i), ex.jud_ro(i))
        Next
        With StartcodJudet
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = ""
        End With
        With FinalcodJudet
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = ""
        End With

        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.cso_d.Length - 1
            tmpDict.Add(ex.cso_d(i), ex.cso_ro(i))
        Next
        With codScopOperatiune
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedIndex = 0
        End With

        tmpDict = New Dictionary(Of String, String)
        For i = 0 To ex.umt_d.Length - 1
            tmpDict.Add(ex.umt_d(i), ex.umt_ro(i))
        Next
        With codUnitateMasura
            .DataSource = New BindingSource(tmpDict, Nothing)
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedIndex = 0
        End With

        ' An existing transport has its XML loaded only when file_XML differs from
        ' Form1.pr.Object0. When it is loaded, XML import is disabled for this edit.
        If Not IsNothing(myTr) AndAlso myTr.file_XML <> Form1.pr.Object0 Then
            btnImportXML.Enabled = False
            Dim bucket As New GridFSBucket(Form1.pr.db)
            Using ms As New IO.MemoryStream
                bucket.DownloadToStream(myTr.file_XML, ms)
                ' DownloadToStream leaves the stream at its end, and XmlDocument.Load reads from
                ' the current position, so the stream must be rewound before loading.
                ms.Position = 0
                Dim xd As New XmlDocument
                xd.Load(ms)
                loadfromXML(xd)
            End Using

            ' In correction mode, the UIT is taken from the stored transport and locked, so it
            ' cannot be edited.
            If iscorectie Then
                corectieUIT.Text = myTr.recip_uit
                corectieUIT.ReadOnly = True
            End If
        Else
            ' Without usable XML, a fresh proces.oTr is created, so later code always has a
            ' non-null myTr.
            myTr = New proces.oTr
        End If
        ' Invoice prefill runs independently of the transport branch, so both can apply. The
        ' declarant and partner text fields are filled before the XML is read.
        If Not IsNothing(myFa) AndAlso myFa.file_XML <> Form1.pr.Object0 Then
            codDeclarant.Text = myFa.cui
            partenerComercialcod.Text = myFa.cui_c
            partenerComercialdenumire.Text = myFa.firma_c
            Dim bucket As New GridFSBucket(Form1.pr.db)
            Using ms As New IO.MemoryStream
                bucket.DownloadToStream(myFa.file_XML, ms)
                ms.Position = 0
                Dim xd As New XmlDocument
                xd.Load(ms)
                ' rt and nsmgr are class fields rather than locals, so they keep this document's
                ' root and namespaces after Load returns.
                rt = xd.DocumentElement
                nsmgr = New XmlNamespaceManager(xd.NameTable)
                Dim s2 As String = rt.Name.ToLower
                ' The root name is matched in lowercase by substring, so both Invoice and
                ' CreditNote roots are accepted. For any other root, only the three text fields
                ' above are filled.
                If s2.Contains("invoice") Or s2.Contains("creditnote") Then
                    ' Every XPath below uses the cbc and cac prefixes, and they resolve only
                    ' because these UBL namespaces are registered here.
                    nsmgr.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
                    nsmgr.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")

                    map("cac:Delivery/cbc:ActualDeliveryDate", dataTransport)

                    ' The start address is filled only when myFa.cui_f is positive. A tax
                    ' representative's postal address takes precedence over the supplier's.
                    If myFa.cui_f > 0 Then
                        Dim adr As String = ""
                        Dim x2 As XmlNode = rt.SelectSingleNode("cac:TaxRepresentativeParty/cac:PostalAddress", nsmgr)
                        If IsNothing(x2) Then
                            x2 = rt.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PostalAddress", nsmgr)
                        End If
                        If Not IsNothing(x2) Then
                            StartcodPostal.Text = value_str(x2.SelectSingleNode("cbc:PostalZone", nsmgr))
                            ' The parts are joined as "CountrySubentity, CityName, StreetName",
                            ' with the optional additional street and address line appended after
                            ' further commas. Missing parts leave empty slots, so the commas stay
                            ' in place for the regex.
                            adr = value_str(x2.SelectSingleNode("cbc:CountrySubentity", nsmgr)) &
                            ", " &
                             value_str(x2.SelectSingleNode("cbc:CityName", nsmgr)) &
                             ", " &
                             value_str(x2.SelectSingleNode("cbc:StreetName", nsmgr))
                            Dim tst As String = value_str(x2.SelectSingleNode("cbc:AdditionalStreetName", nsmgr))
                            If tst <> "" Then
                                adr = adr & ", " & tst
                            End If
                            tst = value_str(x2.SelectSingleNode("cac:AddressLine/cbc:Line", nsmgr))
                            If tst <> "" Then
                                adr = adr & ", " & tst
                            End If
                            Dim m As Match
                            ' The regex's groups 1 to 8 supply, in order, the county, locality,
                            ' street, number, block, staircase, floor and apartment. If the match
                            ' fails, all of those fields are left as they were.
                            m = Form1.pr.reo_adres.Match(adr)
                            If m.Success Then
                                ' The "RO-" prefix is removed, so "RO-AB" becomes "AB". That value
                                ' is looked up in ex.jud_d, and the item at the same index in
                                ' ex.jud_t is selected. An unknown county leaves the selection
                                ' blank.
                                Dim jud As String = m.Groups(1).Value.Replace("RO-", "")
                                StartdenumireLocalitate.Text = m.Groups(2).Value
                                ' This turns a form such as "SECTOR3" into "Sector 3".
                                StartdenumireLocalitate.Text = StartdenumireLocalitate.Text.Replace("SECTOR", "Sector ")

                                Dim poz As Integer = Array.IndexOf(ex.jud_d, jud)
                                If poz >= 0 Then
                                    StartcodJudet.SelectedValue = ex.jud_t(poz)
                                End If
                                StartdenumireStrada.Text = m.Groups(3).Value.Replace("Str. ", "")
                                Startnumar.Text = m.Groups(4).Value
                                Startbloc.Text = m.Groups(5).Value
                                Startscara.Text = m.Groups(6).Value
                                Startetaj.Text = m.Groups(7).Value
                                Startapartament.Text = m.Groups(8).Value
                            End If
                        End If
                    End If

                    ' The end address mirrors the start address but depends on myFa.cui_c. The
                    ' delivery location's address takes precedence over the customer's postal
                    ' address.
                    If myFa.cui_c > 0 Then
                        Dim adr As String = ""
                        Dim x2 As XmlNode = rt.SelectSingleNode("cac:Delivery/cac:DeliveryLocation/cac:Address", nsmgr)
                        If IsNothing(x2) Then
                            x2 = rt.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PostalAddress", nsmgr)
                        End If
                        If Not IsNothing(x2) Then
                            FinalcodPostal.Text = value_str(x2.SelectSingleNode("cbc:PostalZone", nsmgr))
                            adr = value_str(x2.SelectSingleNode("cbc:CountrySubentity", nsmgr)) & ", " &
                                value_str(x2.SelectSingleNode("cbc:CityName", nsmgr)) &
                             ", " &
                             value_str(x2.SelectSingleNode("cbc:StreetName", nsmgr))
                            Dim tst As String = value_str(x2.SelectSingleNode("cbc:AdditionalStreetName", nsmgr))
                            If tst <> "" Then
                                adr = adr & ", " & tst
                            End If
                            tst = value_str(x2.SelectSingleNode("cac:AddressLine/cbc:Line", nsmgr))
                            If tst <> "" Then
                                adr = adr & ", " & tst
                            End If
                            Dim m As Match
                            m = Form1.pr.reo_adres.Match(adr)
                            If m.Success Then
                                Dim jud As String = m.Groups(1).Value.Replace("RO-", "")
                                FinaldenumireLocalitate.Text = m.Groups(2).Value
                                FinaldenumireLocalitate.Text = FinaldenumireLocalitate.Text.Replace("SECTOR", "Sector ")
                                Dim poz As Integer = Array.IndexOf(ex.jud_d, jud)
                                If poz >= 0 Then
                                    FinalcodJudet.SelectedValue = ex.jud_t(poz)
                                End If

                                FinaldenumireStrada.Text = m.Groups(3).Value.Replace("Str. ", "")
                                Finalnumar.Text = m.Groups(4).Value
                                Finalbloc.Text = m.Groups(5).Value
                                Finalscara.Text = m.Groups(6).Value
                                Finaletaj.Text = m.Groups(7).Value
                                Finalapartament.Text = m.Groups(8).Value
                            End If
                        End If
                    End If

                    Dim candidateNodes As XmlNodeList
                    Dim cod_umt As String
                    ' Invoice lines are tried first, and credit note lines are read only when
                    ' there are none, so a document never contributes both kinds.
                    candidateNodes = rt.SelectNodes("cac:InvoiceLine", nsmgr)
                    cod_umt = ""
                    ' j indexes the rows just added, so it matches Rows.Add only if DataGridView3
                    ' has no data rows when this loop starts.
                    Dim j As Integer = 0
                    If candidateNodes.Count = 0 Then
                        candidateNodes = rt.SelectNodes("cac:CreditNoteLine", nsmgr)
                    End If
                    For Each x2 As XmlNode In candidateNodes
                        DataGridView3.Rows.Add()
                        With DataGridView3.Rows(j)
                            Dim ctarifar As String = ""
                            Dim dmarfa As String = ""
                            ' These defaults apply when the line gives no value: purpose "101",
                            ' unit "H87" with an empty label, and weights "0.00".
                            Dim codscop As String = "101"
                            Dim codum As String = "H87"
                            Dim denum As String = ""
                            Dim gr_neta As String = zero
                            Dim gr_bruta As String = zero
                            Dim xval As String = ""
                            Dim referinta As String = ""
                            Dim poz As Integer
                            Dim cant As Decimal = 0
                            Dim cant2 As Decimal
                            cod_umt = ""
                            Dim x3 As XmlNode = x2.SelectSingleNode("cbc:InvoicedQuantity", nsmgr)
                            If Not IsNothing(x3) Then
                                ' Math.Abs makes credit-note quantities positive. If both
                                ' InvoicedQuantity and CreditedQuantity are present, the credited
                                ' one, read second, wins.
                                cant = Math.Abs(value_dec(x3))
                                x3 = x2.SelectSingleNode("cbc:InvoicedQuantity/@unitCode", nsmgr)
                                cod_umt = value_str(x3)
                                ' A unit code missing from ex.umt_d leaves codum as "H87". cod_umt
                                ' still keeps the raw code, so the weight conversion below can
                                ' still apply.
                                poz = Array.IndexOf(ex.umt_d, cod_umt)
                                If poz >= 0 Then
                                    codum = cod_umt
                                    denum = ex.umt_ro(poz)
                                End If
                            End If
                            x3 = x2.SelectSingleNode("cbc:CreditedQuantity", nsmgr)
                            If Not IsNothing(x3) Then
                                cant = Math.Abs(value_dec(x3))
                                x3 = x2.SelectSingleNode("cbc:CreditedQuantity/@unitCode", nsmgr)
                                cod_umt = value_str(x3)
                                poz = Array.IndexOf(ex.umt_d, cod_umt)
                                If poz >= 0 Then
                                    codum = cod_umt
                                    denum = ex.umt_ro(poz)
                                End If
                            End If
                            ' Mass units in UN/ECE Recommendation 20 codes are converted to
                            ' kilograms and rounded to two decimals. For example, 2500 GRM gives
                            ' 2.50, 3 DTN gives 300.00 and 1.2 TNE gives 1200.00. Any other unit
                            ' leaves the net weight at "0.00".
                            Select Case cod_umt
                                Case "GRM"
                                    cant2 = Math.Round(cant / 1000, 2)
                                    gr_neta = cant2.ToString("F2", nfi)
                                Case "DJ"
                                    cant2 = Math.Round(cant / 100, 2)
                                    gr_neta = cant2.ToString("F2", nfi)
                                Case "HGM"
                                    cant2 = Math.Round(cant / 10, 2)
                                    gr_neta = cant2.ToString("F2", nfi)
                                Case "KGM"
                                    gr_neta = cant.ToString("F2", nfi)
                                Case "DTN"
                                    cant2 = Math.Round(cant * 100, 2)
                                    gr_neta = cant2.ToString("F2", nfi)
                                Case "TNE"
                                    cant2 = Math.Round(cant * 1000, 2)
                                    gr_neta = cant2.ToString("F2", nfi)
                            End Select
                            ' Gross weight is set equal to net weight, because the line carries no
                            ' separate gross figure.
                            gr_bruta = gr_neta
                            Dim x5 As Decimal
                            x3 = x2.SelectSingleNode("cbc:LineExtensionAmount", nsmgr)
                            ' Line value is made positive, like quantity, so credit notes yield
                            ' positive amounts.
                            x5 = Math.Abs(value_dec(x3))
                            xval = x5.ToString("F2", nfi)
                            x3 = x2.SelectSingleNode("cac:Item/cbc:Name", nsmgr)
                            dmarfa = value_str(x3)
                            x3 = x2.SelectSingleNode("cac:Item/cac:SellersItemIdentification/cbc:ID", nsmgr)
                            referinta = value_str(x3)

                            Dim ncl As XmlNodeList = x2.SelectNodes("cac:Item/cac:CommodityClassification", nsmgr)
                            ' Only classifications whose listID is "TSP" set the tariff code. If
                            ' several match, the last one wins, and if none match the code stays
                            ' empty.
                            For Each xcl As Object In ncl
                                x3 = xcl.SelectSingleNode("cbc:ItemClassificationCode/@listID", nsmgr)
                                If value_str(x3) = "TSP" Then
                                    x3 = xcl.SelectSingleNode("cbc:ItemClassificationCode", nsmgr)
                                    ctarifar = value_str(x3)
                                End If
                            Next
                            .Cells("col_codTarifar").Value = ctarifar
                            .Cells("col_denumireMarfa").Value = dmarfa
                            .Cells("col_codScopOperatiune").Value = codscop
                            .Cells("col_cantitate").Value = cant.ToString("F2", nfi)
                            .Cells("col_codUnitateMasura").Value = codum
                            .Cells("col_codUnitateMasuraText").Value = denum
                            .Cells("col_greutateNeta").Value = gr_neta
                            .Cells("col_greutateBruta").Value = gr_bruta
                            .Cells("col_valoareLeiFaraTva").Value = xval
                            .Cells("col_refDeclarant").Value = referinta
                        End With
                        j = j + 1
                    Next

                    ' The fixed index 3 chooses which ex.trd_d code and ex.trd_ro label the
                    ' invoice row receives.
                    Dim k As Integer = 3
                    Dim nr_document As String = ""
                    Dim data_document As String = ""
                    ' "Factură" remains the remark unless the invoice or credit note type code is
                    ' found in ex.itc_d. In that case, the label at the same index in ex.itc_ro
                    ' replaces it.
                    Dim observatii As String = "Factură"
                    nr_document = value_str(rt.SelectSingleNode("cbc:ID", nsmgr))
                    data_document = value_str(rt.SelectSingleNode("cbc:IssueDate", nsmgr))
                    Dim ts As String = value_str(rt.SelectSingleNode("cbc:InvoiceTypeCode", nsmgr))
                    ' Credit notes carry CreditNoteTypeCode instead of InvoiceTypeCode, so that
                    ' code is read only when the invoice code is empty.
                    If ts = "" Then ts = value_str(rt.SelectSingleNode("cbc:CreditNoteTypeCode", nsmgr))
                    Dim poz3 As Integer = Array.IndexOf(ex.itc_d, ts)
                    If poz3 >= 0 Then
                        observatii = ex.itc_ro(poz3)
                    End If

                    ' A document row is added only with a number and a 10-character issue date,
                    ' the YYYY-MM-DD form UBL uses. It is written at index 0, so DataGridView2
                    ' must start empty.
                    If nr_document <> "" AndAlso data_document.Length = 10 Then
                        j = 0
                        DataGridView2.Rows.Add()
                        With DataGridView2.Rows(j)
                            .Cells("col_tipDocument").Value = ex.trd_d(k)
                            .Cells("col_tipDocumentText").Value = ex.trd_ro(k)
                            .Cells("col_numarDocument").Value = nr_document
                            .Cells("col_dataDocument").Value = data_document
                            .Cells("col_observatii").Value = observatii
                        End With
                    End If
                End If
            End Using
        End If
        ' These snapshots are taken after any XML prefill, so they hold the values as loaded
        ' rather than what the user later types.
        oldcodDeclarant = codDeclarant.Text
        oldpartenerComercialcod = partenerComercialcod.Text
        oldcodOrgTransport = codOrgTransport.Text

        ' Everything above runs while loaded is still False. loaded becomes True only once every
        ' control is filled.
        loaded = True
        recalcul()
        ' The handler is called directly with EventArgs.Empty, so it runs once on the final
        ' selection whether or not a change event has fired.
        codTipOperatiune_CheckedChanged(codTipOperatiune, EventArgs.Empty)
    End Sub
End Class
