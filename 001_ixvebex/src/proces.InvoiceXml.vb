' Turns invoice files into field values on an oFa record. extract_xml looks for the first embedded
' file named .xml in a PDF and hands its bytes to extract_xmlpkcs. That method accepts plain XML
' or a PKCS#7 signed envelope holding XML, and returns either the XML text or a message starting
' with "!". analyse_faxml takes a loaded XmlDocument and picks CII, UBL invoice, UBL credit note
' or a response header from the root element name. It copies identifiers, dates, parties, totals
' and currency into the oFa passed by reference, and returns the problems found as one string of
' comma-terminated messages.
Imports System.Windows.Forms
Imports System.IO

Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Globalization
Imports System.Xml

Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.Linq
Imports MongoDB.Driver.GridFS

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports OfficeOpenXml
Imports OfficeOpenXml.FormulaParsing.Utilities
Imports SharpCompress
Imports glob = ixvebex.Module1
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography.X509Certificates

Partial Public Class proces

    ''' <summary>
    ''' Returns the XML text held in the given bytes, or "!" followed by the collected error
    ''' messages. The bytes are first read as plain XML; only if that fails are they decoded as a
    ''' CMS/PKCS#7 signed message, and the embedded content is cleaned and parsed again.
    ''' </summary>
    Private Function extract_xmlpkcs(by As Byte()) As String
        Dim mys As New System.IO.MemoryStream(by) With {.Position = 0}
        Dim ss As New System.Xml.XmlDocument
        Dim sout As String
        Dim serr As String = ""

        'incearca intai sa extragi ca XML
        sout = ""
        ' The StreamReader decodes the bytes with its default encoding detection, and LoadXml is
        ' used only as a well-formedness test; the parsed document itself is not kept.
        Try
            sout = New System.IO.StreamReader(mys).ReadToEnd
            ss.LoadXml(sout)
        Catch ex As Exception
            ' A non-empty serr is what sends control on to the PKCS attempt; the message is kept
            ' so that a final failure reports both attempts.
            serr &= " XML:" & ex.Message
        End Try

        'inercare cu pkcs
        If serr = "" Then Return sout

        ' SignedCms.Decode throws on bytes that are not a CMS structure, which lands in the catch
        ' below and adds a " PCKS:" message.
        Try
            Dim ssc = New SignedCms
            ssc.Decode(by)

            ' The signed content is taken as UTF-8 text, whatever encoding its XML declaration
            ' names.
            sout = System.Text.Encoding.UTF8.GetString(ssc.ContentInfo.Content)

            'find first tag
            Dim mm As Match = Regex.Match(sout, "<[a-zA-Z\?][^<>]*>")
            Dim poz As Integer = 0
            If mm.Success Then
                poz = mm.Index
                If poz > 0 Then
                    sout = sout.Substring(poz)
                End If
                'find last >
                poz = sout.LastIndexOf(">")
                ' Cuts off anything after the last ">". For example, "<a>x</a>" followed by two
                ' trailing bytes becomes "<a>x</a>"; when ">" is already the last character, the
                ' text is left as it is.
                If poz > 0 And poz < (sout.Length - 1) Then sout = sout.Substring(0, poz + 1)
                ' The earlier plain-XML error is cleared here so that the re-parse below runs; if
                ' that re-parse fails, a new " PCKS-XML:" message is added instead.
                serr = ""
            Else
                serr &= " PCKS-XML: no tags found"
            End If
        Catch ex As Exception
            serr &= " PCKS:" & ex.Message
        End Try

        'incearca din nou sa interpretezi ca XML
        If serr = "" Then
            ' The cleaned content must parse as XML before it is returned; a parse failure adds a
            ' " PCKS-XML:" message and ends in the "!" result.
            Try
                ss.LoadXml(sout)
                Return sout
            Catch ex As Exception
                serr &= " PCKS-XML:" & ex.Message
            End Try
        End If

        ' Callers can tell failure from XML by the leading "!". For example, a failed plain parse
        ' plus a failed decode yields "!XML:<message> PCKS:<message>".
        If serr <> "" Then Return "!" & serr.Trim

        Return sout
    End Function

    ''' <summary>
    ''' Returns the XML from the first attachment in the PDF's EmbeddedFiles name tree whose UF name
    ''' ends in .xml, ignoring case. It returns "!" plus a message when something throws or when no
    ''' such attachment is found.
    ''' </summary>
    Public Function extract_xml(reader As PdfReader) As String
        Try

            Dim catalog As PdfDictionary = reader.Catalog
            Dim Names As PdfDictionary = catalog.GetAsDict(PdfName.NAMES)
            If Names IsNot Nothing Then
                Dim EmbeddedFiles As PdfDictionary = Names.GetAsDict(PdfName.EMBEDDEDFILES)
                If EmbeddedFiles IsNot Nothing Then
                    ' Only the NAMES array held directly in the EmbeddedFiles dictionary is read;
                    ' its entries alternate between a name string and a file specification
                    ' dictionary.
                    Dim FileArray As PdfArray = EmbeddedFiles.GetAsArray(PdfName.NAMES)
                    If Not IsNothing(FileArray) Then
                        ' Stepping by 2 lands i on each name string, so i + 1 is the file
                        ' specification that goes with it.
                        For i = 0 To FileArray.Size - 1 Step 2
                            Dim FileSpec As PdfDictionary = FileArray.GetAsDict(i + 1)
                            ' A file specification without a UF entry is skipped, even if its F
                            ' entry names an .xml file.
                            If Not IsNothing(FileSpec.GetAsString(PdfName.UF)) AndAlso FileSpec.GetAsString(PdfName.UF).ToString().ToUpper.EndsWith(".XML") Then

                                Dim EmbeddedFile As PdfDictionary = FileSpec.GetAsDict(PdfName.EF)
                                ' The embedded stream is looked up under the UF key of the EF
                                ' dictionary first, then under F.
                                Dim preader As PRStream = PdfReader.GetPdfObject(EmbeddedFile.GetAsIndirectObject(PdfName.UF))
                                If IsNothing(preader) Then preader = PdfReader.GetPdfObject(EmbeddedFile.GetAsIndirectObject(PdfName.F))
                                ' The loop stops at the first matching attachment: whatever
                                ' extract_xmlpkcs returns, including a "!" failure, is returned
                                ' without checking later attachments.
                                Dim bar As Byte() = PdfReader.GetStreamBytes(preader)

                                'incearca sa extragi pkcs
                                Return extract_xmlpkcs(bar)

                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception while walking the PDF objects, such as a missing EF dictionary,
            ' becomes a "!" message instead of propagating.
            Return "!Extract XML a eșuat: " & ex.Message
        End Try

        Return "!PDF nu conține fișier XML atașat"

    End Function

    ''' <summary>
    ''' Fills myFa from an invoice, credit note or response XML and returns the accumulated problems
    ''' as a string. An empty result means nothing was reported; each message ends with ", ".
    ''' </summary>
    Private Function analyse_faxml(xmld As XmlDocument, ByRef myFa As oFa)

        Dim root As XmlNode = xmld.DocumentElement
        Dim serr As String = ""
        Dim tip As String = root.Name.ToLower
        ' CII is tested first because "crossindustryinvoice" also contains "invoice" and would
        ' otherwise be taken by the UBL branch below.
        If tip.Contains("crossindustryinvoice") Then
            myFa.standard = "CII"
            ' The prefixes registered here are the ones the XPath expressions use, so they must
            ' match the document's namespace URIs or every lookup returns Nothing.
            Dim xnm As New System.Xml.XmlNamespaceManager(xmld.NameTable)
            xnm.AddNamespace("rsm", "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100")
            xnm.AddNamespace("ram", "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100")
            xnm.AddNamespace("udt", "urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100")

            Dim xNode As XmlNode

            'ID
            xNode = root.SelectSingleNode("rsm:ExchangedDocument/ram:ID", xnm)
            If Not IsNothing(xNode) Then
                myFa.fact_id = xNode.InnerText.Trim
            Else
                serr &= "rsm:ExchangedDocument/ram:ID inexistent, "
            End If

            'data
            xNode = root.SelectSingleNode("rsm:ExchangedDocument/ram:IssueDateTime/udt:DateTimeString", xnm)
            If Not IsNothing(xNode) Then
                Try
                    ' Only the first 8 characters are parsed as yyyyMMdd, so any time part is
                    ' ignored. The date is treated as being in the ROtime zone and converted to
                    ' UTC; text shorter than 8 characters or not a date ends in the malformat
                    ' message.
                    myFa.fact_data = TimeZoneInfo.ConvertTime(Date.ParseExact(xNode.InnerText.Trim.Substring(0, 8), "yyyyMMdd", CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                Catch ex As Exception
                    serr &= "ram:IssueDateTime malformat: " & xNode.InnerText.Trim & ", "
                End Try
            Else
                serr &= "ram:IssueDateTime inexistent, "
            End If

            'type code
            xNode = root.SelectSingleNode("rsm:ExchangedDocument/ram:TypeCode", xnm)
            If Not IsNothing(xNode) Then
                Try
                    ' Integer.Parse accepts surrounding whitespace but throws on anything
                    ' non-numeric, which is reported as malformat; fact_itc then keeps its
                    ' previous value.
                    myFa.fact_itc = Integer.Parse(xNode.InnerText)
                Catch ex As Exception
                    serr &= "ram:TypeCode malformat: " & xNode.InnerText.Trim & ", "
                End Try
            Else
                serr &= "ram:TypeCode inexistent, "
            End If

            'contract
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:ContractReferencedDocument/ram:IssuerAssignedID", xnm)
            ' The contract reference falls back to the procuring project ID when no contract
            ' document is present; if neither exists, fact_ctr is left untouched.
            If Not IsNothing(xNode) Then
                myFa.fact_ctr = xNode.InnerText.Trim
            Else
                xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SpecifiedProcuringProject/ram:ID", xnm)
                If Not IsNothing(xNode) Then
                    myFa.fact_ctr = xNode.InnerText.Trim
                End If
            End If

            'ordin
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerOrderReferencedDocument/ram:IssuerAssignedID", xnm)
            ' The order reference falls back to BuyerReference when there is no buyer order
            ' document.
            If Not IsNothing(xNode) Then
                myFa.fact_ord = xNode.InnerText.Trim
            Else
                xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerReference", xnm)
                If Not IsNothing(xNode) Then
                    myFa.fact_ord = xNode.InnerText.Trim
                End If
            End If

            'CIF furnizor
            Dim cif_f As String = ""
            ' The seller's code is looked up in a fixed order: the seller's tax registration, then
            ' the legal organization ID, then the tax representative's registration, then the
            ' seller's own ID. Only when all four are missing is an error added.
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SellerTradeParty/ram:SpecifiedTaxRegistration/ram:ID", xnm)
            If Not IsNothing(xNode) Then
                cif_f = xNode.InnerText.Trim.ToUpper()
            Else
                xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SellerTradeParty/ram:SpecifiedLegalOrganization/ram:ID", xnm)
                If Not IsNothing(xNode) Then
                    cif_f = xNode.InnerText.Trim.ToUpper()
                Else
                    xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SellerTaxRepresentativeTradeParty/ram:SpecifiedTaxRegistration/ram:ID", xnm)
                    If Not IsNothing(xNode) Then
                        cif_f = xNode.InnerText.Trim.ToUpper()
                    Else
                        xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SellerTradeParty/ram:ID", xnm)
                        If Not IsNothing(xNode) Then
                            cif_f = xNode.InnerText.Trim.ToUpper()
                        Else
                            serr &= "CIF furnizor inexistent, "
                        End If
                    End If
                End If
            End If
            ' Only a code accepted by verif_cif is stored, and its non-digits are stripped first,
            ' so "RO123" is stored as 123. An empty code was already reported as missing and is
            ' not reported a second time.
            If verif_cif(cif_f) Then
                myFa.cui_f = Long.Parse(Regex.Replace(cif_f, "[^\d]", ""))
            ElseIf cif_f <> "" Then
                serr &= "CIF furnizor incorect (" & cif_f & "), "
            End If
            ' A supplier name already set on myFa is kept; the document's names are used only to
            ' fill an empty field.
            If myFa.firma_f = "" Then
                xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SellerTradeParty/ram:SpecifiedLegalOrganization/ram:TradingBusinessName", xnm)
                If Not IsNothing(xNode) Then
                    myFa.firma_f = xNode.InnerText.Trim
                Else
                    xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:SellerTradeParty/ram:Name", xnm)
                    If Not IsNothing(xNode) Then
                        myFa.firma_f = xNode.InnerText.Trim
                    End If
                End If
            End If

            'cif cumparator
            Dim cif_c As String = ""
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerTradeParty/ram:SpecifiedTaxRegistration/ram:ID", xnm)
            If Not IsNothing(xNode) Then
                cif_c = xNode.InnerText.Trim.ToUpper()
            Else
                xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerTradeParty/ram:SpecifiedLegalOrganization/ram:ID", xnm)
                If Not IsNothing(xNode) Then
                    cif_c = xNode.InnerText.Trim.ToUpper()
                Else
                    xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerTradeParty/ram:ID", xnm)
                    If Not IsNothing(xNode) Then
                        cif_c = xNode.InnerText.Trim.ToUpper()
                    Else
                        serr &= "CIF cumpărător inexistent, "
                    End If
                End If
            End If
            'country
            Dim country As String = ""
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerTradeParty/ram:PostalTradeAddress/ram:CountryID", xnm)
            If Not IsNothing(xNode) Then
                country = xNode.InnerText.Trim.ToUpper()
            Else
                serr &= "Țară cumpărător inexistentă, "
            End If
            ' The buyer code is checked and stored only for a Romanian buyer; for any other
            ' country, or with no country, cui_c is left as it was and no code error is raised.
            If country = "RO" Then
                If verif_cif(cif_c) Then
                    myFa.cui_c = Long.Parse(Regex.Replace(cif_c, "[^\d]", ""))
                ElseIf cif_c <> "" Then
                    serr &= "CIF cumpărător incorect (" & cif_c & "), "
                End If
            End If
            If myFa.firma_c = "" Then
                xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerTradeParty/ram:SpecifiedLegalOrganization/ram:TradingBusinessName", xnm)
                If Not IsNothing(xNode) Then
                    myFa.firma_c = xNode.InnerText.Trim
                Else
                    xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:BuyerTradeParty/ram:Name", xnm)
                    If Not IsNothing(xNode) Then
                        myFa.firma_c = xNode.InnerText.Trim
                    End If
                End If
            End If

            ' The delivery party name overwrites firma_l whenever present, unlike the supplier and
            ' buyer names.
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeDelivery/ram:ShipToTradeParty/ram:Name", xnm)
            If Not IsNothing(xNode) Then
                myFa.firma_l = xNode.InnerText.Trim
            End If

            'aviz
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement/ram:DespatchAdviceReferencedDocument//ram:IssuerAssignedID", xnm)
            If Not IsNothing(xNode) Then
                myFa.aviz_id = xNode.InnerText.Trim
            End If

            'valoare
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeSettlement/ram:SpecifiedTradeSettlementHeaderMonetarySummation/ram:GrandTotalAmount", xnm)
            If Not IsNothing(xNode) Then
                ' If TryParse fails, fact_sum is set to 0 and no error is recorded.
                ' NumberStyles.Any with the invariant culture allows a "." decimal point and
                ' thousands separators.
                Decimal.TryParse(xNode.InnerText.Trim, NumberStyles.Any, NumberFormatInfo.InvariantInfo, myFa.fact_sum)
                xNode = root.SelectSingleNode("rsm:ExchangedDocument/ram:TypeCode", xnm)
                If Not IsNothing(xNode) Then
                    ' Type code 381 forces the total negative whatever its sign in the file, so
                    ' 150.00 and -150.00 both become -150.00.
                    If xNode.InnerText.Trim = "381" Then myFa.fact_sum = Math.Abs(myFa.fact_sum) * -1
                End If
            End If

            'valuta
            xNode = root.SelectSingleNode("rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeSettlement/ram:InvoiceCurrencyCode", xnm)
            If Not IsNothing(xNode) Then
                myFa.fact_mon = xNode.InnerText.Trim.ToUpper()
            End If

        ElseIf tip.Contains("invoice") Or tip.Contains("creditnote") Then
            ' UBL invoices and credit notes share one set of paths; their root element names
            ' differ, but the children read here sit directly under the root.
            Dim xnm As New System.Xml.XmlNamespaceManager(xmld.NameTable)
            xnm.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
            xnm.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")

            ' A root name containing "invoice" gets "UBL", and anything else reaching this branch,
            ' which has to contain "creditnote", gets "CN".
            If tip.Contains("invoice") Then
                myFa.standard = "UBL"
            Else
                myFa.standard = "CN"
            End If
            Dim xNode As XmlNode

            'ID
            xNode = root.SelectSingleNode("cbc:ID", xnm)
            If Not IsNothing(xNode) Then
                myFa.fact_id = xNode.InnerText.Trim
            Else
                serr &= "cbc:ID inexistent, "
            End If

            'data
            xNode = root.SelectSingleNode("cbc:IssueDate", xnm)
            If Not IsNothing(xNode) Then
                Try
                    ' UBL dates must be exactly yyyy-MM-dd, with no time part; they are converted
                    ' from ROtime to UTC just like the CII dates.
                    myFa.fact_data = TimeZoneInfo.ConvertTime(Date.ParseExact(xNode.InnerText.Trim, "yyyy-MM-dd", CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                Catch ex As Exception
                    serr &= "cbc:IssueDate malformat: " & xNode.InnerText.Trim & ", "
                End Try
            Else
                serr &= "cbc:IssueDate inexistent, "
            End If

            'type code
            xNode = root.SelectSingleNode("cbc:InvoiceTypeCode", xnm)
            ' Credit notes carry CreditNoteTypeCode instead of InvoiceTypeCode, so both are tried;
            ' the error messages still name InvoiceTypeCode.
            If IsNothing(xNode) Then xNode = root.SelectSingleNode("cbc:CreditNoteTypeCode", xnm)
            If Not IsNothing(xNode) Then
                Try
                    myFa.fact_itc = Integer.Parse(xNode.InnerText)
                Catch ex As Exception
                    serr &= "cbc:InvoiceTypeCode malformat: " & xNode.InnerText.Trim & ", "
                End Try
            Else
                serr &= "cbc:InvoiceTypeCode inexistent, "
            End If

            'contract
            xNode = root.SelectSingleNode("cac:ContractDocumentReference/cbc:ID", xnm)
            If Not IsNothing(xNode) Then
                myFa.fact_ctr = xNode.InnerText.Trim
            Else
                xNode = root.SelectSingleNode("cac:ProjectReference/cbc:ID", xnm)
                If Not IsNothing(xNode) Then
                    myFa.fact_ctr = xNode.InnerText.Trim
                End If
            End If

            'ordin
            xNode = root.SelectSingleNode("cac:OrderReference/cbc:ID", xnm)
            If Not IsNothing(xNode) Then
                myFa.fact_ord = xNode.InnerText.Trim
            Else
                xNode = root.SelectSingleNode("cbc:BuyerReference", xnm)
                If Not IsNothing(xNode) Then
                    myFa.fact_ord = xNode.InnerText.Trim
                End If
            End If

            'CIF furnizor
            Dim cif_f As String = ""
            ' A tax representative's CompanyID takes precedence over the supplier's own tax
            ' scheme, legal entity and party identification codes.
            xNode = root.SelectSingleNode("cac:TaxRepresentativeParty/cac:PartyTaxScheme/cbc:CompanyID", xnm)
            If Not IsNothing(xNode) Then
                cif_f = xNode.InnerText.Trim.ToUpper()
            Else
                xNode = root.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PartyTaxScheme/cbc:CompanyID", xnm)
                If Not IsNothing(xNode) Then
                    cif_f = xNode.InnerText.Trim.ToUpper()
                Else
                    xNode = root.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PartyLegalEntity/cbc:CompanyID", xnm)
                    If Not IsNothing(xNode) Then
                        cif_f = xNode.InnerText.Trim.ToUpper()
                    Else
                        xNode = root.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PartyIdentification/cbc:ID", xnm)
                        If Not IsNothing(xNode) Then
                            cif_f = xNode.InnerText.Trim.ToUpper()
                        Else
                            serr &= "CIF furnizor inexistent, "
                        End If
                    End If
                End If
            End If
            If verif_cif(cif_f) Then
                myFa.cui_f = Long.Parse(Regex.Replace(cif_f, "[^\d]", ""))
            ElseIf cif_f <> "" Then
                serr &= "CIF furnizor incorect (" & cif_f & "), "
            End If
            If myFa.firma_f = "" Then
                xNode = root.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName", xnm)
                If Not IsNothing(xNode) Then
                    myFa.firma_f = xNode.InnerText.Trim
                Else
                    xNode = root.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cac:PartyName/cbc:Name", xnm)
                    If Not IsNothing(xNode) Then
                        myFa.firma_f = xNode.InnerText.Trim
                    End If
                End If
            End If

            'cif cumparator
            Dim cif_c As String = ""
            xNode = root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PartyTaxScheme/cbc:CompanyID", xnm)
            If Not IsNothing(xNode) Then
                cif_c = xNode.InnerText.Trim.ToUpper()
            Else
                xNode = root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PartyLegalEntity/cbc:CompanyID", xnm)
                If Not IsNothing(xNode) Then
                    cif_c = xNode.InnerText.Trim.ToUpper()
                Else
                    xNode = root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PartyIdentification/cbc:ID", xnm)
                    If Not IsNothing(xNode) Then
                        cif_c = xNode.InnerText.Trim.ToUpper()
                    Else
                        serr &= "CIF cumpărător inexistent, "
                    End If
                End If
            End If
            'country
            Dim country As String = ""
            xNode = root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PostalAddress/cac:Country/cbc:IdentificationCode", xnm)
            If Not IsNothing(xNode) Then
                country = xNode.InnerText.Trim.ToUpper()
            Else
                serr &= "Țară cumpărător inexistentă, "
            End If
            ' As in the CII branch, the buyer code is stored only for a buyer whose country code
            ' is RO.
            If country = "RO" Then
                If verif_cif(cif_c) Then
                    myFa.cui_c = Long.Parse(Regex.Replace(cif_c, "[^\d]", ""))
                ElseIf cif_c <> "" Then
                    serr &= "CIF cumpărător incorect (" & cif_c & "), "
                End If
            End If
            If myFa.firma_c = "" Then
                xNode = root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName", xnm)
                If Not IsNothing(xNode) Then
                    myFa.firma_c = xNode.InnerText.Trim
                Else
                    xNode = root.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cac:PartyName/cbc:Name", xnm)
                    If Not IsNothing(xNode) Then
                        myFa.firma_c = xNode.InnerText.Trim
                    End If
                End If
            End If

            xNode = root.SelectSingleNode("cac:Delivery/cac:DeliveryParty/cac:PartyName/cbc:Name", xnm)
            If Not IsNothing(xNode) Then
                myFa.firma_l = xNode.InnerText.Trim
            End If

            'aviz
            xNode = root.SelectSingleNode("cac:DespatchDocumentReference/cbc:ID", xnm)
            If Not IsNothing(xNode) Then
                myFa.aviz_id = xNode.InnerText.Trim
            End If

            'valoare
            xNode = root.SelectSingleNode("cac:LegalMonetaryTotal/cbc:TaxInclusiveAmount", xnm)
            If Not IsNothing(xNode) Then
                Decimal.TryParse(xNode.InnerText.Trim, NumberStyles.Any, NumberFormatInfo.InvariantInfo, myFa.fact_sum)
                ' Every credit note total is stored as a negative number, regardless of its type
                ' code.
                If tip.Contains("creditnote") Then myFa.fact_sum = Math.Abs(myFa.fact_sum) * -1
            End If

            'valuta
            xNode = root.SelectSingleNode("cbc:DocumentCurrencyCode", xnm)
            If Not IsNothing(xNode) Then
                myFa.fact_mon = xNode.InnerText.Trim.ToUpper()
            End If

            'raspuns anaf
        ElseIf tip.Contains("header") Then
            ' Response headers get an open time window from Date.MinValue to 30 days ahead. The
            ' acknowledgement case below then sets time_stop back to Date.MinValue.
            myFa.time_start = Date.MinValue
            myFa.time_stop = Date.Now.AddDays(30)

            'erori 
            Dim errNodes As System.Xml.XmlNodeList = xmld.GetElementsByTagName("Error")
            ' Error elements are matched by local tag name anywhere in the document. Their
            ' presence sets state 22 and gathers every errorMessage into stare_text, separated by
            ' spaces.
            If errNodes.Count > 0 Then
                myFa.stare_tip = 22
                myFa.stare_text = "Răspunsul conține erori:"
                For Each xerr As System.Xml.XmlNode In errNodes
                    myFa.stare_text &= " " & xerr.Attributes("errorMessage").Value
                Next
            ElseIf Not IsNothing(root.Attributes("message")) AndAlso Not IsNothing(root.Attributes("index_incarcare")) Then
                'timp
                myFa.time_stop = Date.MinValue

                ' A header with both message and index_incarcare attributes is treated as an
                ' acknowledgement for an earlier upload.
                myFa.standard = "RASP"
                ' Long.Parse throws on a non-numeric index_incarcare, and that exception leaves
                ' this method uncaught.
                myFa.rasp_id = Long.Parse(root.Attributes("index_incarcare").Value)

                ' The first record in the "fa" collection whose recip_id equals the upload index
                ' supplies the parties, invoice identity, date, contract and order. If there is no
                ' match, those fields keep their current values.
                Dim dbf = db.GetCollection(Of oFa)("fa").Find(Builders(Of oFa).Filter.Eq("recip_id", myFa.rasp_id)).FirstOrDefault

                If Not IsNothing(dbf) Then
                    myFa.firma_f = dbf.firma_f
                    myFa.cui_f = dbf.cui_f
                    myFa.firma_c = dbf.firma_c
                    myFa.cui_c = dbf.cui_c
                    myFa.fact_id = dbf.fact_id
                    myFa.fact_data = dbf.fact_data
                    myFa.fact_ctr = dbf.fact_ctr
                    myFa.fact_ord = dbf.fact_ord

                End If

            End If

        Else
            ' For an unknown root, serr is replaced rather than appended, and no fields are read
            ' from the document.
            serr = "format necunoscut: " & root.Name
        End If

        'adjust contract
        If myFa.tip = "T" AndAlso myFa.cui = 0 Then
            ' For tip "T" with no cui yet, type code 389 takes the buyer's code and every other
            ' type takes the supplier's. For example, itc 380 copies cui_f.
            If myFa.fact_itc = 389 Then
                myFa.cui = myFa.cui_c
            Else
                myFa.cui = myFa.cui_f
            End If
        End If


        ' All whitespace is removed, so "CT 12 / A" becomes "CT12/A". Regex.Replace throws on
        ' Nothing, so fact_ctr and fact_ord must hold strings by the time they reach this point.
        myFa.fact_ctr = Regex.Replace(myFa.fact_ctr, "\s", "")
        myFa.fact_ord = Regex.Replace(myFa.fact_ord, "\s", "")

        ' The fact_ctri and fact_ordi copies receive the whitespace-free values.
        myFa.fact_ctri = myFa.fact_ctr
        myFa.fact_ordi = myFa.fact_ord

        ' The caller decides from this string whether the extraction had problems.
        Return serr
    End Function


End Class
