' Parses a transport declaration whose root element is eTransport into an oTr record, and reads an
' identifier, a period and a name from caller-named attributes of a node into an oDe record.
' analyse_trxml checks the root name and takes the format version from the root namespace. It then
' validates the declarant code and reads the notification, vehicle change, confirmation and
' deletion sections by XPath against that namespace. Problems are collected into the returned
' string, so an empty string means none were found. Both routines fill the caller's record through
' ByRef rather than returning it.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports MongoDB.Driver.Linq
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Partial Public Class proces
    ''' <summary>
    ''' analiza XML format UIT offline
    ''' analizeaza etransport UIT
    ''' </summary>
    ''' <returns>
    ''' eroarea sau sir gol
    ''' myTr (ByRef) se completeaza cu datele din XML
    ''' </returns>
    Private Function analyse_trxml(ByVal xmld As System.Xml.XmlDocument, ByRef myTr As oTr)
        Dim xmlN As XmlNode = xmld.DocumentElement
        Dim sErr As String = ""
        Dim NSm As New XmlNamespaceManager(xmld.NameTable)
        ' Lowercasing makes the root match case-insensitive, so "eTransport" and "ETRANSPORT" both
        ' reach the first branch.
        Dim lN As String = xmlN.Name.ToLower

        Select Case lN
            Case "etransport"

                Dim cns As String = xmlN.OwnerDocument.DocumentElement.NamespaceURI.ToString 'namespace UIT
                If cns = "" Then
                    sErr = "Namespace inexistent"
                Else
                    Dim defNS As Integer = 0
                    ' A version is read only when the namespace splits into exactly six
                    ' colon-separated parts; the last part loses its "v", so "v2" gives ver 2. If
                    ' TryParse fails, defNS and therefore ver become 0. With any other part count,
                    ' ver keeps its previous value.
                    Dim ns() = cns.Split(New Char() {":"c})
                    If ns.Length = 6 Then
                        Int32.TryParse(ns(5).Replace("v", ""), defNS)
                        myTr.ver = defNS
                    End If

                    ' The "xsi" prefix is bound to the document's own namespace, not to XML Schema
                    ' instance. Without a prefix, XPath would not match these namespaced elements.
                    NSm.AddNamespace("xsi", xmlN.OwnerDocument.DocumentElement.NamespaceURI)
                    If Not IsNothing(xmlN.Attributes("codDeclarant")) Then
                        Dim cif = xmlN.Attributes("codDeclarant").Value
                        If verif_cif(cif) Then
                            ' The number is stored only after verif_cif accepts the code, and only
                            ' its digits are kept: "RO123" becomes 123.
                            myTr.cui = Long.Parse(Regex.Replace(cif, "[^\d]", ""))
                        Else
                            ' Each error ends with a separator, so several problems add up in one
                            ' string and the rest of the parsing still runs.
                            sErr &= "CIF incorect (" & cif & "), "
                        End If
                    Else
                        sErr &= "codDeclarant inexistent, "
                    End If

                    If Not IsNothing(xmlN.Attributes("refDeclarant")) Then
                        myTr.tr_ref =  xmlN.Attributes("refDeclarant").Value.Trim
                    End If

                    Dim xNod As XmlNode = xmlN.SelectSingleNode("xsi:notificare", NSm)
                    If Not IsNothing(xNod) Then
                        xNod = xmlN.SelectSingleNode("xsi:notificare/@codTipOperatiune", NSm) 'TIPUL OPERATIUNI
                        ' A non-numeric operation code leaves tr_tipop at 0, because TryParse
                        ' writes 0 on failure.
                        If Not IsNothing(xNod) Then Int32.TryParse(xNod.Value, myTr.tr_tipop)


                        ' recip_uit is shared by correction, confirmation, deletion and vehicle
                        ' change. The later lookups overwrite it, so the last UIT present in that
                        ' order wins.
                        xNod = xmlN.SelectSingleNode("xsi:notificare/xsi:corectie/@uit", NSm)        'UIT corectie
                        If Not IsNothing(xNod) Then myTr.recip_uit = xNod.Value

                        xNod = xmlN.SelectSingleNode("xsi:notificare/xsi:partenerComercial/@denumire", NSm)        'firma partener comercial
                        If Not IsNothing(xNod) Then myTr.firma_p = xNod.Value

                        xNod = xmlN.SelectSingleNode("xsi:notificare/xsi:dateTransport", NSm)        'firma transportator
                        If Not IsNothing(xNod) Then
                            If Not IsNothing(xNod.Attributes("nrVehicul")) Then
                                myTr.vehicul = xNod.Attributes("nrVehicul").Value
                            End If
                            If Not IsNothing(xNod.Attributes("nrRemorca1")) Then
                                ' Each trailer number is appended after the vehicle number with a
                                ' space. The Replace below collapses doubled spaces in a single
                                ' pass.
                                myTr.vehicul += " " & xNod.Attributes("nrRemorca1").Value
                            End If
                            If Not IsNothing(xNod.Attributes("nrRemorca2")) Then
                                myTr.vehicul += " " & xNod.Attributes("nrRemorca2").Value
                            End If
                            myTr.vehicul = myTr.vehicul.Replace("  ", " ")
                            If Not IsNothing(xNod.Attributes("denumireTransportator")) Then
                                myTr.firma_t = xNod.Attributes("denumireTransportator").Value
                            End If
                            If Not IsNothing(xNod.Attributes("denumireOrgTransport")) Then
                                ' When both carrier attributes are present, denumireOrgTransport
                                ' overrides denumireTransportator.
                                myTr.firma_t = xNod.Attributes("denumireOrgTransport").Value
                            End If

                            If Not IsNothing(xNod.Attributes("dataTransport")) Then
                                Try
                                    ' Only the exact pattern yyyy-MM-dd is accepted. A value with
                                    ' a time part or other separators is reported as an error, and
                                    ' tr_data stays unchanged.
                                    myTr.tr_data = DateTime.ParseExact(xNod.Attributes("dataTransport").Value, "yyyy-MM-dd", CultureInfo.InvariantCulture)
                                Catch ex As Exception
                                    sErr &= "dataTransport malformat: " & xNod.Attributes("dataTransport").Value & ","

                                End Try

                            End If
                        End If
                    End If

                    ' A vehicle change replaces the vehicle string built from the notification
                    ' rather than adding to it.
                    xNod = xmlN.SelectSingleNode("xsi:modifVehicul", NSm) 'modificare vehicul
                    If Not IsNothing(xNod) Then
                        If Not IsNothing(xNod.Attributes("nrVehicul")) Then
                            myTr.vehicul = xNod.Attributes("nrVehicul").Value
                        End If
                        If Not IsNothing(xNod.Attributes("nrRemorca1")) Then
                            myTr.vehicul += " " & xNod.Attributes("nrRemorca1").Value
                        End If
                        If Not IsNothing(xNod.Attributes("nrRemorca2")) Then
                            myTr.vehicul += " " & xNod.Attributes("nrRemorca2").Value
                        End If
                        myTr.vehicul = myTr.vehicul.Replace("  ", " ")

                    End If


                    xNod = xmlN.SelectSingleNode("xsi:confirmare/@uit", NSm)        'UIT confirmare
                    If Not IsNothing(xNod) Then myTr.recip_uit = xNod.Value

                    xNod = xmlN.SelectSingleNode("xsi:stergere/@uit", NSm)        'UIT stergere
                    If Not IsNothing(xNod) Then myTr.recip_uit = xNod.Value

                    xNod = xmlN.SelectSingleNode("xsi:modifVehicul/@uit", NSm)        'UIT modificare vehicul
                    If Not IsNothing(xNod) Then myTr.recip_uit = xNod.Value
                End If

            Case Else
                ' For any other root, only this error is returned and no field of myTr is filled.
                sErr = "format necunoscut: " & xmlN.Name
        End Select

        Return sErr
    End Function

    ''' <summary>
    ''' afla Firma/CUI/Perioada pt Payer, Ambalor,Verificator
    ''' </summary>
    Private Sub analyse_xml_getcl(ByRef rt As XmlNode, ByRef d As oDe, acif As String, aan As String, aluna As String, Optional ByVal aden As String = "")
        ' The caller passes the attribute names, so the same reader serves different roles.
        ' Non-digit characters are removed before conversion.
        If Not IsNothing(rt.Attributes(acif)) Then d.cui = CLng(Regex.Replace(rt.Attributes(acif).Value, "[^\d]", ""))
        ' The period is set only when both the year and month attributes exist; their values are
        ' joined with a dot.
        If Not IsNothing(rt.Attributes(aan)) And Not IsNothing(rt.Attributes(aluna)) Then d.luna = rt.Attributes(aan).Value & "." & rt.Attributes(aluna).Value
        ' The name is read only for numbers of at least 13 digits: 1234567890123 passes, and an
        ' 8-digit code does not. If the code attribute was absent, d.cui still holds whatever
        ' value it had before.
        If d.cui >= 1000000000000 Then '>= 13 cifre
            If Not IsNothing(rt.Attributes(aden)) Then d.firma = rt.Attributes(aden).Value
        End If
    End Sub

End Class
