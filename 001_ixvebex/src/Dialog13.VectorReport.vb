' Builds the "Raport Vector" PDF and Excel reports on a background worker. For each selected firm
' and each requested month it works out which declarations and payments the firm's vector entries
' make due, then matches them against filed declarations from "de" and registrations from "rz".
' All results for a firm go into rv.obes, a dictionary keyed "category_code_yyyy.MM", so expected
' entries, matches and out-of-vector filings share one key space and the first entry added for a
' key wins. Keys in lvoe mark codes found not due, which later stops filings for them from
' appearing as out of vector. Entries are then grouped by form type, firms are sorted by name, and
' the same rows are written to a PDF table and an Excel table before the file is opened.
Imports IO = System.IO
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Mail
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports ixvebex.proces
Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form
#Region "Vector"
    ''' <summary>
    ''' BackgroundWorker DoWork handler. e.Argument is an object array holding the proces instance,
    ''' the period text, the mode ("termen în" or "raportare la") and a flag that keeps only entries
    ''' without a receipt. A four-character period covers months 1 to 12. A seven-character period,
    ''' with the month in characters 5–6, limits the run to that month: a value ending ".03" gives
    ''' v_start = v_stop = 3.
    ''' </summary>
    Private Sub vector_bw(sender As Object, e As DoWorkEventArgs)
        Dim arg As Object = e.Argument
        Dim p As proces = arg(0)
        Dim v_start As Integer = 1
        Dim v_stop As Integer = 12
        ' an keeps the year as text and is parsed with Integer.Parse in several places below, so a
        ' non-numeric prefix throws.
        Dim an As String = arg(1).Substring(0, 4)
        If arg(1).length = 7 Then
            v_start = Convert.ToInt32(arg(1).Substring(5, 2))
            v_stop = v_start
        End If
        Dim dbRz As IMongoCollection(Of oRz) = p.db.GetCollection(Of oRz)("rz")
        Dim dbDe As IMongoCollection(Of oDe) = p.db.GetCollection(Of oDe)("de")
        Dim dbCf As IMongoCollection(Of proces.oCf) = p.db.GetCollection(Of proces.oCf)("cf")
        ' The GridFS bucket is used later to download stored declaration XML files for the S-type,
        ' D300 and D112 checks.
        Dim gridFS As New GridFSBucket(p.db)
        ' rf ends with a dot, so the same base name later gets "pdf" and "xlsx" appended.
        rf = p.outfolder(False) & "raport_vector_" & p.timest(Date.Now) & "."
        Dim dw As New Document()
        ' Registering the Windows fonts folder lets FontFactory find Arial, and the Identity-H
        ' encoding keeps Unicode text such as Romanian diacritics in the PDF.
        FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") & "\Fonts")
        Dim f10 As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
        Dim f8b As Font = FontFactory.GetFont("Arial", "Identity-H", 9, iTextSharp.text.Font.BOLD)
        Dim f8 As Font = FontFactory.GetFont("Arial", "Identity-H", 8)
        Dim f6gr As Font = FontFactory.GetFont("Arial", "Identity-H", 6, iTextSharp.text.Font.NORMAL, New BaseColor(Color.Gray))
        Dim xlp As New ExcelPackage
        Dim cr As Integer = 0
        ' Progress user state is always a two-element array {0, text}. Percentages run 0–95 during
        ' the firm loop, then 95 for report generation and 100 at the end.
        bgw.ReportProgress(0, New Object() {0, "Centralizare firme"})
        Dim lo As New List(Of oRve)
        Dim des As New Dictionary(Of Long, List(Of oDe))
        ' Loads declarations whose luna text falls from January of the previous year to December
        ' of the report year, with stare_tip 4, 20 or 21, newest _id first, and groups them by
        ' cui. The previous year is needed because "termen în" mode in January looks back to
        ' December and annual forms look back a year. The range test compares "yyyy.MM" strings,
        ' which sort in date order.
        For Each de In dbDe.Find(
            Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Gte(Of String)("luna", (Integer.Parse(an) - 1).ToString + ".01"),
            Builders(Of oDe).Filter.Lte(Of String)("luna", an + ".12"),
            Builders(Of oDe).Filter.In(Of Integer)("stare_tip", {4, 20, 21}))).Sort(Builders(Of oDe).Sort.Descending("_id")).ToList
            If Not des.ContainsKey(de.cui) Then
                des.Add(de.cui, New List(Of oDe))
            End If
            des(de.cui).Add(de)
        Next
        ' Registrations are fetched from 1 November of the previous year up to, but excluding, 1
        ' January of the next year. The bounds are local midnights in p.ROtime converted to UTC
        ' before querying.
        Dim c1 As Date = TimeZoneInfo.ConvertTime(CDate((Integer.Parse(an) - 1).ToString + "-11-01 00:00:00"), p.ROtime, TimeZoneInfo.Utc)
        Dim c2 As Date = TimeZoneInfo.ConvertTime(CDate((Integer.Parse(an) + 1).ToString + "-01-01 00:00:00"), p.ROtime, TimeZoneInfo.Utc)
        ' rze groups registrations by cui the same way des groups declarations, so each later
        ' per-firm lookup is a single dictionary hit.
        Dim rze As New Dictionary(Of Long, List(Of oRz))
        For Each rz In dbRz.Find(Builders(Of oRz).Filter.And(
                Builders(Of oRz).Filter.Gte(Of Date)("data", c1),
                Builders(Of oRz).Filter.Lt(Of Date)("data", c2))).ToList
            If Not rze.ContainsKey(rz.cui) Then
                rze.Add(rz.cui, New List(Of oRz))
            End If
            rze(rz.cui).Add(rz)
        Next
        ' Iterates every firm in cfs but builds rows only for keys in sels. Progress is computed
        ' before cr is incremented: with 20 firms, the eleventh reports 10 / 20 * 95 = 47.5,
        ' rounded to an integer percentage.
        For Each kvf As KeyValuePair(Of Long, oCf) In cfs
            bgw.ReportProgress(cr / cfs.Count * 95, New Object() {0, kvf.Value.firma})
            cr += 1
            If sels.Contains(kvf.Key) Then
                ' One oRve per firm collects entries across all requested months. rv.obes is not
                ' reset inside the month loop, so each month adds to what earlier months left.
                Dim rv As New oRve With {
                    .nume = kvf.Value.firma, .cui = kvf.Value._id, .res = kvf.Value.res
                }
                ' lvoe holds "cat_code" pairs, without a month, that the vector found qualifying
                ' but not due. It is declared per firm, so a mark made in one month also
                ' suppresses out-of-vector rows in later months.
                Dim lvoe As New List(Of String)
                With rv
                    For lpv = v_start To v_stop
                        ' cc_luna is the first day of the checked month. For March of year Y the
                        ' dates derived below are March Y-1, December Y-1, February Y, December Y
                        ' and June Y, in declaration order.
                        Dim cc_luna As Date = Date.ParseExact(an + "." + lpv.ToString("D2") + ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
                        Dim cc_luna_an_prec As Date = cc_luna.AddYears(-1)
                        Dim cc_luna_12_an_prec As New Date(cc_luna_an_prec.Year, 12, 1)
                        Dim cc_luna_prec As Date = cc_luna.AddMonths(-1)
                        Dim cc_luna_12_prec As New Date(cc_luna.Year, 12, 1)
                        Dim cc_luna_06 As New Date(cc_luna.Year, 6, 1)
                        ' luanvec is the month under which out-of-vector filings and companion
                        ' forms are reported: the checked month, or the month before it in "termen
                        ' în" mode, matching the shift used for due periods below.
                        Dim luanvec As String = cc_luna.ToString("yyyy.MM")
                        If arg(2) = "termen în" Then luanvec = cc_luna_prec.ToString("yyyy.MM")
                        Dim contine_300 As Boolean = False
                        Dim contine_112 As Boolean = False
                        ' Each vector entry decides whether it is due this month (necesita) and
                        ' which month its period ends in (cc_luna_v). cc_luna_v defaults to the
                        ' checked month.
                        For Each vl In kvf.Value.vector
                            Dim cc_luna_v As Date = cc_luna
                            Dim vt As New oRvt With {.per = vl.per}
                            Dim necesita As Boolean = False
                            ' In "termen în" mode the checked month is treated as the deadline
                            ' month, and the code picks the period it closes. Several code groups
                            ' override the generic rule.
                            If arg(2) = "termen în" Then
                                ' Code 130 has fixed exceptions in months of hard-coded years. In
                                ' one December the period is June of that year, and in one June it
                                ' is the previous December. Two other months are never due. All
                                ' remaining months use the previous-month rule.
                                If vl.obe = "130" Then
                                    If cc_luna.Month = 12 AndAlso cc_luna.Year = 2021 Then
                                        cc_luna_v = cc_luna_06
                                        necesita = True
                                    ElseIf cc_luna.Month = 6 AndAlso cc_luna.Year = 2022 Then
                                        cc_luna_v = cc_luna_12_an_prec
                                        necesita = True
                                    ElseIf (cc_luna.Month <> 7 OrElse cc_luna.Year <> 2021) AndAlso (cc_luna.Month <> 1 OrElse cc_luna.Year <> 2022) AndAlso cc_luna_prec.Month Mod vl.per = 0 Then
                                        cc_luna_v = cc_luna_prec
                                        necesita = True
                                    End If
                                ElseIf {"120", "121"}.Contains(vl.obe) Then
                                    If cc_luna.Month = 6 AndAlso cc_luna.Year >= 2022 AndAlso cc_luna.Year <= 2026 Then
                                        cc_luna_v = cc_luna_12_an_prec
                                        necesita = True
                                    ElseIf (cc_luna.Month <> 1 OrElse cc_luna.Year < 2022 OrElse cc_luna.Year > 2026) AndAlso cc_luna_prec.Month Mod vl.per = 0 Then
                                        cc_luna_v = cc_luna_prec
                                        necesita = True
                                    End If
                                ElseIf {"100", "102", "103", "105", "750"}.Contains(vl.obe) Then
                                    If cc_luna.Month = 6 AndAlso cc_luna.Year >= 2022 AndAlso cc_luna.Year <= 2026 AndAlso vl.obe <> "750" Then
                                        cc_luna_v = cc_luna_12_an_prec
                                        necesita = True
                                    ElseIf cc_luna.Month >= 4 OrElse cc_luna.Year < 2022 OrElse cc_luna.Year > 2026 OrElse vl.obe = "750" Then
                                        If vl.ter = cc_luna.Month Then
                                            cc_luna_v = cc_luna_12_an_prec
                                            If vl.ter = 12 Then cc_luna_v = cc_luna_12_prec
                                            necesita = True
                                        ElseIf cc_luna.Month > 1 AndAlso cc_luna_prec.Month Mod vl.per = 0 Then
                                            cc_luna_v = cc_luna_prec
                                            necesita = True
                                        End If
                                    End If
                                ElseIf vl.per = 12 Then
                                    If vl.ter = cc_luna.Month Or vl.ter = 0 And cc_luna.Month = 1 Then
                                        cc_luna_v = cc_luna_12_an_prec
                                        necesita = True
                                    End If
                                ElseIf vl.per = 6 Then
                                    If vl.ter = cc_luna.Month Or vl.ter = 0 And cc_luna.Month = 1 Then
                                        cc_luna_v = cc_luna_12_an_prec
                                        necesita = True
                                    End If
                                    If vl.tes = cc_luna.Month Or vl.tes = 0 And cc_luna.Month = 7 Then
                                        cc_luna_v = cc_luna_06
                                        necesita = True
                                    End If
                                Else
                                    ' Generic rule: the period is the previous month when its
                                    ' number divides by per. With per 3, January takes December
                                    ' because 12 Mod 3 = 0, while February (previous month
                                    ' January) is not due.
                                    If cc_luna_prec.Month Mod vl.per = 0 Then
                                        cc_luna_v = cc_luna_prec
                                        necesita = True
                                    End If
                                End If
                            Else
                                ' In "raportare la" mode the checked month itself is the period,
                                ' due when its number divides by per; per 3 is due in March, June,
                                ' September and December.
                                If cc_luna.Month Mod vl.per = 0 Then necesita = True
                            End If
                            ' luana and luan are the first and last months of the period; for per
                            ' 3 and cc_luna_v in June they are April and June. The "yyyy.MM"
                            ' format makes plain string comparisons order months correctly.
                            Dim luana As String = cc_luna_v.AddMonths(-vl.per + 1).ToString("yyyy.MM")
                            Dim luan As String = cc_luna_v.ToString("yyyy.MM")
                            Dim yep As Boolean = False
                            ' The entry qualifies (yep) only if its window luna_start..luna_stop
                            ' overlaps the period, with an empty luna_stop meaning open-ended. A
                            ' firm with entries in abos also needs one whose window covers the
                            ' period's last month; a firm with none passes.
                            If vl.luna_start <= luan AndAlso (vl.luna_stop >= luana Or vl.luna_stop = "") Then
                                If kvf.Value.abos.Count = 0 Then
                                    yep = True
                                Else
                                    For Each abo In kvf.Value.abos
                                        If abo.Value.luna_start <= luan AndAlso (abo.Value.luna_stop >= luan Or abo.Value.luna_stop = "") Then
                                            yep = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            If yep Then
                                ' The form type shown in the report comes from the entry category:
                                ' 0 gives A4200, 1 uses the code itself, and 2 maps the obligation
                                ' code to a form.
                                Select Case vl.cat
                                    Case 0
                                        vt.dt = "A4200"
                                        ' Setting vl.nec changes the vector entry itself, so
                                        ' category 0 entries stay required in later months; the
                                        ' flag is copied into vt below.
                                        vl.nec = True
                                    Case 1
                                        vt.dt = vl.obe
                                    Case 2
                                        Select Case vl.obe
                                            Case "100", "120", "102", "103", "105", "106", "150", "121", "710", "614", "604", "605", "606", "608", "609", "617", "621", "620", "690", "612", "140", "631", "632", "633", "634", "635", "636", "637", "638", "639", "640", "641", "810", "750", "755", "756", "780", "781", "111", "211", "216", "212", "217", "213", "214", "215", "221", "222", "224", "225", "231", "232", "233", "238", "235", "236", "234", "237", "270", "226", "227", "945", "941", "942", "943", "944", "450", "455", "456", "758", "713", "712", "711", "701", "504", "536", "537", "535", "539", "538", "825", "116", "117", "706", "707", "228", "245", "246", "628", "244", "242", "243", "261", "275", "510", "251", "252", "253", "254", "255", "256", "257", "258", "259", "130", "107", "127", "128", "754", "759", "541", "763", "626", "161", "766", "767", "108", "551", "552", "553", "708", "709", "162", "642"
                                                ' Codes in this list map to D100, except that codes
                                                ' from "100" to "107" whose period ends in December
                                                ' map to D101. With three-digit codes, the string
                                                ' range equals the numeric one.
                                                If vl.obe >= "100" AndAlso vl.obe <= "107" AndAlso luan.EndsWith(".12") Then
                                                    vt.dt = "D101"
                                                Else
                                                    vt.dt = "D100"
                                                End If
                                            Case "104"
                                                vt.dt = "D101"
                                            Case "602", "412", "483", "486", "481", "482", "485", "432", "480", "484", "487", "611", "451", "461", "619", "469", "622", "471", "623", "464", "624", "472", "625", "473", "474", "441", "607", "457", "458", "459", "488", "499", "699", "413", "418", "411", "416", "433", "438", "435", "437", "431", "442", "443", "440", "439", "422", "421", "423", "444", "445", "446", "447", "449", "448", "419", "424", "616", "462", "452", "453", "463", "465", "466", "615", "122", "613"
                                                vt.dt = "D112"
                                                ' In "raportare la" mode a D112 entry is due in
                                                ' every month up to its luna_stop, overriding the
                                                ' period test above.
                                                If arg(2) = "raportare la" Then necesita = vl.luna_stop >= luan Or vl.luna_stop = ""
                                                ' Once set, contine_112 stays true for the rest of
                                                ' this month's entries; only quarterly D112 entries
                                                ' are split.
                                                If arg(2) = "termen în" AndAlso vl.per = 3 Then contine_112 = True
                                            Case "600", "412e", "432e", "600e"
                                                vt.dt = "D212"
                                            Case "300"
                                                ' D300 becomes D301 for firms with tiptva 2.
                                                ' contine_300 triggers the D394 or D390 companion
                                                ' entries after the vector loop.
                                                vt.dt = "D300"
                                                If kvf.Value.tiptva = 2 Then vt.dt = "D301"
                                                contine_300 = True
                                            Case "307"
                                                vt.dt = "D307"
                                            Case "311"
                                                vt.dt = "D311"
                                            Case "398"
                                                vt.dt = "D398"
                                        End Select
                                        ' Annual category 2 entries for firm keys at or above this
                                        ' threshold are reported as D212 for December of the
                                        ' checked year, replacing both the mapped form and the
                                        ' period month.
                                        If vl.per = 12 AndAlso kvf.Key >= 1000000000000 Then
                                            luan = cc_luna_12_prec.ToString("yyyy.MM")
                                            vt.dt = "D212"
                                        End If
                                End Select
                                ' Only due entries are stored. An entry that qualified but is not
                                ' due this month is remembered in lvoe instead.
                                If necesita Then
                                    With vt
                                        .cat = vl.cat
                                        .luan = luan
                                        .nue = vl.nue
                                        ' Without an explicit name, the display name falls back by
                                        ' category to the code, the name from p.decl_cdb, or "code
                                        ' - description" from p.trez_obl.
                                        If .nue = "" Then
                                            If .cat = 0 Then .nue = vl.obe
                                            If .cat = 1 AndAlso p.decl_cdb.ContainsKey(vl.obe) Then .nue = p.decl_cdb(vl.obe)
                                            If .cat = 2 AndAlso p.trez_obl.ContainsKey(vl.obe) Then .nue = vl.obe & " - " & p.trez_obl(vl.obe).des
                                        End If
                                        .nec = vl.nec
                                    End With
                                    ' Keys join category, code and period month. If an earlier
                                    ' entry already holds the key it is kept and this one is
                                    ' dropped.
                                    Dim chk1 As String = vl.cat & "_" & vl.obe & "_" & vt.luan
                                    If Not rv.obes.ContainsKey(chk1) Then
                                        ' A quarterly D112 in "termen în" mode is split into one
                                        ' entry per month of the three ending at cc_luna_v (for
                                        ' March: March, February, January). Each month is added
                                        ' only if it lies inside the entry's window, so every
                                        ' month gets its own key.
                                        If vt.dt = "D112" AndAlso contine_112 AndAlso vl.per = 3 Then
                                            Dim i As Integer = 0
                                            Do
                                                luan = cc_luna_v.AddMonths(-i).ToString("yyyy.MM")
                                                If vl.luna_start <= luan AndAlso (vl.luna_stop >= luan Or vl.luna_stop = "") Then
                                                    Dim vt1 As New oRvt With {.cat = 2, .dt = vt.dt, .luan = luan, .nue = vt.nue, .per = vt.per, .nec = vl.nec}
                                                    Dim chk As String = vl.cat & "_" & vl.obe & "_" & vt1.luan
                                                    rv.obes.Add(chk, vt1)
                                                End If
                                                i += 1
                                            Loop While i <= 2
                                        Else
                                            rv.obes.Add(chk1, vt)
                                        End If
                                    End If
                                Else
                                    If Not lvoe.Contains(vl.cat & "_" & vl.obe) Then lvoe.Add(vl.cat & "_" & vl.obe)
                                End If
                            End If
                        Next
                        ' If code 300 was matched and a "2_300" entry exists for luanvec, a D394
                        ' companion is added (D390 for tiptva 2, below) with the same period
                        ' length and required flag. Without that entry the companion is marked not
                        ' due in lvoe.
                        If contine_300 AndAlso kvf.Value.tiptva <> 2 Then
                            If rv.obes.ContainsKey("2_300_" & luanvec) Then
                                Dim chkv As String = "1_D394_" & luanvec
                                If Not rv.obes.ContainsKey(chkv) Then
                                    Dim da As New oRvt With {.cat = 1, .dt = "D394", .luan = luanvec, .nue = p.decl_cdb("D394"), .per = rv.obes("2_300_" & luanvec).per, .nec = rv.obes("2_300_" & luanvec).nec}
                                    rv.obes.Add(chkv, da)
                                End If
                            Else
                                lvoe.Add("1_D394")
                            End If
                        End If
                        If contine_300 AndAlso kvf.Value.tiptva = 2 Then
                            If rv.obes.ContainsKey("2_300_" & luanvec) Then
                                Dim chkv As String = "1_D390_" & luanvec
                                If Not rv.obes.ContainsKey(chkv) Then
                                    Dim da As New oRvt With {.cat = 1, .dt = "D390", .luan = luanvec, .nue = p.decl_cdb("D390"), .per = rv.obes("2_300_" & luanvec).per, .nec = rv.obes("2_300_" & luanvec).nec}
                                    rv.obes.Add(chkv, da)
                                End If
                            Else
                                lvoe.Add("1_D390")
                            End If
                        End If
                        ' Registrations are matched to category 0 keys by nui and local month. A
                        ' match keeps the highest receipt by absolute value and adds totB to val.
                        ' An unmatched registration in the luanvec month becomes an out-of-vector
                        ' A4200 row.
                        If rze.ContainsKey(kvf.Value._id) Then
                            For Each roe In rze(kvf.Value._id)
                                Dim key1 As String = "0_" & roe.nui & "_" & roe.data.toRomanianTime.ToString("yyyy.MM")
                                If rv.obes.ContainsKey(key1) Then
                                    Dim vr As oRvt = rv.obes(key1)
                                    If vr.recip_id < Math.Abs(roe.recip_id) Then
                                        vr.recip_id = roe.recip_id
                                        vr.recip_data = roe.recip_data.toRomanianTime
                                    End If
                                    vr.val += roe.totB
                                Else
                                    If roe.data.toRomanianTime.ToString("yyyy.MM") = luanvec Then
                                        Dim roev As New oRvt With {
                                        .luan = luanvec, .cat = 0, .dt = "A4200", .nue = roe.nui, .per = 1, .out = True, .recip_id = roe.recip_id, .recip_data = roe.recip_data.toRomanianTime, .val = roe.totB
                                    }
                                        rv.obes.Add(key1, roev)
                                    End If
                                End If
                            Next
                        End If
                        ' Annual D205 and D207 entries are built in December for "raportare la",
                        ' and in February for "termen în", where they refer to the previous year.
                        ' VB evaluates And before Or in this test.
                        If lpv = 12 AndAlso arg(2) = "raportare la" Or lpv = 2 AndAlso arg(2) = "termen în" Then
                            ' an - 1 converts the year text implicitly to a number. The result is
                            ' compared to the first four characters of luna.
                            Dim anv = If(arg(2) = "raportare la", an, (an - 1))
                            If des.ContainsKey(kvf.Value._id) Then
                                For Each de In des(kvf.Value._id)
                                    If de.luna.Substring(0, 4) = anv Then
                                        For Each pl In de.plati
                                            ' Any payment in that year's declarations with a code
                                            ' from the first list makes a required D205 due for
                                            ' December of that year; the second list makes a D207
                                            ' due. One key per year prevents duplicates.
                                            If {"604", "605", "606", "607", "608", "621", "690"}.Contains(pl.oblig) Then
                                                Dim cheie As Object = "1_D205_" & anv & ".12"
                                                If Not rv.obes.ContainsKey(cheie) Then
                                                    Dim vr As New oRvt With {
                                                        .cat = 1, .dt = "D205", .luan = anv & ".12", .nue = p.decl_cdb("D205"), .per = 12, .nec = True
                                                    }
                                                    rv.obes.Add(cheie, vr)
                                                End If
                                            ElseIf {"631", "632", "633", "634", "635", "640", "636", "637", "639", "641"}.Contains(pl.oblig) Then
                                                Dim cheie As Object = "1_D207_" & anv & ".12"
                                                If Not rv.obes.ContainsKey(cheie) Then
                                                    Dim vr As New oRvt With {
                                                                    .cat = 1, .dt = "D207", .luan = anv & ".12", .nue = p.decl_cdb("D207"), .per = 12, .nec = True
                                                    }
                                                    rv.obes.Add(cheie, vr)
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                        ' Matches each filed declaration of the firm against the entries built so
                        ' far. des is ordered newest _id first, and the updates below replace data
                        ' only when the receipt id is higher.
                        If des.ContainsKey(kvf.Value._id) Then
                            Dim rule300 As Integer = 0
                            For Each de In des(kvf.Value._id)
                                ' val starts as the sum of the declaration's payment values. For
                                ' some S types it is replaced from the XML below.
                                Dim val As Double = 0
                                Dim tip_v As String = ""
                                For Each pl In de.plati
                                    val += Convert.ToDouble(pl.val)
                                Next
                                ' tip_v is the one-letter marker shown in the PL column. It is "s"
                                ' or "e" when the respective id differs from p.Object0 ("e" wins
                                ' if both), and "g" when pl_data is past the threshold and nothing
                                ' else was set.
                                If de.sms_pl_id <> p.Object0 Then tip_v = "s"
                                If de.email_pl_id <> p.Object0 Then tip_v = "e"
                                If de.pl_data > New DateTime(2011, 1, 1) AndAlso tip_v = "" Then tip_v &= "g"
                                ' Still without a marker, TVA_RMB payments give "r". A positive
                                ' sum of the other payments gives "X", which overrides "r" and is
                                ' highlighted in the PDF.
                                If tip_v = "" Then
                                    Dim vvv As Long = 0
                                    For Each pl In de.plati
                                        Dim bugea As String = pl.buget
                                        If bugea = "TVA_RMB" Then
                                            tip_v = "r"
                                        Else
                                            vvv += pl.val
                                        End If
                                    Next
                                    If vvv > 0 Then tip_v = "X"
                                End If
                                ' S10 types collapse to "S" and S11 types to "SFI", and keys use
                                ' the collapsed type as "1_type_luna".
                                Dim dectp = de.tip
                                If de.tip.StartsWith("S10") Then dectp = "S"
                                If de.tip.StartsWith("S11") Then dectp = "SFI"
                                Dim cheie As String = "1_" & dectp & "_" & de.luna
                                ' F4109 filings list numbers in amef, separated by commas. Each
                                ' ten-character item is matched to "0_code_luna", updating the
                                ' receipt if it is newer or, in the luanvec month, adding an
                                ' out-of-vector row. Items of any other length are ignored.
                                If de.tip = "F4109" Then
                                    For Each ameff In de.amef.Split(","c)
                                        If ameff.Length = 10 Then
                                            Dim ckT As Long = Long.Parse(ameff)
                                            cheie = "0_" & ckT & "_" & de.luna
                                            If rv.obes.ContainsKey(cheie) Then
                                                Dim vrep As oRvt = rv.obes(cheie)
                                                If vrep.recip_id < de.recip_id Then
                                                    vrep.dt = de.tip
                                                    vrep.recip_id = de.recip_id
                                                    vrep.recip_data = de.recip_data.toRomanianTime
                                                    vrep.stare_tip = de.stare_tip
                                                End If
                                                vrep = Nothing
                                            Else
                                                If de.luna = luanvec Then
                                                    Dim vr As New oRvt With {
                                                       .luan = luanvec, .cat = 0, .dt = de.tip, .nue = ckT, .per = 1, .out = True, .recip_id = de.recip_id, .recip_data = de.recip_data.toRomanianTime, .stare_tip = de.stare_tip
                                                    }
                                                    rv.obes.Add(cheie, vr)
                                                End If
                                            End If
                                        End If
                                    Next
                                ElseIf de.tip <> "F1129" Then
                                    ' For these S types with a stored XML file, val becomes
                                    ' attribute F20_0012 of the first F20 element, or 0 if the
                                    ' element or attribute is missing. A download or parse error
                                    ' leaves val as the payment sum.
                                    If {"S1002", "S1003", "S1004", "S1005", "S1120", "S1121", "S1122"}.Contains(de.tip) AndAlso de.file_XML <> p.Object0 Then
                                        Try
                                            Dim outstr As New MemoryStream
                                            gridFS.DownloadToStream(de.file_XML, outstr)
                                            Dim xd As New XmlDocument
                                            outstr.Position = 0
                                            xd.Load(outstr)
                                            outstr.Close()
                                            val = If(xd.GetElementsByTagName("F20").Count > 0 AndAlso Not IsNothing(xd.GetElementsByTagName("F20").Item(0).Attributes("F20_0012")), Long.Parse(xd.GetElementsByTagName("F20").Item(0).Attributes("F20_0012").Value), 0)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                    ' A D300 for luanvec whose root attributes R1_1, R3_1_1, R5_1
                                    ' and R7_1_1 sum above zero sets rule300, which can later
                                    ' require a D390. Missing attributes count as 0, and errors
                                    ' leave rule300 unchanged.
                                    If de.tip = "D300" AndAlso de.luna = luanvec Then
                                        Try
                                            Dim outstr As New MemoryStream
                                            gridFS.DownloadToStream(de.file_XML, outstr)
                                            Dim xd As New XmlDocument
                                            outstr.Position = 0
                                            xd.Load(outstr)
                                            outstr.Close()
                                            Dim xr As XmlNode = xd.DocumentElement
                                            Dim xtva As Long = 0
                                            For Each rt In {"R1_1", "R3_1_1", "R5_1", "R7_1_1"}
                                                xtva += If(Not IsNothing(xr.Attributes(rt)), Long.Parse(xr.Attributes(rt).Value), 0)
                                            Next
                                            If xtva > 0 Then rule300 = 1
                                        Catch eg As Exception
                                        End Try
                                    End If
                                    ' For a D112 in luanvec, a required code 810 D100 entry is
                                    ' added when salsD112 returns a first value of at least 50 and
                                    ' a second-to-first ratio under 0.04, unless the key already
                                    ' exists. For example, 60 and 2 give about 0.033.
                                    If de.tip = "D112" AndAlso de.luna = luanvec Then
                                        Dim sAltS = salsD112(de, gridFS)
                                        Dim cheie_ff As String = "2_810_" & luanvec
                                        If sAltS(0) >= 50 AndAlso (sAltS(1) / sAltS(0)) < 0.04 AndAlso Not rv.obes.ContainsKey(cheie_ff) Then
                                            Dim v810D112 As New oRvt With {
                                                    .luan = luanvec, .cat = 2, .dt = "D100", .nue = "810 - " & p.trez_obl("810").des, .per = 1, .nec = True
                                                    }
                                            rv.obes.Add(cheie_ff, v810D112)
                                        End If
                                    End If

                                    ' A declaration matching an expected key replaces its form
                                    ' type, receipt, state, value and marker only when its receipt
                                    ' id is higher, so the newest receipt decides the row. val is
                                    ' replaced here, not summed.
                                    If rv.obes.ContainsKey(cheie) Then
                                        Dim vr As oRvt = rv.obes(cheie)
                                        If vr.recip_id < de.recip_id Then
                                            vr.dt = de.tip
                                            vr.recip_id = de.recip_id
                                            vr.recip_data = de.recip_data.toRomanianTime
                                            vr.stare_tip = de.stare_tip
                                            vr.val = val
                                            vr.plx = tip_v
                                        End If
                                        vr = Nothing
                                    Else
                                        ' Otherwise the declaration becomes an out-of-vector row
                                        ' only in the luanvec month, and only for types outside
                                        ' p.opfv_tipuri, other than A4200 and not marked not due.
                                        ' Its name is replaced from p.decl_cdb when found there.
                                        If de.luna = luanvec AndAlso Array.IndexOf(p.opfv_tipuri, de.tip) = -1 AndAlso de.tip <> "A4200" Then
                                            If Not lvoe.Contains("1_" & dectp) Then
                                                Dim vr As New oRvt With {
                                                        .luan = luanvec, .cat = 1, .dt = de.tip, .nue = dectp, .out = True, .recip_id = de.recip_id, .recip_data = de.recip_data.toRomanianTime, .stare_tip = de.stare_tip, .val = val, .plx = tip_v
                                                    }
                                                If p.decl_cdb.ContainsKey(vr.nue) Then vr.nue = p.decl_cdb(vr.nue)
                                                rv.obes.Add(cheie, vr)
                                            End If
                                        End If
                                    End If
                                    ' Each payment with an obligation code is matched to
                                    ' "2_code_luna". If that key is absent, codes 101–107 fall
                                    ' back to an existing 100 entry for the month, and codes
                                    ' 121–127 to an existing 120 entry.
                                    For Each pl In de.plati
                                        If pl.oblig <> "" Then
                                            cheie = "2_" & pl.oblig & "_" & de.luna
                                            If Not rv.obes.ContainsKey(cheie) Then
                                                If pl.oblig >= "101" AndAlso pl.oblig <= "107" AndAlso rv.obes.ContainsKey("2_100_" + de.luna) Then cheie = "2_100_" + de.luna
                                                If pl.oblig >= "121" AndAlso pl.oblig <= "127" AndAlso rv.obes.ContainsKey("2_120_" + de.luna) Then cheie = "2_120_" + de.luna
                                            End If
                                            ' The update runs only when the receipt id is higher.
                                            ' Once one payment of a declaration has updated a key,
                                            ' further payments from the same declaration to that
                                            ' key fail the test and are not added to val.
                                            If rv.obes.ContainsKey(cheie) Then
                                                Dim vr As oRvt = rv.obes(cheie)
                                                If vr.recip_id < de.recip_id Then
                                                    vr.dt = de.tip
                                                    vr.recip_id = de.recip_id
                                                    vr.recip_data = de.recip_data.toRomanianTime
                                                    vr.stare_tip = de.stare_tip
                                                    vr.plx = tip_v
                                                    vr.val += pl.val
                                                End If
                                                vr = Nothing
                                            Else
                                                ' For the lvoe test, codes 101–107 and 121–127 are
                                                ' folded into 100 and 120 unless the exact code is
                                                ' itself marked not due.
                                                Dim chk As String = "2_" & pl.oblig
                                                If Not lvoe.Contains(chk) Then
                                                    If pl.oblig >= "101" AndAlso pl.oblig <= "107" Then chk = "2_100"
                                                    If pl.oblig >= "121" AndAlso pl.oblig <= "127" Then chk = "2_120"
                                                End If
                                                ' An unmatched payment becomes an out-of-vector row
                                                ' only in luanvec, never for a D112 filing when
                                                ' quarterly D112 was split this month, and not when
                                                ' its form or code is marked not due.
                                                If de.luna = luanvec AndAlso Not (de.tip = "D112" And contine_112) AndAlso Not lvoe.Contains("1_" & dectp) AndAlso Not lvoe.Contains(chk) Then
                                                    Dim vr As New oRvt With {
                                                        .luan = luanvec, .cat = 2, .dt = de.tip, .nue = pl.oblig, .out = True, .recip_id = de.recip_id, .recip_data = de.recip_data.toRomanianTime, .stare_tip = de.stare_tip, .plx = tip_v, .val = pl.val
                                                    }
                                                    If p.trez_obl.ContainsKey(pl.oblig) Then vr.nue = pl.oblig & " - " & p.trez_obl(pl.oblig).des
                                                    rv.obes.Add(cheie, vr)
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' After a positive D300, rule300 takes the period length of the 300
                            ' entry. The months ending at the checked month (or the previous month
                            ' in "termen în") are searched for a filed D390; without one, a
                            ' required D390 is added. For example, per 3 in "termen în" for April
                            ' checks March, February and January.
                            If rule300 > 0 Then
                                Dim cheie As String = "2_300_" & luanvec
                                If rv.obes.ContainsKey(cheie) Then
                                    rule300 = rv.obes(cheie).per
                                    Dim rg301 As Boolean = False
                                    Dim luantest As Date = cc_luna
                                    Dim lst300 As New List(Of String)
                                    If arg(2) = "termen în" Then luantest = cc_luna_prec
                                    For i = 0 To rule300 - 1
                                        Dim cc_luna_i As Date = luantest.AddMonths(-i)
                                        Dim luani As String = cc_luna_i.ToString("yyyy.MM")
                                        lst300.Add("1_D390_" & luani)
                                    Next
                                    For Each de In des(kvf.Value._id)
                                        cheie = "1_" & de.tip & "_" & de.luna
                                        If lst300.Contains(cheie) Then
                                            rg301 = True
                                        End If
                                    Next
                                    If Not rg301 Then
                                        cheie = "1_D390_" & luanvec
                                        If Not rv.obes.ContainsKey(cheie) Then
                                            Dim vr As New oRvt With {
                                                    .cat = 1, .dt = "D390", .luan = luanvec, .nue = p.decl_cdb("D390"), .per = 1, .nec = True
                                                }
                                            rv.obes.Add(cheie, vr)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' Only entries with a receipt or marked required survive, ordered by key
                        ' in the SortedDictionary. When arg(3) is set, only those still lacking a
                        ' receipt remain.
                        Dim obesNou As New SortedDictionary(Of String, oRvt)
                        For Each vvv In rv.obes
                            If vvv.Value.recip_id <> 0 Or vvv.Value.nec Then obesNou.Add(vvv.Key, vvv.Value)
                        Next
                        rv.obes = obesNou
                        If arg(3) Then
                            obesNou = New SortedDictionary(Of String, oRvt)
                            For Each vvv In rv.obes
                                If vvv.Value.recip_id = 0 Then obesNou.Add(vvv.Key, vvv.Value)
                            Next
                            rv.obes = obesNou
                        End If
                    Next
                End With
                ' Firms with no entries left are dropped. The rest are grouped by form type in
                ' rv.decs, keeping key order within each group, and each entry lands in exactly
                ' one group.
                If rv.obes.Count > 0 Then
                    For Each vvv In rv.obes
                        If Not rv.decs.ContainsKey(vvv.Value.dt) Then rv.decs.Add(vvv.Value.dt, New List(Of oRvt))
                        rv.decs(vvv.Value.dt).Add(vvv.Value)
                    Next
                    lo.Add(rv)
                End If
            End If
        Next
        ' Firms are sorted by name with String.CompareTo, which compares using the current
        ' culture.
        lo.Sort(Function(x, y) x.nume.CompareTo(y.nume))
        bgw.ReportProgress(95, New Object() {0, "Generare raport"})
        ' If the PDF file cannot be created, the message goes to e.Result and the method returns
        ' before any Excel output is written.
        Dim wr As PdfWriter = Nothing
        dw = New Document(PageSize.A4.Rotate(), 30, 30, 20, 30)
        Try
            wr = PdfWriter.GetInstance(dw, New FileStream(rf + "pdf", FileMode.Create))
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try
        wr.PdfVersion = PdfWriter.VERSION_1_7
        dw.AddTitle("Raport Vector")
        dw.AddCreator("IxveBex")
        Dim eventHandler As New proces.pdfevents
        wr.PageEvent = eventHandler
        dw.Open()
        Dim th As New Paragraph("Raport Vector cu " & arg(2) & " " & arg(1) & If(arg(3), ", doar inexistente", ""), f10) With {
                .Alignment = Element.ALIGN_CENTER
            }
        ' Relative widths of the nine columns, in the same order as headerl.
        Dim hwidth() As Integer = {19, 8, 4, 5, 42, 7, 6, 6, 2}
        Dim headerl As New List(Of String)
        headerl.AddRange({"Nume", "CIF", "Tip", "Luna", "Obiect", "Valoare", "Recipisă", "Data", "PL"})
        ' HeaderRows = 1 repeats the header row on every new page.
        Dim tbl As New PdfPTable(hwidth.Length) With {.HeaderRows = 1}
        tbl.SetWidths(hwidth)
        tbl.WidthPercentage = 100
        tbl.DefaultCell.BorderColor = New BaseColor(Color.Black)
        tbl.DefaultCell.Padding = 5
        For Each hw In headerl
            Dim cell As New PdfPCell(New Phrase(hw, f8b)) With {
                    .MinimumHeight = 30,
                        .VerticalAlignment = Element.ALIGN_MIDDLE
                }
            tbl.AddCell(cell)
        Next
        Dim denumb As Integer = 0
        Dim transub As Integer = 0
        Dim neexis As Integer = 0
        Dim transua As Integer = 0
        ' The name and CIF cells span rv.obes.Count rows, which equals the sum of the group sizes
        ' in rv.decs, so each firm's block ends exactly after its last entry.
        For Each rv In lo
            denumb += 1
            Dim cell As PdfPCell = New PdfPCell(New Phrase(rv.nume, f8)) With {
                                .VerticalAlignment = Element.ALIGN_MIDDLE,
                                .Rowspan = rv.obes.Count
                            }
            tbl.AddCell(cell)
            cell = New PdfPCell(New Phrase(rv.cui, f8)) With {
                                .VerticalAlignment = Element.ALIGN_MIDDLE,
                                .HorizontalAlignment = Element.ALIGN_RIGHT,
                                .Rowspan = rv.obes.Count
                            }
            tbl.AddCell(cell)
            For Each kvrvt In rv.decs
                ' The form cell is salmon when any entry in the group is required but has no
                ' receipt, otherwise yellow if any entry is out of vector. The White check keeps
                ' yellow from replacing salmon.
                Dim rz As Color = Color.White
                For Each rvt In kvrvt.Value
                    If rvt.nec AndAlso rvt.recip_id = 0 Then
                        rz = Color.LightSalmon
                    ElseIf rvt.out AndAlso rz = Color.White Then
                        rz = Color.Yellow
                    End If
                Next
                cell = New PdfPCell(New Phrase(kvrvt.Key, f8)) With {.VerticalAlignment = Element.ALIGN_MIDDLE, .Rowspan = kvrvt.Value.Count, .BackgroundColor = New BaseColor(rz)}
                tbl.AddCell(cell)
                For Each rvt In kvrvt.Value
                    Dim valz = ""
                    Dim recz = ""
                    Dim datz = ""
                    rz = Color.White
                    ' Value, receipt and date are shown only for entries with a receipt; a zero
                    ' value or a MinValue date stays blank.
                    If rvt.recip_id <> 0 Then
                        If rvt.val <> 0 Then valz = rvt.val.ToString("N2")
                        recz = rvt.recip_id
                        If rvt.recip_data <> Date.MinValue Then datz = rvt.recip_data.ToString("dd.MM.yyyy")
                    End If
                    ' Each row is counted once for the legend: required without receipt, out of
                    ' vector, or transmitted as expected. The colour chosen here also paints the
                    ' month cell.
                    If rvt.nec AndAlso rvt.recip_id = 0 Then
                        neexis += 1
                        rz = Color.LightSalmon
                    ElseIf rvt.out Then
                        transua += 1
                        rz = Color.Yellow
                    Else
                        transub += 1
                    End If
                    Dim pert As String = ""
                    ' Period lengths other than 1, 3, 6 or 12 get no label.
                    Select Case rvt.per
                        Case 1
                            pert = "Lunar"
                        Case 3
                            pert = "Trimestrial"
                        Case 6
                            pert = "Semestrial"
                        Case 12
                            pert = "Anual"
                    End Select
                    If pert <> "" Then pert = " (" & pert & ")"
                    cell = New PdfPCell(New Phrase(rvt.luan, f8)) With {
                                .VerticalAlignment = Element.ALIGN_MIDDLE,
                                .BackgroundColor = New BaseColor(rz)
                            }
                    tbl.AddCell(cell)
                    cell = New PdfPCell(New Phrase(rvt.nue & pert, f8)) With {
                                .VerticalAlignment = Element.ALIGN_MIDDLE
                            }
                    tbl.AddCell(cell)
                    cell = New PdfPCell(New Phrase(valz, f8)) With {
                                .VerticalAlignment = Element.ALIGN_MIDDLE,
                                .HorizontalAlignment = Element.ALIGN_RIGHT
                            }
                    tbl.AddCell(cell)
                    cell = New PdfPCell(New Phrase(recz, f8)) With {
                                .VerticalAlignment = Element.ALIGN_MIDDLE,
                                .HorizontalAlignment = Element.ALIGN_RIGHT
                            }
                    ' State 4 greys the receipt and date cells and replaces the date text with "în
                    ' așteptare".
                    rz = Color.White
                    If rvt.stare_tip = 4 Then
                        datz = "în așteptare"
                        rz = Color.Gray
                    End If
                    cell.BackgroundColor = New BaseColor(rz)
                    tbl.AddCell(cell)
                    cell = New PdfPCell(New Phrase(datz, f8)) With {
                            .VerticalAlignment = Element.ALIGN_MIDDLE,
                            .HorizontalAlignment = Element.ALIGN_RIGHT,
                            .BackgroundColor = New BaseColor(rz)
                        }
                    tbl.AddCell(cell)

                    rz = Color.White
                    ' The "X" marker set earlier is highlighted in plum.
                    If rvt.plx = "X" Then rz = Color.Plum
                    cell = New PdfPCell(New Phrase(rvt.plx, f8)) With {
                            .VerticalAlignment = Element.ALIGN_MIDDLE,
                            .HorizontalAlignment = Element.ALIGN_CENTER
                        }
                    cell.BackgroundColor = New BaseColor(rz)
                    tbl.AddCell(cell)
                Next
            Next
        Next
        Dim dt1 As New Paragraph("BelriLix" & " . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), f6gr) With {.Alignment = Element.ALIGN_CENTER}
        tbl.SpacingBefore = 10
        dw.Add(th)
        dw.Add(dt1)
        dw.Add(tbl)
        ' The legend with the three counters is added only when arg(3) is false, that is, when all
        ' entries are shown.
        If Not arg(3) Then
            tbl = New PdfPTable(6)
            tbl.SetWidths({4, 26, 4, 26, 4, 36})
            tbl.WidthPercentage = 100
            Dim cella As PdfPCell = New PdfPCell(New Phrase(CStr(transub), f8b)) With {.FixedHeight = 20, .HorizontalAlignment = Element.ALIGN_CENTER, .VerticalAlignment = Element.ALIGN_MIDDLE, .BackgroundColor = New BaseColor(Color.White)}
            tbl.AddCell(cella)
            cella = New PdfPCell(New Phrase("Transmise conform vector", f8)) With {.BorderWidth = 0, .Padding = 5, .VerticalAlignment = Element.ALIGN_MIDDLE}
            tbl.AddCell(cella)
            cella = New PdfPCell(New Phrase(CStr(transua), f8b)) With {.HorizontalAlignment = Element.ALIGN_CENTER, .VerticalAlignment = Element.ALIGN_MIDDLE, .BackgroundColor = New BaseColor(Color.Yellow)}
            tbl.AddCell(cella)
            cella = New PdfPCell(New Phrase("Transmise în afara vectorului", f8)) With {.BorderWidth = 0, .Padding = 5, .VerticalAlignment = Element.ALIGN_MIDDLE}
            tbl.AddCell(cella)
            cella = New PdfPCell(New Phrase(CStr(neexis), f8b)) With {.HorizontalAlignment = Element.ALIGN_CENTER, .VerticalAlignment = Element.ALIGN_MIDDLE, .BackgroundColor = New BaseColor(Color.LightSalmon)}
            tbl.AddCell(cella)
            cella = New PdfPCell(New Phrase("Inexistente conform vector", f8)) With {.BorderWidth = 0, .Padding = 5, .VerticalAlignment = Element.ALIGN_MIDDLE}
            tbl.AddCell(cella)
            tbl.SpacingBefore = 15
            dw.Add(tbl)
        End If
        ' Closing the document finishes the PDF file before the Excel part starts.
        dw.Close()

        ' The Excel sheet repeats the PDF rows, one per line, with the firm's res value in an
        ' extra Responsabil column.
        Dim ws As ExcelWorksheet = xlp.Workbook.Worksheets.Add("Vector")
        Dim row As New List(Of Object)
        Dim c As Integer = 1
        Dim r As Integer = 2
        ws.Row(1).Height = 30
        headerl.Add("Responsabil")
        For Each xz In headerl
            ws.Cells(1, c).Value = xz
            ' Columns whose header contains "Data" get the current culture's short date pattern,
            ' so receipt dates display as dates.
            If xz.Contains("Data") Then ws.Column(c).Style.Numberformat.Format = System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
            c += 1
        Next
        For Each rv In lo
            For Each kvrvt In rv.decs
                For Each rvt In kvrvt.Value
                    Dim valz As Object = ""
                    Dim recz As Object = ""
                    Dim datz As Object = ""
                    ' Unlike the PDF, value and receipt are written only for positive receipt ids,
                    ' and the date is written whenever it is set, even without a receipt.
                    If rvt.recip_id > 0 Then
                        If rvt.val <> 0 Then valz = rvt.val
                        recz = rvt.recip_id
                    End If
                    If rvt.recip_data <> Date.MinValue Then datz = rvt.recip_data
                    row.Clear()
                    row.AddRange({rv.nume, rv.cui, kvrvt.Key, rvt.luan, rvt.nue, valz, recz, datz, rvt.plx, rv.res})
                    c = 1
                    For Each celx In row
                        ws.Cells(r, c).Value = celx
                        c += 1
                    Next
                    r += 1
                Next
            Next
        Next
        ' The range covers the header and all data, and always at least two rows, so the table
        ' still has a data row when no firm produced entries.
        Using tblRange As ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
            tblRange.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
            ' The table gets filters and a totals row labelled "Total" in the first column,
            ' counting the third (Tip) column. The sixth column, Valoare, gets a
            ' thousands-separated two-decimal format.
            Dim table1 As ExcelTable = ws.Tables.Add(tblRange, "tblav")
            table1.TableStyle = TableStyles.Light14
            table1.ShowFilter = True
            table1.ShowTotal = True
            table1.Columns(0).TotalsRowLabel = "Total"
            table1.Columns(2).TotalsRowFunction = RowFunctions.Count
            ws.Column(6).Style.Numberformat.Format = "#,##0.00"
            tblRange.AutoFitColumns()
        End Using
        p.xlsxfit(xlp, "Raport Vector")
        ' An Excel save failure returns its message in e.Result, as the PDF failure does, and the
        ' file is not opened.
        Try
            xlp.SaveAs(New IO.FileInfo(rf + "xlsx"))
        Catch ex As Exception
            e.Result = ex.Message
            Exit Sub
        End Try
        ' Opens the generated file whose extension comes from format, reports completion, and
        ' leaves e.Result set to "".
        Process.Start(rf + format)
        bgw.ReportProgress(100, New Object() {0, "Gata"})
        e.Result = ""
    End Sub
#End Region
End Class
