' Turns fiscal cash-register XML reports into an oRz summary, deletes old files and empty folders
' under a directory, and queries a VAT-status JSON web service. analyse_amef chooses one of three
' parsing branches from the fourth colon-separated part of the root xmlns. Each branch fills the
' report id fields, the receipt count and total, per-rate VAT entries in coteZ and payment totals
' in pl. Every branch then goes through the same rounding step. get_tva records its outcome in tts
' under key "dv" when it calls the primary endpoint.
Imports IO = System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Security
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Math
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports System.Globalization
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports SharpCompress.Common
Imports SharpCompress.Archives
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography.Pkcs
Imports System.Net.Mail

Partial Public Class proces

#Region "Aplicatie Declaratii electronice ANAF"

    ''' <summary>
    ''' Returns a two-element object array of {oRz, error message}, where the message is empty on
    ''' success. On an exception the oRz may be Nothing or only partly filled. An unknown report
    ''' type leaves rsp as Nothing, so the rounding at the end throws and the caught message is
    ''' returned with Nothing.
    ''' </summary>
    Private Function analyse_amef(xmld As XmlDocument)
        Dim top As XmlNode = xmld.DocumentElement

        '*** se extrage tipulXML
        Dim tip_xml As String = ""
        Dim rsp As oRz = Nothing
        If Not IsNothing(top.Attributes("xmlns")) Then
            ' This runs before the Try, so a namespace with fewer than four colon-separated
            ' segments throws to the caller instead of being returned as a message.
            tip_xml = top.Attributes("xmlns").Value.Split(":")(3).ToUpper
        End If
        Try

            Select Case tip_xml
                Case "A4201"
                    ' "A4201"    operatiuni de plati si incasari
                    Dim xroot As XmlNode = xmld.GetElementsByTagName("rSV").Item(0)
                    Dim idR As String = xroot.Attributes("idR").Value.ToString
                    ' idR is read by position: chars 0–9 give nui, 10–17 a yyyyMMdd date and 24–27
                    ' zet, so it needs at least 28 characters. For example "1234567890" +
                    ' "20240115" + six more chars + "0042" gives nui 1234567890, data 2024-01-15
                    ' and zet 42.
                    rsp = New oRz With {._id = idR, .nui = Long.Parse(idR.Substring(0, 10)),
                            .data = Date.ParseExact(idR.Substring(10, 8), "yyyyMMdd", CultureInfo.InvariantCulture),
                            .zet = Integer.Parse(idR.Substring(24, 4)),
                            .nrB = Integer.Parse(xroot.Attributes("nrB").Value)
                            }

                    ' 13.11.2023 se considera timplul de Romania
                    rsp.data = TimeZoneInfo.ConvertTime(rsp.data, ROtime, TimeZoneInfo.Utc)

                    Dim chl As XmlNodeList = xmld.GetElementsByTagName("act")
                    For Each child As Object In chl
                        ' Only act elements with tipAct "1" are counted. Every other act is
                        ' ignored for totals and VAT.
                        If child.Attributes("tipAct").Value = "1" Then
                            'val adaugauta
                            Dim vR As New oRzc With {.valOp = Decimal.Parse(child.Attributes("totAct").Value, CultureInfo.InvariantCulture)}
                            With rsp
                                ' Every counted amount, negative or zero included, adds to totB.
                                ' Only positive amounts reach the VAT grouping below.
                                .totB += vR.valOp

                                If vR.valOp > 0 Then
                                    '** calcul TVA
                                    '** solutie temporara, calcul cota 

                                    '** daca cumvea se calculeaza CotaK corect in XML pt xls  "cota_act"

                                    Dim kt As Integer = 0
                                    If Not IsNothing(child.Attributes("cota_act")) Then
                                        kt = Integer.Parse(child.Attributes("cota_act").Value)
                                    End If
                                    ' The rate is a whole percent, and VAT is backed out of the
                                    ' gross amount. For valOp 119 and kt 19: cb1 = round(119/1.19,
                                    ' 2) = 100, so tva = 19. With no cota_act attribute, kt stays
                                    ' 0 and tva stays 0.
                                    If kt > 0 Then
                                        Dim cb1 As Double = Math.Round(vR.valOp / (1 + kt / 100), 2)
                                        vR.tva = CDec(Math.Round(vR.valOp - cb1, 2))
                                    End If
                                    If vR.valOp <> 0 Then
                                        ' The first entry for a rate stores vR itself. Later
                                        ' entries for the same rate add their net value and VAT
                                        ' into it.
                                        If .coteZ.ContainsKey(kt) Then
                                            .coteZ.Item(kt).valOp += vR.valOp
                                            .coteZ.Item(kt).tva += vR.tva
                                        Else
                                            .coteZ.Add(kt, vR)
                                        End If
                                    End If
                                End If
                            End With
                        End If
                    Next
                    '** formele de plata sunt pe fiecare saldu coditorin plat fiacrui iban declarat

                    chl = xmld.GetElementsByTagName("pl")
                    For Each chp As Object In chl
                        ' Only RON payments count. CDbl(tipP) throws on a non-numeric type, which
                        ' ends parsing through the Catch. Type "0" is skipped.
                        If chp.Attributes("monPl").Value.ToString = "RON" Then
                            Dim tipP As String = chp.Attributes("tipP").Value.ToString
                            Dim valp As Decimal = Decimal.Parse(chp.Attributes("valPl").Value, CultureInfo.InvariantCulture)
                            If CDbl(tipP) = 0 Then
                            Else
                                With rsp
                                    If .pl.ContainsKey(tipP) Then
                                        .pl(tipP) += valp
                                    Else
                                        .pl.Add(tipP, valp)
                                    End If
                                End With
                            End If
                        End If
                    Next
                Case "A4202"
                    Dim xroot As XmlNode = xmld.GetElementsByTagName("rT").Item(0)
                    Dim idR As String = xroot.Attributes("idR").Value

                    ' A4202 takes its total directly from the valB attribute instead of summing
                    ' acts.
                    rsp = New oRz With {._id = idR, .nui = Long.Parse(idR.Substring(0, 10)),
                            .data = Date.ParseExact(idR.Substring(10, 8), "yyyyMMdd", CultureInfo.InvariantCulture),
                            .zet = Integer.Parse(idR.Substring(24, 4)),
                            .nrB = Integer.Parse(xroot.Attributes("nrB").Value),
                             .totB = Decimal.Parse(xroot.Attributes("valB").Value, CultureInfo.InvariantCulture)
                             }

                    ' The parsed midnight is treated as ROtime and converted to UTC. If ROtime is
                    ' two hours ahead, 2024-01-15 00:00 becomes 2024-01-14 22:00 UTC.
                    rsp.data = TimeZoneInfo.ConvertTime(rsp.data, ROtime, TimeZoneInfo.Utc)

                    '** solutie cu bd
                    Dim chl As XmlNodeList = xmld.GetElementsByTagName("coteZ")
                    For Each chz As Object In chl
                        ' Only VAT and rate are read, so the gross value is rebuilt from them.
                        ' With tva 19 and cota 19, valOp = 19 + round(19/19*100, 2) = 119.
                        Dim vR As New oRzc With {.tva = Decimal.Parse(chz.Attributes("tva").Value, CultureInfo.InvariantCulture)}
                        Dim cota As Integer = Integer.Parse(chz.Attributes("cota").Value)
                        If cota > 0 Then
                            '** corectia cand exista val fara tva
                            vR.valOp = vR.tva + Math.Round(vR.tva / cota * 100, 2)
                        End If
                        ' Zero-rate entries are kept even with a zero value, so that the step
                        ' below can fill them.
                        If vR.valOp <> 0 Or cota = 0 Then
                            If rsp.coteZ.ContainsKey(cota) Then
                                rsp.coteZ(cota).valOp += vR.valOp
                                rsp.coteZ(cota).tva += vR.tva
                            Else
                                rsp.coteZ.Add(cota, vR)
                            End If
                        End If
                    Next
                    ' The zero-rate gross is whatever part of totB the other rates do not cover.
                    ' With totB 200 and rate 19 at 119, coteZ(0).valOp becomes 81, overwriting any
                    ' value already summed there.
                    If rsp.coteZ.ContainsKey(0) Then
                        rsp.coteZ(0).valOp = rsp.totB
                        For Each it In rsp.coteZ
                            If CDbl(it.Key) <> 0 Then
                                rsp.coteZ(0).valOp -= it.Value.valOp
                            End If
                        Next
                    End If
                    ' The whole total is booked under payment type "3", since no pl elements are
                    ' read for this report type.
                    rsp.pl.Add("3", rsp.totB)

                Case "A4203"
                    Dim xroot As XmlNode = xmld.GetElementsByTagName("rB").Item(0)
                    Dim idR As String = xroot.Attributes("idR").Value

                    rsp = New oRz With {._id = idR, .nui = Long.Parse(idR.Substring(0, 10)),
                            .data = Date.ParseExact(idR.Substring(10, 8), "yyyyMMdd", CultureInfo.InvariantCulture),
                            .zet = Integer.Parse(idR.Substring(24, 4)),
                            .nrB = Integer.Parse(xroot.Attributes("nrB").Value),
                             .totB = Decimal.Parse(xroot.Attributes("totB").Value, CultureInfo.InvariantCulture)
                             }

                    rsp.data = TimeZoneInfo.ConvertTime(rsp.data, ROtime, TimeZoneInfo.Utc)

                    ' tot_val sums only non-zero valOp values, in Double, for comparison with
                    ' totB.
                    Dim tot_val As Double = 0
                    Dim chl As XmlNodeList = xmld.GetElementsByTagName("coteZ")
                    For Each chz As Object In chl
                        Dim vR As New oRzc With {.valOp = Decimal.Parse(chz.Attributes("valOp").Value, CultureInfo.InvariantCulture),
                                                 .tva = Decimal.Parse(chz.Attributes("tva").Value, CultureInfo.InvariantCulture)
                                                 }
                        Dim ck As Integer = Integer.Parse(chz.Attributes("cota").Value)
                        With vR
                            If .valOp <> 0 Then
                                tot_val += .valOp

                                If rsp.coteZ.ContainsKey(ck) Then
                                    rsp.coteZ(ck).valOp += .valOp
                                    rsp.coteZ(ck).tva += .tva
                                Else
                                    rsp.coteZ.Add(ck, vR)
                                End If
                            End If
                        End With
                    Next
                    ' When a positive total differs from the per-rate sum, the remainder goes to a
                    ' new zero-rate entry. With totB 150 and rates summing to 119, coteZ(0).valOp
                    ' is 31. An existing zero-rate entry is left unchanged.
                    If rsp.totB > 0 Then
                        If CDbl(rsp.totB) <> tot_val Then
                            If Not rsp.coteZ.ContainsKey(0) Then
                                ' ca sa nu supraincarce
                                rsp.coteZ.Add(0, New oRzc With {.valOp = rsp.totB - tot_val})
                            End If
                        End If
                    End If

                    chl = xmld.GetElementsByTagName("pl")
                    '** payment methods
                    For Each chp As Object In chl
                        Dim tipP As String = chp.Attributes("tipP").Value.ToString
                        Dim valp As Decimal = Decimal.Parse(chp.Attributes("valPl").Value, CultureInfo.InvariantCulture)

                        If CDbl(tipP) = 0 Then
                        Else
                            If rsp.pl.ContainsKey(tipP) Then
                                rsp.pl(tipP) += valp
                            Else
                                rsp.pl.Add(tipP, valp)
                            End If
                        End If
                    Next
            End Select
            ' Rounding is applied after all additions, so sums keep full precision until this
            ' point.
            rsp.totB = Math.Round(rsp.totB, 2)
            ' rotunjire
            For Each rz In rsp.coteZ
                rz.Value.valOp = Math.Round(rz.Value.valOp, 2)
                rz.Value.tva = Math.Round(rz.Value.tva, 2)
            Next
            Return {rsp, ""}
        Catch ex As Exception
            Return {rsp, ex.Message}
        End Try
    End Function


