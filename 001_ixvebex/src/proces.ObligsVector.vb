' Decides whether a company's filings are complete for the month in anlu, stamps a footer on each
' PDF page, and merges invoice lines for an XML invoice. vectorcomplet first turns each category-2
' entry of myCf.vector into keys of the form obligation_yyyy.MM, putting required ones in obls and
' the rest in opls. It then reads filed documents from the MongoDB "de" collection and marks each
' key that one of their payments covers. Documents that matched a key are collected in des and
' ids. pdfevents is a page-event handler for an iTextSharp writer, and fxml.addItem merges
' identical invoice lines by summing their quantities.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Globalization
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml.Serialization
Imports System.Net.Mail
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Net.Imap
Imports MimeKit
Imports MimeKit.Cryptography
Imports MongoDB.Bson.Serialization.Attributes
Imports ExcelLibrary.SpreadSheet

Partial Public Class proces

    Partial Public Class obligsVector
        ''' <summary>
        ''' Returns True only when every key left in obls is marked True, so an empty obls also
        ''' gives True; obls, opls, des and ids are shared with the rest of the class.
        ''' </summary>
        Public Function vectorcomplet() As Boolean
            ' Once any quarterly obligation from the D112 list sets this flag, it stays True for
            ' all later entries and for the payment matching below.
            Dim aocon As Boolean = False
            ' Both dictionaries are cleared so that each call rebuilds them; des and ids are not
            ' cleared here.
            obls.Clear()
            opls.Clear()
            Dim datTer, datTes, datSta, datSi1 As Date
            ' For anlu = 2023-04-15 this gives datTer 2022-12-01, datTes 2023-06-01, datSta
            ' 2023-12-01 and datSi1 2023-03-15, so lunasi1 is "2023.03".
            datTer = New Date(anlu.AddYears(-1).Year, 12, 1) '"D212"
            datTes = New Date(anlu.Year, 6, 1)
            datSta = New Date(anlu.Year, 12, 1)
            datSi1 = anlu.AddMonths(-1)
            Dim lunasi1 As String = datSi1.ToString("yyyy.MM")
            ' Holds obligation codes that fall inside their validity window but are not due this
            ' month, so that later payments for them are not added as extra keys.
            Dim ola As New List(Of String)
            For Each ov As oVect In myCf.vector
                Dim dase As Boolean = False
                Dim cotip As String = ""
                ' For each entry, datGen is set to the reference month of the period being
                ' checked, and dase is set when that period is due in this month.
                If ov.cat = 2 Then
                    Dim datGen As Date = anlu
                    If ov.obe = "130" Then
                        If anlu.Month = 12 And anlu.Year = 2021 Then
                            datGen = datTes
                            dase = True
                        ElseIf anlu.Month = 6 And anlu.Year = 2022 Then
                            datGen = datTer
                            dase = True
                        ElseIf Not (anlu.Month = 7 And anlu.Year = 2021) And Not (anlu.Month = 1 And anlu.Year = 2022) Then
                            ' For example, with per = 3 and anlu in April, datSi1 is in March and
                            ' 3 Mod 3 = 0, so March is taken as due. With anlu in March, 2 Mod 3
                            ' is not 0, so nothing is due.
                            If datSi1.Month Mod ov.per = 0 Then
                                datGen = datSi1
                                dase = True
                            End If
                        End If
                    ElseIf {"120", "121"}.Contains(ov.obe) Then
                        If anlu.Month = 6 And anlu.Year >= 2022 And anlu.Year <= 2026 Then
                            datGen = datTer
                            dase = True
                        ElseIf Not (anlu.Month = 1 And anlu.Year >= 2022 And anlu.Year <= 2026) Then
                            If datSi1.Month Mod ov.per = 0 Then
                                datGen = datSi1
                                dase = True
                            End If
                        End If
                    ElseIf {"100", "102", "103", "105", "750"}.Contains(ov.obe) Then
                        ' For 2022 to 2026, June points every code except 750 at the previous
                        ' December. The next branch skips January to March for those codes, while
                        ' 750 always passes that check.
                        If (((anlu.Month = 6 And anlu.Year >= 2022 And anlu.Year <= 2026)) And Not (ov.obe = "750")) Then
                            datGen = datTer
                            dase = True
                        ElseIf Not (((anlu.Month < 4 And anlu.Year >= 2022 And anlu.Year <= 2026)) And Not (ov.obe = "750")) Then
                            If ov.ter = anlu.Month Then
                                datGen = datTer
                                If ov.ter = 12 Then datGen = datSta
                                dase = True
                            ElseIf anlu.Month > 1 AndAlso datSi1.Month Mod ov.per = 0 Then
                                datGen = datSi1
                                dase = True
                            End If
                        End If
                    ElseIf ov.per = 12 Then
                        ' And binds tighter than Or, so this reads as ter = Month Or (ter = 0 And
                        ' Month = 1).
                        If ov.ter = anlu.Month Or ov.ter = 0 And anlu.Month = 1 Then
                            datGen = datTer
                            dase = True
                        End If
                    ElseIf ov.per = 6 Then
                        If ov.ter = anlu.Month Or ov.ter = 0 And anlu.Month = 1 Then
                            datGen = datTer
                            dase = True
                        End If
                        ' This test runs after the one above, so when both match, datTes replaces
                        ' datTer.
                        If ov.tes = anlu.Month Or ov.tes = 0 And anlu.Month = 7 Then
                            datGen = datTes
                            dase = True
                        End If
                    Else
                        If datSi1.Month Mod ov.per = 0 Then
                            datGen = datSi1
                            dase = True
                        End If
                    End If
                    Dim luna_stop, luna_start As String
                    ' Despite its name, luna_stop is the first month of the period. For per = 3
                    ' and datGen = 2023.03, it is "2023.01" and luna_start is "2023.03".
                    ' Zero-padded yyyy.MM strings sort like dates, which lets the window test
                    ' below compare them as strings.
                    luna_stop = datGen.AddMonths(-ov.per + 1).ToString("yyyy.MM")
                    luna_start = datGen.ToString("yyyy.MM")
                    If ov.luna_start <= luna_start AndAlso (ov.luna_stop >= luna_stop Or ov.luna_stop = "") Then
                        Select Case ov.obe
                            ' Any listed code gets the D112 type, and a quarterly one among them
                            ' switches on aocon.
                            Case "602", "412", "483", "486", "481", "482", "485", "432", "480", "484", "487", "611", "451", "461", "619", "469", "622", "471", "623", "464", "624", "472", "625", "473", "474", "441", "607", "457", "458", "459", "488", "499", "699", "413", "418", "411", "416", "433", "438", "435", "437", "431", "442", "443", "440", "439", "422", "421", "423", "444", "445", "446", "447", "449", "448", "419", "424", "616", "462", "452", "453", "463", "465", "466", "615", "122", "613"
                                cotip = "D112"
                                If ov.per = 3 Then aocon = True
                        End Select
                        ' Entries that are in their window but not due are only recorded in ola.
                        If dase Then
                            Dim ko As String = ov.obe & "_" & luna_start
                            If Not obls.ContainsKey(ko) Then
                                If (cotip = "D112") AndAlso aocon Then
                                    ' Splits the period into keys for datGen and the two months
                                    ' before it. Each month is checked against the window on its
                                    ' own, so months outside the window are left out.
                                    For po As Integer = 0 To 2
                                        luna_start = datGen.AddMonths(-po).ToString("yyyy.MM")
                                        If ov.luna_start <= luna_start AndAlso (ov.luna_stop >= luna_start Or ov.luna_stop = "") Then
                                            If ov.nec = True Then
                                                obls.Add(ov.obe & "_" & luna_start, False)
                                            Else
                                                opls.Add(ov.obe & "_" & luna_start, False)
                                            End If
                                        End If
                                    Next
                                Else
                                    If ov.nec = True Then
                                        obls.Add(ko, False)
                                    Else
                                        opls.Add(ko, False)
                                    End If
                                End If
                            End If
                        Else
                            If Not ola.Contains(ov.obe) Then ola.Add(ov.obe)
                        End If
                    End If
                End If
            Next
            Dim dec As IMongoCollection(Of oDe) = mydb.GetCollection(Of oDe)("de")
            Dim filtreaza As FilterDefinition(Of oDe)
            ' Loads documents for this company whose luna runs from January of the previous year
            ' to December of the current year, with stare_tip 20 or 21.
            filtreaza = Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Eq(Of Long)("cui", myCf._id), Builders(Of oDe).Filter.Gte(Of String)("luna", anlu.AddYears(-1).ToString("yyyy") & ".01"), Builders(Of oDe).Filter.Lte(Of String)("luna", anlu.ToString("yyyy") & ".12"), Builders(Of oDe).Filter.In(Of Integer)("stare_tip", {20, 21}))
            Dim totde As List(Of oDe) = dec.Find(filtreaza).ToList
            For Each deco As oDe In totde
                Dim amg As Boolean = False
                For Each pla As oPlata In deco.plati
                    Dim Kod As String = ""
                    ' For D212 the key uses December of the year before the document's month,
                    ' matching datTer. For example, luna "2023.05" gives oblig_2022.12.
                    If deco.tip = "D212" Then
                        Kod = pla.oblig & "_" & (Integer.Parse(deco.luna.Substring(0, 4)) - 1) & ".12"
                    Else
                        Kod = pla.oblig & "_" & deco.luna
                    End If
                    If Not (obls.ContainsKey(Kod) Or opls.ContainsKey(Kod)) Then
                        ' If no key matches exactly, payments coded 101 to 107 fold into a
                        ' required 100 key for the same month, and payments coded 121 to 127 fold
                        ' into a 120 key.
                        If (pla.oblig >= "101" AndAlso pla.oblig <= "107") AndAlso (obls.ContainsKey("100" & "_" & deco.luna)) Then
                            Kod = "100" & "_" & deco.luna
                        End If
                        If (pla.oblig >= "121" AndAlso pla.oblig <= "127") AndAlso (obls.ContainsKey("120" & "_" & deco.luna)) Then
                            Kod = "120" & "_" & deco.luna
                        End If
                    End If
                    If obls.ContainsKey(Kod) Then
                        obls(Kod) = True
                        amg = True
                    Else
                        ' A paid optional key is moved into obls already marked True, so it counts
                        ' toward the result.
                        If opls.ContainsKey(Kod) Then
                            obls.Add(Kod, True)
                            opls.Remove(Kod)
                            amg = True
                        Else
                            Dim cod As String = pla.oblig
                            If Not ola.Contains(cod) Then
                                If (pla.oblig >= "101" AndAlso pla.oblig <= "107") Then
                                    cod = "100"
                                End If
                                If (pla.oblig >= "121" AndAlso pla.oblig <= "127") Then
                                    cod = "120"
                                End If
                            End If
                            ' A payment that matches no key is still added as fulfilled if its
                            ' document is for last month. Documents of type D112 are excluded
                            ' while aocon is on, as are codes recorded in ola.
                            If deco.luna = lunasi1 AndAlso Not (deco.tip = "D112" And aocon) AndAlso Not ola.Contains(cod) Then
                                obls.Add(Kod, True)
                                amg = True
                            End If
                        End If
                    End If
                Next
                ' Only documents that fulfilled at least one key are kept in des and ids.
                If amg Then
                    des.Add(deco)
                    ids.Add(deco._id)
                End If
            Next
            ' The result is the logical And of all obls values.
            Dim cf As Boolean = True
            For Each marfa As KeyValuePair(Of String, Boolean) In obls
                cf = cf And marfa.Value
            Next
            Return cf
        End Function
    End Class
    ''' <summary>
    ''' OnEndPage runs as each page ends and writes the page number and a fixed notice in 7-point
    ''' Times.
    ''' </summary>
    Public Class pdfevents
        Inherits iTextSharp.text.pdf.PdfPageEventHelper
        Public Overrides Sub OnEndPage(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document)
            Dim cb As PdfContentByte = writer.DirectContent
            Dim fnt As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Times", 7)
            Dim ct As ColumnText = New ColumnText(cb)
            ' The column box sits at x 20 to 160 and y 20 to 30, measured in points from the
            ' bottom-left corner, so the text lands at the bottom of the page.
            ct.SetSimpleColumn(20.0F, 20.0F, 160.0F, 30.0F)
            ct.AddElement(New Paragraph(10, CStr(writer.PageNumber) & " | Acest document are caracter informativ.", fnt))
            ct.Go()
        End Sub
    End Class

    Private Class oTrez
        Public cod As String = ""
        Public nr As Integer = 1
    End Class

    Private Class oFavrez
        Public Property stare As String = "ok"
        Public Property Messages As New List(Of oFavmsg)
    End Class
    Private Class oFavmsg
        Public Property message As Object
    End Class

    Partial Public Class fxml
        Public pr As proces
        ''' <summary>
        ''' A new ObjectId is made for each instance when it is created.
        ''' </summary>
        Public factura_id As ObjectId = ObjectId.GenerateNewId()
        Public ContractID As String = ""
        Public termen As Integer = 0
        Public Supplier, Customer As oCf
        Private Items As New Dictionary(Of String, oGi)
        ''' <summary>
        ''' en-US formatting gives "." as the decimal separator whatever the thread culture is.
        ''' </summary>
        Private nfi As System.Globalization.NumberFormatInfo = New CultureInfo("en-US").NumberFormat
        Private Const cotaTVA As Integer = 19
        Public Sub addItem(Name As String, Description As String, unitCode As String, Quantity As Decimal, PriceAmount As Decimal)
            ' The local unit names are mapped to the codes H87, MON and HUR before the merge key
            ' is built. Other units pass through unchanged.
            If unitCode = "buc" Then unitCode = "H87"
            If unitCode = "lună" Then unitCode = "MON"
            If unitCode = "oră" Then unitCode = "HUR"
            ' The price is turned into text with the current culture, so equal prices always give
            ' the same key.
            Dim hm As String = Name & ":" & Description & ":" & unitCode & ":" & PriceAmount
            If Not Items.ContainsKey(hm) Then
                Items.Add(hm, New oGi With {.Name = Name, .Description = Description, .unitCode = unitCode, .PriceAmount = PriceAmount})
            End If
            ' Items with the same name, description, mapped unit and price are merged. The running
            ' total keeps the two decimals that a quantity is entered with (Dialog23), so half an
            ' hour stays 0.5.
            Items(hm).Quantity = Decimal.Add(Items(hm).Quantity, Quantity)
            ' Math.Round rounds half to even by default, so a running total of 0.125 becomes 0.12.
            Items(hm).Quantity = Math.Round(Items(hm).Quantity, 2)
        End Sub
    End Class

End Class
