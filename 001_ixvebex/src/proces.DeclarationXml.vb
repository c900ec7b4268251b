' Classifies a parsed XML document and fills the record d with its type, tax identifier, period,
' name and payment lines. Invoices and credit notes are copied as new oFa documents into the "fa"
' collection, and transport files as oTr documents into "tr". Each copy takes over the stored file
' reference, while d keeps only placeholder values. Any other document is recognised from a root
' namespace attribute whose first colon-separated part is "MFP"; its fourth part gives the form
' type and its sixth part a version used to choose attributes. Each form type then has its own
' branch, many of them passing attribute names to analyse_xml_getcl, and the period string is
' normalised at the end.
Imports System.Text
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Partial Public Class proces




    'analiza fisier xml
    Private Sub analyse_xml(xmld As Xml.XmlDocument, ByRef d As oDe)
        ' Only the root element decides the path. For invoices and transports amf stays empty, so
        ' the declaration parsing further down is skipped for them.
        Dim xmRoot As Xml.XmlNode = xmld.DocumentElement
        ' amf holds the version part of the namespace. It stays empty unless a matching namespace
        ' attribute is found; it gates all declaration parsing and picks the amount attribute for
        ' D101 and D101G.
        Dim amf As String = ""
        ' The test is a substring match on the lowercased name, prefix included, so a root named
        ' like "ubl:Invoice" also takes this path.
        If xmRoot.Name.ToLower.Contains("invoice") Or xmRoot.Name.ToLower.Contains("creditnote") Then
            Dim f_col As MongoDB.Driver.IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
            ' d keeps only placeholder name, period and type, plus state 10; the real details are
            ' left for the new oFa record.
            d.firma = "?"
            d.luna = "----.--"
            d.tip = "---"
            d.stare_text = "»Factură"
            d.stare_tip = 10
            ' A copy is made only when d already has an id, and the copy reuses that same _id in
            ' the "fa" collection.
            If d._id <> id_empty Then
                ' The copy is built before d.file_XML is cleared, so it carries the original file
                ' reference; time_stop is one hour after the current local time.
                Dim f As New oFa With {._id = d._id, .filename = d.filename, .nou = False, .stare_text = "Așteaptă analiza " & d.filename, .file_XML = d.file_XML, .file_hash = d.file_hash, .time_stop = Date.Now.AddHours(1), .usn = d.usn}
                ' Clearing the reference after the copy leaves it only on the new document.
                ' Swapping this line with the one above would store an empty reference in the
                ' copy.
                d.file_XML = id_empty
                ' Inserting a document whose _id already exists in "fa" raises a duplicate key
                ' error from the driver.
                f_col.InsertOne(f)
            End If


        ElseIf xmRoot.Name.ToLower = "etransport" Then
            Dim f_col As IMongoCollection(Of oTr) = db.GetCollection(Of oTr)("tr")
            d.firma = "?"
            d.luna = "----.--"
            d.tip = "---"
            d.stare_text = "»Transport"
            d.stare_tip = 10
            ' This is the same hand-over as for invoices, with the same field list and order of
            ' steps, into "tr" as an oTr document.
            If d._id <> id_empty Then
                Dim f As New oTr With {._id = d._id, .filename = d.filename, .nou = False, .stare_text = "Așteaptă analiza " & d.filename, .file_XML = d.file_XML, .file_hash = d.file_hash, .time_stop = Date.Now.AddHours(1), .usn = d.usn}
                d.file_XML = id_empty
                f_col.InsertOne(f)
            End If
        Else
            ' Only root attributes are examined, and if several match, the last one read wins.
            For Each xmAtt As Xml.XmlAttribute In xmRoot.Attributes
                If xmAtt.Name.ToString.ToLower.Contains("xmlns") Then
                    ' Example: "mfp:b:c:d:e:f" splits into six pieces, so tip becomes "D" and amf
                    ' becomes "F" after uppercasing. Values with fewer than six pieces are
                    ' ignored.
                    Dim val_att() As String = xmAtt.Value.Split(":"c)
                    If val_att.Length > 5 Then
                        If val_att(0).ToUpper = "MFP" Then
                            d.tip = val_att(3).ToUpper
                            amf = val_att(5).ToUpper
                        End If
                    End If
                ElseIf xmAtt.Name.ToString.ToLower.Contains("d_rec") Then
                    ' Any attribute whose name contains "d_rec" sets the flag, and it is true only
                    ' for the exact value "1".
                    d.rect = (xmAtt.Value = "1")
                End If
            Next
        End If
        If amf <> "" Then
            ' d.plati is cleared only here, so a record reprocessed as a declaration starts with
            ' an empty payment list, while invoice and transport records keep theirs.
            d.plati.Clear()
            ' The labels are compared with the uppercased type, so they must be written in upper
            ' case. Types without a branch fall to Case Else.
            Select Case d.tip
                Case "DECLARATIE_UNICA"
                    ' The long type name is replaced first, so the stored type is the short form.
                    d.tip = "D112"
                    ' Only the first angajator element is read, and every non-digit character is
                    ' removed before the conversion to Long.
                    d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmld.GetElementsByTagName("angajator")(0).Attributes("cif").Value, "[^\d]", ""))
                    d.luna = xmRoot.Attributes("an_r").Value & "." & xmRoot.Attributes("luna_r").Value
                    ' The name is copied only for identifiers of thirteen or more digits; shorter
                    ' ones leave d.firma unchanged.
                    If d.cui >= 1000000000000.0 Then
                        d.firma = xmld.GetElementsByTagName("angajator")(0).Attributes("den").Value
                    End If
                    'facem lista cu platile aferente datoriei
                    'cautam valoarea de plata la CAS
                    Dim pz As Integer = -1
                    ' pz will hold the index in d.plati of the line with obligation "602". If
                    ' there are several, the last one wins; -1 means none, which skips the
                    ' angajatorF2 loop.
                    Dim angj As Xml.XmlNodeList = xmld.GetElementsByTagName("angajatorA")
                    For Each obl_xml In angj
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        ' Budget codes shorter than ten characters are padded with X, so "5503"
                        ' becomes "5503XXXXXX".
                        obl.buget = obl_xml.Attributes("A_codBugetar").Value.PadRight(10, "X"c)
                        obl.oblig = obl_xml.Attributes("A_codOblig").Value
                        ' Amounts are parsed with the invariant culture, so the decimal separator
                        ' must be a dot. Math.Round on Decimal rounds halves to even, so 12.5
                        ' becomes 12 and 13.5 becomes 14.
                        obl.val = Math.Round(System.Decimal.Parse(obl_xml.Attributes("A_plata").Value, System.Globalization.CultureInfo.InvariantCulture))
                        d.plati.Add(obl)
                        If obl.oblig = "602" Then pz = d.plati.Count - 1
                    Next
                    If pz > -1 Then
                        ' Each angajatorF2 amount is split off the "602" line into its own line,
                        ' under that element's own identifier.
                        angj = xmld.GetElementsByTagName("angajatorF2")
                        For Each obl_xml In angj
                            Dim v As Decimal = System.Math.Round(Decimal.Parse(obl_xml.Attributes("F2_suma").Value, System.Globalization.CultureInfo.InvariantCulture))
                            ' When F2_deplata is present it replaces F2_suma.
                            If Not IsNothing(obl_xml.Attributes("F2_deplata")) Then
                                v = System.Math.Round(Decimal.Parse(obl_xml.Attributes("F2_deplata").Value, System.Globalization.CultureInfo.InvariantCulture))
                            End If
                            Dim obl As New oPlata
                            obl.cui = CLng(System.Text.RegularExpressions.Regex.Replace(obl_xml.Attributes("F2_cif").Value, "[^\d]", ""))
                            obl.buget = "5503XXXXXX"
                            obl.oblig = "602"
                            obl.val = v
                            d.plati.Add(obl)
                            ' Example: a "602" line of 1000 with two angajatorF2 elements of 300
                            ' and 200 ends at 500, with new lines of 300 and 200 after it. pz
                            ' stays valid because lines are only ever appended.
                            d.plati(pz).val -= v
                        Next
                    End If

                Case "D017"
                    ' Forms without payment data only hand their own attribute names to
                    ' analyse_xml_getcl; the names differ per form.
                    analyse_xml_getcl(xmRoot, d, "cifC", "an", "luna", "denC")
                Case "D1"
                    analyse_xml_getcl(xmRoot, d, "cifP", "an", "luna", "den_P")
                Case "D100", "D710"
                    analyse_xml_getcl(xmRoot, d, "cui", "an", "luna", "den")
                    Dim atr_suma As String = "suma_plata"
                    ' D710 reads its amounts from suma_plata_C instead of suma_plata; everything
                    ' else is shared with D100.
                    If d.tip = "D710" Then atr_suma = "suma_plata_C"
                    ' Every obligatie element at any depth becomes one line under d.cui. Reading
                    ' .Value of a missing attribute throws.
                    Dim obl_k As Xml.XmlNodeList = xmld.GetElementsByTagName("obligatie")
                    For Each obl_xml In obl_k
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = obl_xml.Attributes("cod_bugetar").Value
                        obl.oblig = obl_xml.Attributes("cod_oblig").Value
                        obl.val = System.Math.Round(Decimal.Parse(obl_xml.Attributes(atr_suma).Value, System.Globalization.CultureInfo.InvariantCulture))
                        d.plati.Add(obl)
                    Next
                Case "D101"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "")
                    Dim atr_val As String = "-"
                    ' The version picks the root attribute that holds the amount, so "V3" reads
                    ' P52 and "V5" reads P48. Any other version keeps "-", which cannot be an XML
                    ' attribute name, so the lookup returns Nothing and no line is added.
                    Select Case amf
                        Case "V2"
                            atr_val = "P50"
                        Case "V3", "V4", "V9"
                            atr_val = "P52"
                        Case "V5"
                            atr_val = "P48"
                        Case "V6", "V7"
                            atr_val = "P49"
                        Case "V8"
                            atr_val = "P55"
                    End Select
                    If Not IsNothing(xmRoot.Attributes(atr_val)) Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        ' Here the budget code stays four characters long, unlike the padded codes
                        ' of other forms.
                        obl.buget = "5503"
                        obl.oblig = xmRoot.Attributes("cod_obligatie").Value
                        obl.val = Math.Round(System.Decimal.Parse(xmRoot.Attributes(atr_val).Value, System.Globalization.CultureInfo.InvariantCulture))
                        d.plati.Add(obl)
                    End If
                Case "D101G"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "")
                    Dim atr_val As String = "-"
                    ' Only version V1 has an amount attribute; any other version adds no line.
                    If amf = "V1" Then atr_val = "P52"
                    If Not IsNothing(xmRoot.Attributes(atr_val)) Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5503"
                        obl.oblig = xmRoot.Attributes("cod_obligatie").Value
                        obl.val = Math.Round(System.Decimal.Parse(xmRoot.Attributes(atr_val).Value, System.Globalization.CultureInfo.InvariantCulture))
                        d.plati.Add(obl)
                    End If
                Case "D108"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "den")
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    ' The budget and obligation codes are fixed for this form, and only the amount
                    ' comes from sumaimp, which must be present.
                    obl.buget = "20020104XX"
                    obl.oblig = "160"
                    obl.val = Math.Round(System.Decimal.Parse(xmRoot.Attributes("sumaimp").Value, System.Globalization.CultureInfo.InvariantCulture))
                    d.plati.Add(obl)
                Case "D114"
                    analyse_xml_getcl(xmRoot, d, "cif_declarant", "an", "luna", "den_declarant")
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    ' The codes are fixed here as well; suma_datorata must be present.
                    obl.buget = "20A470300X"
                    obl.oblig = "489"
                    obl.val = Math.Round(System.Decimal.Parse(xmRoot.Attributes("suma_datorata").Value, System.Globalization.CultureInfo.InvariantCulture))
                    d.plati.Add(obl)
                Case "D117"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "denC")
                Case "L153"
                    analyse_xml_getcl(xmRoot, d, "cif_institutie", "an", "luna", "")
                Case "C168"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "den_L")
                Case "D180"
                    analyse_xml_getcl(xmRoot, d, "cifConslt", "an", "luna", "denConslt")
                Case "D200", "D201", "D600"
                    analyse_xml_getcl(xmRoot, d, "cif_c", "an", "luna", "")
                    ' The name is rebuilt from three attributes joined by single spaces and
                    ' replaces whatever d.firma held, so an empty initial leaves two spaces in a
                    ' row.
                    d.firma = xmRoot.Attributes("nume_c").Value & " " & xmRoot.Attributes("initiala_c").Value & " " & xmRoot.Attributes("prenume_c").Value
                Case "D209", "D224"
                    analyse_xml_getcl(xmRoot, d, "cntCif", "an", "luna", "cntDen")
                    ' The order of the Replace calls matters: removing "prenume: " before "nume: "
                    ' keeps "prenume: X" from turning into "preX".
                    d.firma = d.firma.Replace("prenume: ", "").Replace("nume: ", "").Replace("initiatala: ", "").Replace(",", "")
                Case "D220"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "nume")
                Case "D221"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "nume_a")
                Case "D222"
                    analyse_xml_getcl(xmRoot, d, "locCif", "an", "luna", "locDen")
                Case "B230"
                    analyse_xml_getcl(xmRoot, d, "cui", "an", "luna", "den")
                Case "D212"
                    ' This form keeps its period in an_r and luna_r.
                    analyse_xml_getcl(xmRoot, d, "cif", "an_r", "luna_r", "nume_c")
                    d.firma = d.firma.Replace(",", "").Trim
                    Dim atrib As String = ""
                    ' The three counters are first filled from the realised block, then reset and
                    ' reused for the estimated block.
                    Dim cas As Integer = 0
                    Dim cass As Integer = 0
                    Dim impoz As Integer = 0
                    Dim o_r As Xml.XmlNodeList = xmld.GetElementsByTagName("oblig_realizat")
                    ' Only the first oblig_realizat element is read. If there is none, all three
                    ' counters stay 0 and no realised lines are added.
                    If o_r.Count > 0 Then
                        Dim obl_r As Xml.XmlNode = o_r(0)
                        atrib = "oblcas_real_deplata"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            ' Each attribute is optional. Amounts due are added and bonuses
                            ' subtracted, and each value is rounded before it is combined.
                            cas += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        atrib = "oblcas_real_bonif"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cas -= System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        atrib = "oblcass_real_deplata"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cass += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        atrib = "oblcass_real_bonif"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cass -= System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        atrib = "oblimpoz_real_deplata"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            impoz += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        atrib = "oblimpozit_real_bonif"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            impoz -= System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        ' These extra amounts add to the same counters. A due CAS of 1200, a bonus
                        ' of 50 and an oblcas_real_148_deplata of 100 give cas = 1250.
                        atrib = "oblcas_real_148_deplata"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cas += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        atrib = "oblcass_real_180_deplata"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cass += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        atrib = "oblimpoz_real_120_deplata"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            impoz += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    End If
                    ' A line is added only for a positive total, so a counter that bonuses bring
                    ' to zero or below produces none.
                    If cas > 0 Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5504XXXXXX"
                        obl.oblig = "412"
                        obl.val = cas
                        d.plati.Add(obl)
                    End If
                    If cass > 0 Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5504XXXXXX"
                        obl.oblig = "432"
                        obl.val = cass
                        d.plati.Add(obl)
                    End If
                    If impoz > 0 Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5504XXXXXX"
                        obl.oblig = "600"
                        obl.val = impoz
                        d.plati.Add(obl)
                    End If
                    ' The reset is needed because the estimated block adds into the same
                    ' variables; without it, realised amounts would be counted again.
                    cas = 0
                    cass = 0
                    impoz = 0
                    o_r = xmld.GetElementsByTagName("oblig_estimat")
                    ' As above, only the first oblig_estimat element is read, and each of its
                    ' three attributes is optional.
                    If o_r.Count > 0 Then
                        Dim obl_r As Xml.XmlNode = o_r(0)
                        atrib = "oblcas_datorat"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cas += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        atrib = "oblcass_est_total"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            cass += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        atrib = "oblimpoz_est_total"
                        If Not IsNothing(obl_r.Attributes(atrib)) Then
                            impoz += System.Math.Round(Decimal.Parse(obl_r.Attributes(atrib).Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                    End If
                    If cas > 0 Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5504XXXXXX"
                        ' Estimated amounts reuse the realised obligation codes with an "e"
                        ' suffix, which keeps the two sets apart in d.plati.
                        obl.oblig = "412e"
                        obl.val = cas
                        d.plati.Add(obl)
                    End If
                    If cass > 0 Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5504XXXXXX"
                        obl.oblig = "432e"
                        obl.val = cass
                        d.plati.Add(obl)
                    End If
                    If impoz > 0 Then
                        Dim obl As New oPlata
                        obl.cui = d.cui
                        obl.buget = "5504XXXXXX"
                        obl.oblig = "600e"
                        obl.val = impoz
                        d.plati.Add(obl)
                    End If
                Case "D300"
                    analyse_xml_getcl(xmRoot, d, "cui", "an", "luna", "")
                    Dim tva As Integer = 0
                    ' R41_2 is optional. When it is absent, the "300" line is still added, with
                    ' value 0.
                    If Not IsNothing(xmRoot.Attributes("R41_2")) Then
                        tva = System.Math.Round(Decimal.Parse(xmRoot.Attributes("R41_2").Value, System.Globalization.CultureInfo.InvariantCulture))
                    End If
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    obl.buget = "20A100101X"
                    obl.oblig = "300"
                    obl.val = tva
                    d.plati.Add(obl)
                    Dim tva_ned As Integer = 0
                    Dim tva_rmb As Integer = 0
                    If Not IsNothing(xmRoot.Attributes("R42_2")) Then
                        ' The R42_2 amount is stored negated, so 800 becomes -800.
                        tva_ned = -System.Math.Round(Decimal.Parse(xmRoot.Attributes("R42_2").Value, System.Globalization.CultureInfo.InvariantCulture))
                    End If
                    ' solicit_ramb must be present because .Value is read without a check. For "D"
                    ' the negative amount moves to TVA_RMB, otherwise it stays as TVA_NEG, so at
                    ' most one of the two lines is added.
                    If xmRoot.Attributes("solicit_ramb").Value = "D" Then
                        tva_rmb = tva_ned
                        tva_ned = 0
                    End If
                    If tva_rmb <> 0 Then
                        ' These lines carry only a budget marker and a value; oblig stays unset.
                        obl = New oPlata
                        obl.cui = d.cui
                        obl.buget = "TVA_RMB"
                        obl.val = tva_rmb
                        d.plati.Add(obl)
                    End If
                    If tva_ned <> 0 Then
                        obl = New oPlata
                        obl.cui = d.cui
                        obl.buget = "TVA_NEG"
                        obl.val = tva_ned
                        d.plati.Add(obl)
                    End If
                Case "D301"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "")
                    Dim TVA As Double = 0
                    ' tva1 to tva4 must all exist. Each is rounded before summing, so 10.5 and
                    ' 20.5 give 10 + 20 = 30 rather than 31.
                    For i = 1 To 4
                        TVA += System.Math.Round(System.Decimal.Parse(xmRoot.Attributes("tva" & i).Value, System.Globalization.CultureInfo.InvariantCulture))
                    Next
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    obl.buget = "20A100101X"
                    obl.oblig = "300"
                    obl.val = TVA
                    d.plati.Add(obl)

                Case "D307"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "")
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    obl.buget = "2010010105"
                    obl.oblig = "307"
                    obl.val = System.Math.Round(Decimal.Parse(xmRoot.Attributes("totalPlata_A").Value, System.Globalization.CultureInfo.InvariantCulture))
                    d.plati.Add(obl)
                Case "D311"
                    analyse_xml_getcl(xmRoot, d, "cui", "an", "luna", "")
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    obl.buget = "20A100101X"
                    obl.oblig = "311"
                    obl.val = System.Math.Round(Decimal.Parse(xmRoot.Attributes("OB_52").Value, System.Globalization.CultureInfo.InvariantCulture))
                    d.plati.Add(obl)
                Case "D318"
                    ' The month comes from lunaSfarsit instead of luna.
                    analyse_xml_getcl(xmRoot, d, "cui", "an", "lunaSfarsit", "")
                Case "D398" ' VAT
                    analyse_xml_getcl(xmRoot, d, "vat_id_no", "an_r", "luna_r", "")
                    Dim obl As New oPlata
                    obl.cui = d.cui
                    obl.oblig = "398"
                    ' Unlike the other forms, this amount keeps two decimals, so 10.125 becomes
                    ' 10.12 under half-to-even rounding. No budget code is set.
                    obl.val = System.Math.Round(Decimal.Parse(xmRoot.Attributes("grand_total_vat_due").Value, System.Globalization.CultureInfo.InvariantCulture), 2)
                    d.plati.Add(obl)
                Case "D399"
                    d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmRoot.Attributes("vat_id_num").Value, "[^\d]", ""))
                    ' The month is the last month of the quarter: quarter "2" gives 6, and the
                    ' final normalisation pads it to two digits. A non-numeric quarter makes
                    ' Convert.ToInt32 throw.
                    d.luna = xmRoot.Attributes("year").Value & "." & Convert.ToInt32(xmRoot.Attributes("quarter").Value) * 3
                Case "D394"
                    ' When an identificare element exists, its cui takes precedence over the
                    ' root's cui.
                    If xmld.GetElementsByTagName("identificare").Count > 0 Then
                        d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmld.GetElementsByTagName("identificare").Item(0).Attributes("cui").Value, "[^\d]", ""))
                    Else
                        d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmRoot.Attributes("cui").Value, "[^\d]", ""))
                    End If
                    d.luna = xmRoot.Attributes("an").Value & "." & xmRoot.Attributes("luna").Value
                Case "D402"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "den_P")
                Case "D406"
                    Dim mgr As New Xml.XmlNamespaceManager(xmld.NameTable)
                    ' The queried elements sit in the root's default namespace. XPath 1.0 cannot
                    ' match those by unprefixed name, so the root namespace URI is bound to the
                    ' prefix nsSAFT.
                    mgr.AddNamespace("nsSAFT", xmRoot.OwnerDocument.DocumentElement.NamespaceURI)
                    Dim xmtg As Xml.XmlNode = xmld.SelectSingleNode("nsSAFT:AuditFile/nsSAFT:Header/nsSAFT:Company/nsSAFT:RegistrationNumber", mgr)
                    ' RegistrationNumber is optional; without it d.cui keeps its previous value.
                    If Not IsNothing(xmtg) Then
                        d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmtg.InnerText, "[^\d]", ""))
                    End If

                    xmtg = xmld.SelectSingleNode("nsSAFT:AuditFile/nsSAFT:Header/nsSAFT:SelectionCriteria/nsSAFT:SelectionEndDate", mgr)
                    If Not IsNothing(xmtg) Then
                        ' The first seven characters of the end date, such as "YYYY-MM", become
                        ' "YYYY.MM". A shorter text makes Substring throw.
                        d.luna = xmtg.InnerText.Substring(0, 7).Replace("-", ".")
                    Else
                        ' Without an end date, the period is built from PeriodEndYear and
                        ' PeriodEnd. A missing year means PeriodEnd is appended to whatever d.luna
                        ' already held.
                        xmtg = xmld.SelectSingleNode("nsSAFT:AuditFile/nsSAFT:Header/nsSAFT:SelectionCriteria/nsSAFT:PeriodEndYear", mgr)
                        If Not IsNothing(xmtg) Then d.luna = xmtg.InnerText & "."
                        xmtg = xmld.SelectSingleNode("nsSAFT:AuditFile/nsSAFT:Header/nsSAFT:SelectionCriteria/nsSAFT:PeriodEnd", mgr)
                        If Not IsNothing(xmtg) Then d.luna &= xmtg.InnerText
                    End If
                Case "D6"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "den_D")
                Case "D603"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "numeContrib")
                Case "D708"
                    analyse_xml_getcl(xmRoot, d, "cod_solicitant", "an", "luna", "den_solicitant")
                Case "DAC6"
                    analyse_xml_getcl(xmRoot, d, "tinDeclarant", "an", "luna", "")
                Case "C801"
                    analyse_xml_getcl(xmRoot, d, "cif", "an_r", "luna_r", "den_soc")
                Case "F1129"
                    analyse_xml_getcl(xmRoot, d, "cui_ip", "an", "luna_r", "nume_ip")
                Case "A4200"
                    d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmRoot.Attributes("cif").Value, "[^\d]", ""))
                    Dim s_luna As String = xmRoot.Attributes("idM").Value
                    ' idM is read by position: characters 10 to 13 give the year and 14 to 15 the
                    ' month, so it must be at least 16 characters long.
                    d.luna = s_luna.Substring(10, 4) & "." & s_luna.Substring(14, 2)
                    ' amef joins the first ten characters of idM with the first and last report
                    ' numbers padded to four digits, so report numbers 7 and 12 add "_0007_0012".
                    d.amef = s_luna.Substring(0, 10) & "_" & xmRoot.Attributes("nrRapI").Value.ToString.PadLeft(4, "0"c) & "_" & xmRoot.Attributes("nrRapF").Value.ToString.PadLeft(4, "0"c)
                Case "F4109"
                    analyse_xml_getcl(xmRoot, d, "cif", "an", "luna", "den")
                    ' amef is reset first so that no value from earlier processing of d is kept.
                    d.amef = ""
                    Dim amefs As Xml.XmlNodeList = xmld.GetElementsByTagName("amef")
                    For Each amef_ In amefs
                        Dim val = amef_.Attributes("nui")
                        ' Each amef element with a nui attribute adds one comma-separated entry,
                        ' and elements without nui are skipped. Values a, none and c give "a,c".
                        If Not IsNothing(val) Then
                            If d.amef.Length > 0 Then d.amef &= ","
                            d.amef &= val.Value
                        End If
                    Next
                Case "S1001"
                    analyse_xml_getcl(xmRoot, d, "cif_operator", "an", "luna", "")
                Case "S1100"
                    analyse_xml_getcl(xmRoot, d, "cifAPT", "an", "luna", "")
                Case "Z01", "Z03", "Z05"
                    analyse_xml_getcl(xmRoot, d, "cif", "an_r", "luna_r", "solicitant")

                Case "Z07" 'asociere
                    analyse_xml_getcl(xmRoot, d, "cif", "an_r", "luna_r", "den_asociere")
                Case "Z11"
                    analyse_xml_getcl(xmRoot, d, "cif", "an_r", "luna_r", "den_pf_str")
                Case "Z015", "Z017"
                    analyse_xml_getcl(xmRoot, d, "cif", "an_r", "luna_r", "nume_A")
                Case Else
                    ' This is the fallback for unlisted forms. cif, cui and cui_ip are tried in
                    ' that order, and a later one overrides an earlier one.
                    If Not IsNothing(xmRoot.Attributes("cif")) Then d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmRoot.Attributes("cif").Value, "[^\d]", ""))
                    If Not IsNothing(xmRoot.Attributes("cui")) Then d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmRoot.Attributes("cui").Value, "[^\d]", ""))
                    If Not IsNothing(xmRoot.Attributes("cui_ip")) Then d.cui = CLng(System.Text.RegularExpressions.Regex.Replace(xmRoot.Attributes("cui_ip").Value, "[^\d]", ""))
                    ' Three year/month pairs are tried, and the last present pair wins, so an with
                    ' luna_r overrides an_r with luna_r.
                    If Not IsNothing(xmRoot.Attributes("an")) AndAlso Not IsNothing(xmRoot.Attributes("luna")) Then
                        d.luna = xmRoot.Attributes("an").Value & "." & xmRoot.Attributes("luna").Value
                    End If
                    If Not IsNothing(xmRoot.Attributes("an_r")) AndAlso Not IsNothing(xmRoot.Attributes("luna_r")) Then
                        d.luna = xmRoot.Attributes("an_r").Value & "." & xmRoot.Attributes("luna_r").Value
                    End If
                    If Not IsNothing(xmRoot.Attributes("an")) AndAlso Not IsNothing(xmRoot.Attributes("luna_r")) Then
                        d.luna = xmRoot.Attributes("an").Value & "." & xmRoot.Attributes("luna_r").Value
                    End If
                    ' As for D112, den is used only for identifiers of thirteen or more digits.
                    If d.cui >= 1000000000000.0 Then
                        If Not IsNothing(xmRoot.Attributes("den")) Then
                            d.firma = xmRoot.Attributes("den").Value
                        End If
                    End If
            End Select
            ' Everything except digits and dots is removed, so spaces or letters around the year
            ' or month are dropped.
            d.luna = System.Text.RegularExpressions.Regex.Replace(d.luna, "[^\d\.]", "")
            ' A six-character result is taken as a four-digit year and a one-digit month, and the
            ' month gets a leading zero. A two-digit month gives seven characters and is left
            ' alone.
            If d.luna.Length = 6 Then d.luna = d.luna.Replace(".", ".0")
        End If


    End Sub

End Class