#End Region

    ''' <summary>
    ''' The default ud is Date.MinValue, which is before 2011, so every file is removed. Otherwise
    ''' only files last written before ud are removed. The folder is created if it is missing, and f
    ''' itself is never deleted.
    ''' </summary>
    Public Sub folder_clear(f As String, Optional ud As Date = Nothing)
        If Not Directory.Exists(f) Then Directory.CreateDirectory(f)

        For Each r In New IO.DirectoryInfo(f).GetFiles("*.*", IO.SearchOption.AllDirectories)
            If ud < #1/1/2011# OrElse r.LastWriteTime < ud Then
                Try
                    ' Attributes are reset to Normal so that read-only files can be deleted. A
                    ' file that cannot be deleted is skipped silently.
                    File.SetAttributes(r.FullName, FileAttributes.Normal)
                    File.Delete(r.FullName)
                Catch ex As Exception
                    ' e posibil sa fie indisponibil
                End Try
            End If
        Next
        ' The loop repeats until a pass deletes nothing, because removing a leaf folder can leave
        ' its parent empty. A chain of nested empty folders can therefore take several passes.
        Dim nc As Boolean = True
        Do
            nc = True
            For Each r In New IO.DirectoryInfo(f).GetDirectories("*", IO.SearchOption.AllDirectories)
                Try
                    If r.GetFiles.Length = 0 AndAlso r.GetDirectories.Length = 0 Then
                        r.Delete()
                        nc = False
                    End If
                Catch ex As Exception
                    ' e posibil sa fie indisponibil
                End Try
            Next
        Loop Until nc
    End Sub

#Region "TVA -CIF "
    ''' <summary>
    ''' s is wrapped in brackets to form the JSON request array, so the caller supplies the element
    ''' text. The result is either the raw JSON response or an error text starting with "!".
    ''' </summary>
    Function get_tva(s As String, anaf As Boolean, cache As Boolean) As String
        Dim acc As New accesswebpage With {.contenttype = "application/json", .url = "https://webservicesp.anaf.ro/PlatitorTvaRest/api/v8/ws/tva", .stringdata = "[" & s & "]"}

        If Not anaf Then acc.url = "https://www.belrilix.example/rtva.php"

        Dim rasp As String = ""
        ' The timestamp is taken before the request. On a primary-endpoint success, this is the
        ' value stored in tts.
        Dim dtr As Date = Date.Now
        If Not acc.go Then
            rasp = "!" & acc.err
        ElseIf acc.raspuns = "{""cod"":200,""message"":""SUCCESS"",""found"":[],""notFound"":[]}" Then
            rasp = "!Răspuns vid"
        ElseIf Not acc.raspuns.StartsWith("{") Then
            ' aci e exceptiede la anaf
            rasp = "!" & acc.raspuns
        Else
            rasp = acc.raspuns
        End If

        ' Outcome tracking and the fallback apply only to the primary endpoint. A call to the
        ' alternate endpoint returns its result directly.
        If anaf Then
            If rasp.StartsWith("!") Then
                tts.Add("dv", False)
                ' With cache set, a failed primary call is retried on the alternate endpoint. If
                ' that request also fails, rasp keeps the primary error. A successful fallback
                ' body is returned without the empty-response or JSON checks.
                If cache Then
                    acc = New accesswebpage With {.contenttype = "application/json", .url = "https://www.belrilix.example/rtva.php", .stringdata = "[" & s & "]"}
                    If acc.go Then
                        rasp = acc.raspuns
                    End If
                End If
            Else
                tts.Add("dv", dtr)
            End If
        End If
        Return rasp

    End Function

#End Region

End Class
