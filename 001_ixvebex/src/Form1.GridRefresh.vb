' Refreshes the main form from the MongoDB database: it reads status documents from the "up"
' collection to update the update-time labels, pause/play icons, info boxes and tray balloons,
' then counts the printer queue, then refills the data grid of the selected tab (or of every tab
' when all is True). Each grid is filled from its own collection using the form's stored filter
' and sort for that tab. The status part must run first, because the Tag values it sets on the
' declarations, invoices and transports pause icons are read later by those grid loops. Every grid
' loop writes rows by index, adds a row only when it runs out, then removes surplus rows, so a
' normal refresh reuses existing rows instead of rebuilding them.
Imports MongoDB.Driver
Imports proces

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With all = False only the grid of the selected tab is refilled; with all = True every grid
    ''' is cleared first and every tab section runs, whatever tab is selected.
    ''' </summary>
    Public Sub showtabel(Optional all As Boolean = False)
        ' Without a database handle nothing can be read, so the whole refresh is skipped and every
        ' control keeps its current content.
        If IsNothing(pr.db) Then Exit Sub
        ' Shared counter: it first holds the count of firms with ONRC problems in the firms status
        ' block, then is reset to 0 and used as the row index in each grid loop.
        Dim n As Integer = 0
        ' Captured once so every staleness check in this pass compares against the same local
        ' moment, however long the queries take.
        Dim procesStart As Date = Date.Now
        If all Then
            ' Clearing happens only on a full refresh; otherwise each grid loop overwrites rows in
            ' place and trims the surplus afterwards.
            DataGridView1.Rows.Clear() 'declaratii
            DataGridView2.Rows.Clear() 'spv
            DataGridView3.Rows.Clear() 'firme
            DataGridView4.Rows.Clear() 'facturi
            DataGridView5.Rows.Clear() 'transport
            DataGridView6.Rows.Clear() ' comisie
        End If

        ' Each status block below looks up one document of this collection by a short _id key and
        ' does nothing when that document is absent.
        Dim uColl = pr.db.GetCollection(Of oUp)("up")
        Dim upde = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "de")).FirstOrDefault
        If Not IsNothing(upde) Then
            ' In passive mode 1 the token message is set only when no other info message is
            ' pending, so an existing message is not overwritten.
            If pr.modpasiv = 1 AndAlso pr.myInfobox = "" Then pr.myInfobox = "Comunicarea cu serverul e-Guvernare necesită prezența token-ului fizic."
            ' Dates at or before the cutoff are treated as unset and show "N/A". A date over an
            ' hour old shows elapsed time: one updated 2 hours ago passes 7200 seconds to
            ' pr.s2hms. A date updated 10 minutes ago instead shows the local timestamp.
            upd.Text = If(upde.data <= #1/1/2011#, "N/A", If(upde.data <= Date.UtcNow.AddHours(-1), "Actualizat acum " + pr.s2hms(CLng((Date.UtcNow - upde.data).TotalSeconds), True), upde.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")))
            ' The data is converted to local time because procesStart is local. Anything older
            ' than one minute before procesStart is stale: a date 90 seconds before procesStart is
            ' below procesStart minus 60 seconds, so the label turns orange-red.
            If upde.data.ToLocalTime < procesStart.AddMinutes(-1) Then
                upd.ForeColor = Color.OrangeRed
            Else
                upd.ForeColor = SystemColors.ControlText
            End If
            ' stare_tip 21 selects the pause image, anything else the play image. The Tag records
            ' which image is shown, so the resource is reassigned only when the state flips. The
            ' declarations grid loop reads this Tag to decide whether queued rows get the
            ' manual-stop message.
            If upde.stare_tip = 21 Then
                If depp.Tag <> "pause" Then
                    depp.Image = My.Resources.apause
                    depp.Tag = "pause"
                End If
            Else
                If depp.Tag <> "play" Then
                    depp.Image = My.Resources.aplay
                    depp.Tag = "play"
                End If
            End If
            ' A balloon appears only when the box already showed text, the new text differs and is
            ' not empty. This avoids a balloon on the first fill after start and when a message is
            ' cleared.
            If ibox.Text <> "" AndAlso ibox.Text <> pr.myInfobox AndAlso pr.myInfobox <> "" Then
                NotifyIcon1.Visible = True
                NotifyIcon1.BalloonTipTitle = "BelriLix Declarații"
                NotifyIcon1.BalloonTipText = pr.myInfobox
                NotifyIcon1.ShowBalloonTip(3000)
            End If
            ' The link areas are rebuilt only when the text changes, because they are cleared and
            ' recomputed from scratch.
            If ibox.Text <> pr.myInfobox Then
                ibox.Text = pr.myInfobox
                ibox.Links.Clear()
                ' Each "http" occurrence becomes a link running up to the next space or to the end
                ' of the text. For "ab httpq cd", ss is 3, the space is found at 8, so the length
                ' is 5 and "httpq" becomes the link data. The next search starts at 8.
                Dim ss As Integer = pr.myInfobox.IndexOf("http")
                While ss >= 0
                    Dim se As Integer = pr.myInfobox.IndexOf(" ", ss)
                    If se = -1 Then se = pr.myInfobox.Length
                    se = se - ss
                    ibox.Links.Add(ss, se).LinkData = pr.myInfobox.Substring(ss, se)
                    ss = pr.myInfobox.IndexOf("http", ss + se)
                End While
            End If
            ' The info box is hidden whenever there is no message, including when the "de" status
            ' document exists but no message was set.
            ibox.Visible = pr.myInfobox <> ""
        End If

        ' Invoices use two records. "fa" supplies the elapsed-time text and the info message,
        ' while "fv" supplies the staleness colour, the test marking and the pause state. Without
        ' "fv", only the info box below is updated.
        upde = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "fa")).FirstOrDefault
        If Not IsNothing(upde) Then
            Dim upvs01 = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "fv")).FirstOrDefault
            If Not IsNothing(upvs01) Then
                ' Invoice staleness uses a 5-hour threshold measured on the "fv" record, not on
                ' "fa" whose age is displayed.
                If upvs01.data.ToLocalTime < procesStart.AddHours(-5) Then
                    faupd.ForeColor = Color.OrangeRed
                Else
                    faupd.ForeColor = SystemColors.ControlText
                End If
                ' Unlike the declarations label, this label always shows elapsed time after the
                ' cutoff, never an absolute timestamp.
                faupd.Text = If(upde.data > #1/1/2011#, "Actualizat acum " + pr.s2hms(CLng((Date.UtcNow - upde.data).TotalSeconds), True), "N/A")
                ' Test mode appends " TEST" and paints the panel yellow. Otherwise BackColor is
                ' set to Nothing, which returns the panel to its inherited background.
                If pr.mySet.efatest = True Then
                    faupd.Text &= " TEST"
                    Panel3.BackColor = Color.Yellow
                Else
                    Panel3.BackColor = Nothing
                End If
                ' Same pause/play toggle as for declarations; the fvpp Tag is read later by the
                ' invoices grid loop.
                If upvs01.stare_tip = 21 Then
                    If fvpp.Tag <> "pause" Then
                        fvpp.Image = My.Resources.apause
                        fvpp.Tag = "pause"
                    End If
                Else
                    If fvpp.Tag <> "play" Then
                        fvpp.Image = My.Resources.aplay
                        fvpp.Tag = "play"
                    End If
                End If
            End If
            ' Same balloon rule as the declarations info box, applied to the "fa" record's state
            ' text.
            If faibox.Text <> "" AndAlso faibox.Text <> upde.stare_text AndAlso upde.stare_text <> "" Then
                NotifyIcon1.Visible = True
                NotifyIcon1.BalloonTipTitle = "BelriLix Facturi"
                NotifyIcon1.BalloonTipText = upde.stare_text
                NotifyIcon1.ShowBalloonTip(3000)
            End If
            faibox.Text = upde.stare_text
            faibox.Visible = upde.stare_text <> ""
        End If

        ' Transports follow the invoice pattern: "tr" gives the displayed age and message, while
        ' "tv" gives the 5-hour staleness colour, the test marking and the tvpp pause Tag read by
        ' the transports grid loop.
        upde = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "tr")).FirstOrDefault
        If Not IsNothing(upde) Then
            Dim uptv01 = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "tv")).FirstOrDefault
            If Not IsNothing(uptv01) Then
                If uptv01.data.ToLocalTime < procesStart.AddHours(-5) Then
                    trupd.ForeColor = Color.OrangeRed
                Else
                    trupd.ForeColor = SystemColors.ControlText
                End If
                trupd.Text = If(upde.data > #1/1/2011#, "Actualizat acum " + pr.s2hms(CLng((Date.UtcNow - upde.data).TotalSeconds), True), "N/A")
                If pr.mySet.efatest = True Then
                    trupd.Text &= " TEST"
                    Panel2.BackColor = Color.Yellow
                Else
                    Panel2.BackColor = Nothing
                End If
                If uptv01.stare_tip = 21 Then
                    If tvpp.Tag <> "pause" Then
                        tvpp.Image = My.Resources.apause
                        tvpp.Tag = "pause"
                    End If
                Else
                    If tvpp.Tag <> "play" Then
                        tvpp.Image = My.Resources.aplay
                        tvpp.Tag = "play"
                    End If
                End If
            End If
            If tribox.Text <> "" AndAlso tribox.Text <> upde.stare_text AndAlso upde.stare_text <> "" Then
                NotifyIcon1.Visible = True
                NotifyIcon1.BalloonTipTitle = "BelriLix Transporturi"
                NotifyIcon1.BalloonTipText = upde.stare_text
                NotifyIcon1.ShowBalloonTip(3000)
            End If
            tribox.Text = upde.stare_text
            tribox.Visible = upde.stare_text <> ""
        End If

        upde = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "sp")).FirstOrDefault
        If Not IsNothing(upde) Then
            ' In passive mode 1 the token message replaces the state text on the loaded object
            ' only; nothing here writes it back to the collection.
            If pr.modpasiv = 1 Then upde.stare_text = "Comunicarea cu serverul ANAF SPV necesită prezența token-ului fizic."
            Dim upsv = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "sv")).FirstOrDefault
            If Not IsNothing(upsv) Then
                ' SPV staleness uses a one-hour threshold on the "sv" record, while the displayed
                ' age comes from "sp".
                If upsv.data.ToLocalTime < procesStart.AddHours(-1) Then
                    spvupd.ForeColor = Color.OrangeRed
                Else
                    spvupd.ForeColor = SystemColors.ControlText
                End If
                spvupd.Text = If(upde.data > #1/1/2011#, "Actualizat acum " + pr.s2hms(CLng((Date.UtcNow - upde.data).TotalSeconds), True), "N/A")
            End If
            If spvibox.Text <> "" AndAlso spvibox.Text <> upde.stare_text AndAlso upde.stare_text <> "" Then
                NotifyIcon1.Visible = True
                NotifyIcon1.BalloonTipTitle = "BelriLix SPV"
                NotifyIcon1.BalloonTipText = upde.stare_text
                NotifyIcon1.ShowBalloonTip(3000)
            End If
            spvibox.Text = upde.stare_text
            spvibox.Visible = upde.stare_text <> ""
        End If

        ' The "gf" record only drives the comisie label: a one-hour staleness colour and the
        ' elapsed-time text.
        upde = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "gf")).FirstOrDefault
        If Not IsNothing(upde) Then
            If upde.data.ToLocalTime < procesStart.AddHours(-1) Then
                acupd.ForeColor = Color.OrangeRed
            Else
                acupd.ForeColor = SystemColors.ControlText
            End If
            acupd.Text = If(upde.data > #1/1/2011#, "Actualizat acum " + pr.s2hms(CLng((Date.UtcNow - upde.data).TotalSeconds), True), "N/A")
        End If

        ' Firms status: the stored state text wins; only when it is empty is a message built from
        ' the count of firms with ONRC remarks.
        upde = uColl.Find(Builders(Of oUp).Filter.Eq(Function(x) x._id, "cf")).FirstOrDefault
        If Not IsNothing(upde) Then
            Dim ibc01 As String = upde.stare_text
            fiupd.Text = If(upde.data > #1/1/2011#, "Actualizat acum " + pr.s2hms(CLng((Date.UtcNow - upde.data).TotalSeconds), True), "N/A")
            ' Firms data counts as stale only after 25 hours, measured against the current time
            ' rather than procesStart.
            If upde.data.ToLocalTime < Now.AddHours(-25) Then
                fiupd.ForeColor = Color.OrangeRed
            Else
                fiupd.ForeColor = SystemColors.ControlText
            End If
            If ibc01 = "" Then
                ' A greater-than-empty-string filter matches documents whose onrcse is a non-empty
                ' string, so firms without remarks are not counted.
                n = CInt(pr.db.GetCollection(Of oCf)("cf").CountDocuments(Builders(Of oCf).Filter.Gt("onrcse", "")))
                If n > 0 Then ibc01 = "Există probleme semnalate de către ONRC la " & n & " firme (Instrumente > Rapoarte > Stare)"
            End If
            If fiibox.Text <> "" AndAlso fiibox.Text <> ibc01 AndAlso ibc01 <> "" Then
                NotifyIcon1.Visible = True
                NotifyIcon1.BalloonTipTitle = "BelriLix Firme"
                NotifyIcon1.BalloonTipText = ibc01
                NotifyIcon1.ShowBalloonTip(3000)
            End If
            fiibox.Text = ibc01
            fiibox.Visible = ibc01 <> ""
        End If

        'show printer queue items
        Dim prColl = pr.db.GetCollection(Of oPr)("pr")
        ' The printer queue icon shows how many print jobs are visible to this user and is hidden
        ' when there are none.
        Dim prnr As Integer = 0
        ' When the current user matches pr.NNUsername and modpasiv is below 2, every job is
        ' counted. Otherwise the filter restricts counting to jobs whose usn is the current user.
        Dim nn As Boolean = pr.NNUsername = pr.myUsername AndAlso pr.modpasiv < 2
        Dim filter As FilterDefinition(Of oPr) = Builders(Of oPr).Filter.Empty
        If Not nn Then filter = Builders(Of oPr).Filter.Eq("usn", pr.myUsername)
        prnr = CInt(prColl.CountDocuments(filter))
        If prnr > 0 Then
            ' The error icon is shown if at least one counted job has a non-empty stare_text.
            If prColl.CountDocuments(Builders(Of oPr).Filter.And(filter, Builders(Of oPr).Filter.Gt("stare_text", ""))) <> 0 Then
                prico.Image = My.Resources.printer_error
            Else
                prico.Image = My.Resources.printer
            End If
            prico.Visible = True
            prico.Text = CStr(prnr)
        Else
            prico.Visible = False
            prico.Text = ""
        End If

        ' This runs the same handler a tab switch runs, passing the tab control as sender, before
        ' any grid is filled.
        DotNetBarTabcontrol1_SelectedIndexChanged(DotNetBarTabcontrol1, EventArgs.Empty)

        ' Or (not OrElse) is harmless here; the section runs either for the selected tab or on a
        ' full refresh.
        If DotNetBarTabcontrol1.SelectedIndex = 0 Or all Then 'Declaratii
            ' The grid is left untouched while the tab is disabled or its menu is open, so rows
            ' are not rewritten under an open menu.
            If tabde.Enabled = True AndAlso Not MenuDecl.Visible Then
                Dim dez1 = pr.db.GetCollection(Of oDe)("de")
                ' The filter and sort are form fields kept per tab; Limit caps the row count at
                ' pr.myLimit.
                Dim c01 = dez1.Find(myFiltersDe).Sort(mySortDe).Limit(pr.myLimit).ToList()
                n = 0
                For Each c In c01
                    ' Rows are appended one at a time only when the index passes the current row
                    ' count, so existing rows are reused.
                    If n >= DataGridView1.Rows.Count Then DataGridView1.Rows.Add()
                    Dim e01 As String = c.tip
                    Dim rezz As String = c.stare_text
                    ' Long state text is cut to 2000 characters plus an ellipsis character. A
                    ' 2500-character text therefore displays as 2001 characters.
                    If rezz.Length > 2000 Then rezz = rezz.Substring(0, 2000) & ChrW(8230)
                    ' Rectified declarations get "R" appended to their type code, so a type "A"
                    ' displays as "AR".
                    If c.rect = True Then e01 += "R"
                    DataGridView1.Rows(n).Cells("de_id").Value = c._id.ToString
                    DataGridView1.Rows(n).Cells("defirma").Value = c.firma
                    DataGridView1.Rows(n).Cells("decui").Value = c.cui
                    DataGridView1.Rows(n).Cells("deluna").Value = c.luna
                    DataGridView1.Rows(n).Cells("detip").Value = e01
                    DataGridView1.Rows(n).Cells("deamef").Value = c.amef
                    DataGridView1.Rows(n).Cells("destare_text").Value = rezz
                    DataGridView1.Rows(n).Cells("derecip_id").Value = c.recip_id
                    e01 = ""
                    ' Dates at or before the cutoff are treated as unset and leave the cell blank;
                    ' others are converted with DateExtensions.toRomanianTime.
                    If c.recip_data > #1/1/2011# Then e01 = DateExtensions.toRomanianTime(c.recip_data).ToString("yyyy-MM-dd")
                    DataGridView1.Rows(n).Cells("derecip_data").Value = e01
                    e01 = ""
                    ' The dot appears when an email id differs from pr.Object0. Its colour comes
                    ' from email_de_stare: 1 orange-red, 2 forest green. Other values leave f0
                    ' Nothing, which converts to Color.Empty, so the default colour applies.
                    If c.email_de_id <> pr.Object0 Then e01 = "●"
                    Dim f0 As Object = Nothing
                    Select Case c.email_de_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView1.Rows(n).Cells("deemail_de_stare").Style.ForeColor = f0
                    DataGridView1.Rows(n).Cells("deemail_de_stare").Value = e01
                    f0 = Nothing
                    ' The SMS state sets the colour first, then the email state overrides it when
                    ' it is 1 or 2. With email state 2 and SMS state 1, the cell is green.
                    Select Case c.sms_pl_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    Select Case c.email_pl_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView1.Rows(n).Cells("deplati").Style.ForeColor = f0
                    DataGridView1.Rows(n).Cells("deplati").Value = pr.plsymbol_de(c)

                    ' For stare_tip 0, 2, 3, 4 and 5, " în " plus the time left until time_start
                    ' is appended. This is skipped when the text already says the process has
                    ' started ("a început"). The seconds are time_start minus now, so a start 90
                    ' seconds away passes 90 to pr.s2hms.
                    If c.stare_tip = 0 Or c.stare_tip = 2 Or c.stare_tip = 3 Or c.stare_tip = 4 Or c.stare_tip = 5 Then
                        If Not IsNothing(c.time_start) AndAlso Not rezz.Contains("a început") Then DataGridView1.Rows(n).Cells("destare_text").Value &= " în " & pr.s2hms(CLng((c.time_start - Date.UtcNow).TotalSeconds), False)
                    End If

                    DataGridView1.Rows(n).Cells("deusn").Value = c.usn
                    ' When declaration transmission is paused (Tag set in the status part), rows
                    ' in state 3 get the manual-stop message. This replaces any appended time, and
                    ' the row is coloured as state -1.
                    If depp.Tag = "pause" AndAlso c.stare_tip = 3 Then
                        DataGridView1.Rows(n).Cells("destare_text").Value = "Transmitere oprită manual. Dați click pe iconița portocalie din partea dreapta sus a ferestrei pentru a relua procedura."
                        DataGridView1.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(-1, c.hide, False)
                    Else
                        DataGridView1.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(c.stare_tip, c.hide, False)
                    End If
                    ' Foreground and background colours come from form helpers keyed on the hidden
                    ' flag and state; declaration rows always pass False for the third argument.
                    DataGridView1.Rows(n).DefaultCellStyle.ForeColor = tabelrowfore(c.hide)
                    n += 1
                Next

                ' Rows left over from a longer previous result are removed from the end position n
                ' until only the n filled rows remain.
                While DataGridView1.Rows.Count > n
                    DataGridView1.Rows.Remove(DataGridView1.Rows(n))
                End While
                ' The footer count reflects the rows shown, so it is at most pr.myLimit.
                defsc.Text = to10k(DataGridView1.Rows.Count)
                If n = 0 Then
                    destart.Visible = True
                Else
                    ' The placeholder is hidden only if it still shows the drag-and-drop prompt;
                    ' any other text it carries stays visible.
                    If destart.Text = "Trageți fișierele sau folderele aici" Then destart.Visible = False
                End If
                ' Counts documents with stare_tip below 10 across the whole collection, ignoring
                ' the tab's filter; zero shows "---".
                Dim dn = dez1.CountDocuments(Builders(Of oDe).Filter.Lt(Of Integer)("stare_tip", 10))
                If dn > 0 Then deurmz.Text = to10k(dn) Else deurmz.Text = "---"
            End If
        End If

        ' Invoices differ from declarations: the new flag is passed to the row colour helper, the
        ' state text is written in both branches, and the time suffix has no "a început" check.
        If DotNetBarTabcontrol1.SelectedIndex = 1 Or all Then 'Facturi
            If tabfa.Enabled = True AndAlso Not MenuFact.Visible Then
                Dim fa0 = pr.db.GetCollection(Of oFa)("fa")
                Dim fd0 = fa0.Find(myFiltersFa).Sort(mySortFa).Limit(pr.myLimit).ToList()
                n = 0
                For Each c In fd0
                    If n >= DataGridView4.Rows.Count Then DataGridView4.Rows.Add()
                    Dim e01 As String, ftip As String = ""
                    ' Only codes T, P and E have labels; any other code leaves the type cell
                    ' empty.
                    Select Case c.tip
                        Case "T" : ftip = "Trimis"
                        Case "P" : ftip = "Primit"
                        Case "E" : ftip = "Eroare"
                    End Select

                    Dim rezz As String = c.stare_text
                    If rezz.Length > 2000 Then rezz = rezz.Substring(0, 2000) & ChrW(8230)
                    DataGridView4.Rows(n).Cells("fa_id").Value = c._id.ToString
                    DataGridView4.Rows(n).Cells("fatip").Value = ftip
                    DataGridView4.Rows(n).Cells("facif").Value = c.cui.ToString
                    DataGridView4.Rows(n).Cells("fafirma_f").Value = c.firma_f
                    DataGridView4.Rows(n).Cells("facif_f").Value = c.cui_f.ToString
                    DataGridView4.Rows(n).Cells("fafirma_c").Value = c.firma_c
                    DataGridView4.Rows(n).Cells("facif_c").Value = c.cui_c.ToString
                    DataGridView4.Rows(n).Cells("fafirma_l").Value = c.firma_l
                    DataGridView4.Rows(n).Cells("fafact_id").Value = c.fact_id
                    e01 = ""
                    If c.fact_data > #1/1/2011# Then e01 = DateExtensions.toRomanianTime(c.fact_data).ToString("yyyy-MM-dd")
                    DataGridView4.Rows(n).Cells("fafact_data").Value = e01
                    ' The sum uses two decimals in the current culture. Non-RON amounts are
                    ' prefixed with their currency: a sum of 10 in EUR shows "EUR " followed by 10
                    ' with two decimals.
                    e01 = c.fact_sum.ToString("N2")
                    If c.fact_mon <> "RON" Then e01 = c.fact_mon & " " & e01
                    DataGridView4.Rows(n).Cells("fafact_sum").Value = e01

                    DataGridView4.Rows(n).Cells("fafact_ctr").Value = c.fact_ctr
                    ' Contract and order references are shown in dark red when they differ from
                    ' their fact_ctri / fact_ordi counterparts. Otherwise Nothing converts to
                    ' Color.Empty, so the default colour applies.
                    DataGridView4.Rows(n).Cells("fafact_ctr").Style.ForeColor = If(c.fact_ctr <> c.fact_ctri, Color.DarkRed, Nothing)

                    DataGridView4.Rows(n).Cells("fafact_ord").Value = c.fact_ord
                    DataGridView4.Rows(n).Cells("fafact_ord").Style.ForeColor = If(c.fact_ord <> c.fact_ordi, Color.DarkRed, Nothing)

                    DataGridView4.Rows(n).Cells("faaviz_id").Value = c.aviz_id
                    ' If(..., "") turns a missing id into an empty string, so the cell never holds
                    ' Nothing.
                    DataGridView4.Rows(n).Cells("farecip_id").Value = If(CStr(c.recip_id), "")
                    DataGridView4.Rows(n).Cells("famesaj_id").Value = If(CStr(c.mesaj_id), "")
                    e01 = ""
                    If c.recip_data > #1/1/2011# Then e01 = DateExtensions.toRomanianTime(c.recip_data).ToString("yyyy-MM-dd")
                    DataGridView4.Rows(n).Cells("farecip_data").Value = e01
                    e01 = ""
                    If c.email_fa_id <> pr.Object0 Then e01 = "●"
                    Dim f0 As Object = Nothing
                    Select Case c.email_fa_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView4.Rows(n).Cells("faemail_fa_stare").Style.ForeColor = f0
                    DataGridView4.Rows(n).Cells("faemail_fa_stare").Value = e01
                    DataGridView4.Rows(n).Cells("fausn").Value = c.usn
                    ' Paused invoice transmission overrides the text and colour of state-3 rows,
                    ' just as in the declarations grid.
                    If fvpp.Tag = "pause" AndAlso c.stare_tip = 3 Then
                        DataGridView4.Rows(n).Cells("fastare_text").Value = "Transmitere oprită manual. Dați click pe iconița portocalie din partea dreapta sus a ferestrei pentru a relua procedura."
                        DataGridView4.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(-1, c.hide, c.nou)
                    Else
                        DataGridView4.Rows(n).Cells("fastare_text").Value = rezz
                        ' The time suffix is appended to the possibly truncated text and applies
                        ' to the same five states as declarations.
                        If c.stare_tip = 0 Or c.stare_tip = 2 Or c.stare_tip = 3 Or c.stare_tip = 4 Or c.stare_tip = 5 Then
                            If Not IsNothing(c.time_start) Then DataGridView4.Rows(n).Cells("fastare_text").Value &= " în " & pr.s2hms(CLng((c.time_start - Date.UtcNow).TotalSeconds), False)
                        End If
                        DataGridView4.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(c.stare_tip, c.hide, c.nou)
                    End If
                    DataGridView4.Rows(n).DefaultCellStyle.ForeColor = tabelrowfore(c.hide)
                    n += 1
                Next
                While DataGridView4.Rows.Count > n
                    DataGridView4.Rows.Remove(DataGridView4.Rows(n))
                End While
                fafsc.Text = to10k(DataGridView4.Rows.Count)
                If n = 0 Then
                    fastart.Visible = True
                Else
                    If fastart.Text = "Trageți fișierele sau folderele aici" Then fastart.Visible = False
                End If
                ' Invoices still pending (stare_tip below 10) are counted across the whole
                ' collection, not just the filtered rows.
                Dim dn = fa0.CountDocuments(Builders(Of oFa).Filter.Lt(Of Integer)("stare_tip", 10))
                If dn > 0 Then faurmz.Text = to10k(dn) Else faurmz.Text = "---"
            End If
        End If

        ' Transports follow the invoice pattern, with the tvpp pause Tag and the new flag.
        If DotNetBarTabcontrol1.SelectedIndex = 2 Or all Then 'Transporturi
            If tabtr.Enabled = True AndAlso Not MenuTran.Visible Then
                Dim trn = pr.db.GetCollection(Of oTr)("tr")
                Dim tdoc = trn.Find(myFiltersTr).Sort(mySortTr).Limit(pr.myLimit).ToList()
                n = 0
                For Each c In tdoc
                    If n >= DataGridView5.Rows.Count Then DataGridView5.Rows.Add()
                    Dim e01 As String = ""
                    Dim rezz As String = c.stare_text
                    If rezz.Length > 2000 Then rezz = rezz.Substring(0, 2000) & ChrW(8230)
                    DataGridView5.Rows(n).Cells("tr_id").Value = c._id.ToString
                    DataGridView5.Rows(n).Cells("trfirma").Value = c.firma
                    DataGridView5.Rows(n).Cells("trcif").Value = c.cui.ToString
                    DataGridView5.Rows(n).Cells("trfirma_p").Value = c.firma_p
                    DataGridView5.Rows(n).Cells("trfirma_t").Value = c.firma_t
                    e01 = CStr(c.tr_tipop)
                    ' The operation code is shown as a label from pr.tran_tipop when the
                    ' dictionary has it; otherwise its number is shown as text.
                    If pr.tran_tipop.ContainsKey(c.tr_tipop) Then e01 = pr.tran_tipop(c.tr_tipop)
                    DataGridView5.Rows(n).Cells("trtr_tipop").Value = e01
                    DataGridView5.Rows(n).Cells("trvehicul").Value = c.vehicul
                    DataGridView5.Rows(n).Cells("trtr_data").Value = DateExtensions.toRomanianTime(c.tr_data).ToString("yyyy-MM-dd")
                    DataGridView5.Rows(n).Cells("trtr_ref").Value = c.tr_ref
                    DataGridView5.Rows(n).Cells("trrecip_uit").Value = If(c.recip_uit, "")
                    ' The UIT is shown in dark red in every state except 20.
                    DataGridView5.Rows(n).Cells("trrecip_uit").Style.ForeColor = If(c.stare_tip <> 20, Color.DarkRed, Nothing)

                    DataGridView5.Rows(n).Cells("trrecip_id").Value = If(CStr(c.recip_id), "")
                    DataGridView5.Rows(n).Cells("trrecip_data").Value = DateExtensions.toRomanianTime(c.recip_data).ToString("yyyy-MM-dd")
                    e01 = ""
                    If c.email_tr_id <> pr.Object0 Then e01 = "●"
                    Dim f0 As Object = Nothing
                    Select Case c.email_tr_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView5.Rows(n).Cells("tremail_tr_stare").Style.ForeColor = f0
                    DataGridView5.Rows(n).Cells("tremail_tr_stare").Value = e01
                    DataGridView5.Rows(n).Cells("trusn").Value = c.usn
                    If tvpp.Tag = "pause" AndAlso c.stare_tip = 3 Then
                        DataGridView5.Rows(n).Cells("trstare_text").Value = "Transmitere oprită manual. Dați click pe iconița portocalie din partea dreapta sus a ferestrei pentru a relua procedura."
                        DataGridView5.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(-1, c.hide, c.nou)
                    Else
                        DataGridView5.Rows(n).Cells("trstare_text").Value = rezz
                        ' Unlike declarations and invoices, state 2 gets no time-to-start suffix
                        ' here.
                        If c.stare_tip = 0 Or c.stare_tip = 3 Or c.stare_tip = 4 Or c.stare_tip = 5 Then
                            If Not IsNothing(c.time_start) Then DataGridView5.Rows(n).Cells("trstare_text").Value &= " în " & pr.s2hms(CLng((c.time_start - Date.UtcNow).TotalSeconds), False)
                        End If
                        DataGridView5.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(c.stare_tip, c.hide, c.nou)
                    End If
                    DataGridView5.Rows(n).DefaultCellStyle.ForeColor = tabelrowfore(c.hide)
                    n += 1
                Next
                While DataGridView5.Rows.Count > n
                    DataGridView5.Rows.Remove(DataGridView5.Rows(n))
                End While
                trfsc.Text = to10k(DataGridView5.Rows.Count)
                If n = 0 Then
                    trstart.Visible = True
                Else
                    If trstart.Text = "Trageți fișierele sau folderele aici" Then trstart.Visible = False
                End If
                ' Transports still pending (stare_tip below 10) are counted across the whole
                ' collection.
                Dim dn = trn.CountDocuments(Builders(Of oTr).Filter.Lt(Of Integer)("stare_tip", 10))
                If dn > 0 Then trurmz.Text = to10k(dn) Else trurmz.Text = "---"
            End If
        End If

        ' SPV rows have no paused override; the state text is always written and coloured by state
        ' and the new flag.
        If DotNetBarTabcontrol1.SelectedIndex = 3 Or all Then 'Spv
            If tabsp.Enabled = True AndAlso Not MenuSpv.Visible Then
                Dim spv = pr.db.GetCollection(Of oSp)("sp")
                Dim fd1 = spv.Find(myFiltersSp).Sort(mySortSp).Limit(pr.myLimit).ToList()
                n = 0
                For Each c In fd1
                    If n >= DataGridView2.Rows.Count Then DataGridView2.Rows.Add()
                    Dim rezz As String = c.stare_text
                    If rezz.Length > 2000 Then rezz = rezz.Substring(0, 2000) & ChrW(8230)
                    DataGridView2.Rows(n).Cells("sp_id").Value = c._id.ToString
                    DataGridView2.Rows(n).Cells("spfirma").Value = c.firma
                    DataGridView2.Rows(n).Cells("spcui").Value = c.cui
                    ' SPV dates use ToLocalTime instead of the Romanian-time helper used by the
                    ' other grids.
                    DataGridView2.Rows(n).Cells("spdata").Value = c.data.ToLocalTime.ToString("yyyy-MM-dd")

                    Dim e01 As String = ""
                    ' Download and request timestamps at or before the cutoff are treated as unset
                    ' and leave their cells blank.
                    If c.descarcat > #1/1/2011# Then e01 = c.descarcat.ToLocalTime.ToString("yyyy-MM-dd HH:mm")
                    DataGridView2.Rows(n).Cells("spdescarcat").Value = e01
                    e01 = ""
                    If c.solicitat > #1/1/2011# Then e01 = c.solicitat.ToLocalTime.ToString("yyyy-MM-dd HH:mm")
                    DataGridView2.Rows(n).Cells("spsolicitat").Value = e01

                    DataGridView2.Rows(n).Cells("sptip").Value = c.tip
                    DataGridView2.Rows(n).Cells("spdetalii").Value = c.detalii
                    DataGridView2.Rows(n).Cells("spstare_text").Value = rezz

                    ' Only states 0, 3 and 5 get the time-to-start suffix in this grid.
                    Select Case c.stare_tip
                        Case 0, 3, 5
                            If Not IsNothing(c.time_start) Then DataGridView2.Rows(n).Cells("spstare_text").Value &= " în " & pr.s2hms(CLng((c.time_start - Date.UtcNow).TotalSeconds), False)
                    End Select
                    DataGridView2.Rows(n).Cells("spanafId").Value = c.anafId 'IdSPV
                    DataGridView2.Rows(n).Cells("spsolicitare").Value = c.solicitare
                    DataGridView2.Rows(n).Cells("spintrebare").Value = c.intrebare
                    e01 = ""
                    If c.email_sp_id <> pr.Object0 Then e01 = "●"
                    Dim f0 As Object = Nothing
                    Select Case c.email_sp_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView2.Rows(n).Cells("spemail_sp_stare").Style.ForeColor = f0
                    DataGridView2.Rows(n).Cells("spemail_sp_stare").Value = e01
                    f0 = Nothing
                    ' Same payment colour rule as declarations: the email state overrides the SMS
                    ' state when it is 1 or 2.
                    Select Case c.sms_pl_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    Select Case c.email_pl_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView2.Rows(n).Cells("spplati").Style.ForeColor = f0
                    DataGridView2.Rows(n).Cells("spplati").Value = pr.plsymbol_sp(c)
                    DataGridView2.Rows(n).Cells("spusn").Value = c.usn
                    DataGridView2.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(c.stare_tip, c.hide, c.nou)
                    DataGridView2.Rows(n).DefaultCellStyle.ForeColor = tabelrowfore(c.hide)
                    n += 1
                Next
                While DataGridView2.Rows.Count > n
                    DataGridView2.Rows.Remove(DataGridView2.Rows(n))
                End While
                spfsc.Text = to10k(DataGridView2.Rows.Count)
                ' SPV documents still pending (stare_tip below 10) are counted across the whole
                ' collection.
                Dim dn = spv.CountDocuments(Builders(Of oSp).Filter.Lt(Of Integer)("stare_tip", 10))
                If dn > 0 Then spurmz.Text = to10k(dn) Else spurmz.Text = "---"
            End If
        End If

        ' Comisie rows show the state text untruncated, get no time suffix or pause override, and
        ' always pass False as the new flag.
        If DotNetBarTabcontrol1.SelectedIndex = 4 Or all Then 'comisie
            If tabac.Enabled = True AndAlso Not MenuAc.Visible Then
                Dim ac3 = pr.db.GetCollection(Of oAc)("ac")
                Dim fd1 = ac3.Find(myFiltersAc).Sort(mySortAc).Limit(pr.myLimit).ToList()
                n = 0
                For Each c In fd1
                    If n >= DataGridView6.Rows.Count Then DataGridView6.Rows.Add()
                    DataGridView6.Rows(n).Cells("ac_id").Value = c._id.ToString
                    DataGridView6.Rows(n).Cells("acfirma").Value = c.firma
                    DataGridView6.Rows(n).Cells("accui").Value = c.cui
                    DataGridView6.Rows(n).Cells("accontract").Value = c.contract
                    DataGridView6.Rows(n).Cells("acactivitate").Value = c.activitate

                    ' The start date is always formatted; only the end date is blank at or before
                    ' the cutoff.
                    DataGridView6.Rows(n).Cells("acdata_init").Value = c.data_init.ToLocalTime.ToString("yyyy-MM-dd")
                    Dim e01 As String = ""
                    If c.data_final > #1/1/2011# Then e01 = c.data_final.ToLocalTime.ToString("yyyy-MM-dd")
                    DataGridView6.Rows(n).Cells("acdata_final").Value = e01

                    DataGridView6.Rows(n).Cells("acres").Value = c.res
                    DataGridView6.Rows(n).Cells("acstare_text").Value = c.stare_text

                    DataGridView6.Rows(n).Cells("acfurnizor").Value = c.furnizor
                    e01 = ""
                    If c.email_ac_id <> pr.Object0 Then e01 = "●"
                    Dim f0 As Object = Nothing
                    Select Case c.email_ac_stare
                        Case 1 : f0 = Color.OrangeRed
                        Case 2 : f0 = Color.ForestGreen
                    End Select
                    DataGridView6.Rows(n).Cells("acemail_ac_stare").Style.ForeColor = f0
                    DataGridView6.Rows(n).Cells("acemail_ac_stare").Value = e01
                    DataGridView6.Rows(n).Cells("acusn").Value = c.usn
                    DataGridView6.Rows(n).DefaultCellStyle.BackColor = tabelrowcolor(c.stare_tip, c.hide, False)
                    DataGridView6.Rows(n).DefaultCellStyle.ForeColor = tabelrowfore(c.hide)
                    n += 1
                Next
                While DataGridView6.Rows.Count > n
                    DataGridView6.Rows.Remove(DataGridView6.Rows(n))
                End While
                acfsc.Text = to10k(DataGridView6.Rows.Count)
                ' Comisie documents still pending (stare_tip below 10) are counted across the
                ' whole collection.
                Dim dn = ac3.CountDocuments(Builders(Of oAc).Filter.Lt(Of Integer)("stare_tip", 10))
                If dn > 0 Then acurmz.Text = to10k(dn) Else acurmz.Text = "---"
            End If
        End If

        ' The firms grid has no row limit and no pending counter; its status comes only from the
        ' "cf" record handled above.
        If DotNetBarTabcontrol1.SelectedIndex = 5 Or all Then 'Firme / Cereri Cui
            If tabcf.Enabled = True AndAlso Not (MenuFirme.Visible) Then
                Dim cf01 = pr.db.GetCollection(Of oCf)("cf")
                Dim fd0 = cf01.Find(myFiltersCf).Sort(mySortCf).ToList()
                ' Year.month strings are zero-padded, so string comparison follows calendar order:
                ' month 09 sorts before month 10.
                Dim stal As String = Today.ToString("yyyy.MM")
                Dim stlu As String = Today.ToString("yyyy.MM")
                n = 0
                For Each c In fd0
                    If n >= DataGridView3.Rows.Count Then DataGridView3.Rows.Add()
                    'Vectori
                    Dim rez01 As String = ""
                    Dim g0 As Integer = 0
                    For Each vector In c.vector
                        ' A vector is active when it started on or before the current month and
                        ' either has no stop month or stops on or after it. Active vectors with
                        ' cat above 0 are listed with a period suffix; others are only counted.
                        If vector.luna_start <= stlu AndAlso (vector.luna_stop >= stlu Or vector.luna_stop = "") Then
                            If vector.cat > 0 Then
                                rez01 &= vector.obe
                                ' Periods 1, 3, 6 and 12 add -L, -T, -S and -A. Any other period
                                ' adds no suffix. An active vector with obe "D", per 3 and cat 1,
                                ' plus two active ones with cat 0, gives "D-T AMEF-2".
                                Select Case vector.per
                                    Case 1 : rez01 &= "-L"
                                    Case 3 : rez01 &= "-T"
                                    Case 6 : rez01 &= "-S"
                                    Case 12 : rez01 &= "-A"
                                End Select
                                rez01 &= " "
                            Else
                                g0 += 1
                            End If
                        End If
                    Next
                    If g0 > 0 Then rez01 &= "AMEF-" & g0 & " "
                    rez01 = rez01.Trim
                    ' The same _id is written to both the fiid and fi_id columns.
                    DataGridView3.Rows(n).Cells("fiid").Value = c._id
                    DataGridView3.Rows(n).Cells("fifirma").Value = c.firma
                    DataGridView3.Rows(n).Cells("fiali").Value = c.ali
                    DataGridView3.Rows(n).Cells("fi_id").Value = c._id
                    DataGridView3.Rows(n).Cells("firegcom").Value = c.regcom
                    DataGridView3.Rows(n).Cells("ficert").Value = c.cert
                    DataGridView3.Rows(n).Cells("fiadresa").Value = c.adresa
                    DataGridView3.Rows(n).Cells("fivector").Value = rez01
                    DataGridView3.Rows(n).Cells("fiobs").Value = c.obs
                    DataGridView3.Rows(n).Cells("fires").Value = c.res
                    DataGridView3.Rows(n).Cells("fitrez").Value = c.trez
                    DataGridView3.Rows(n).Cells("fiemail").Value = c.email
                    DataGridView3.Rows(n).Cells("fitel").Value = c.tel
                    DataGridView3.Rows(n).Cells("firep").Value = c.rep
                    DataGridView3.Rows(n).Cells("figrupa").Value = c.grupa
                    rez01 = ""
                    ' A CAEN code is zero-padded to four digits, so 123 shows "0123". A code of 0
                    ' or less leaves the cell blank.
                    If c.caen > 0 Then rez01 = c.caen.ToString("D4")
                    DataGridView3.Rows(n).Cells("ficaen").Value = rez01
                    rez01 = ""
                    If c.prts.Count > 0 Then rez01 = CStr(c.prts.Count)
                    DataGridView3.Rows(n).Cells("fiprts").Value = rez01
                    rez01 = ""
                    If c.emls.Count > 0 Then rez01 = CStr(c.emls.Count)
                    DataGridView3.Rows(n).Cells("fiemls").Value = rez01
                    Dim abn01 As Integer = 0, acn01 As Integer = 0
                    ' Subscriptions use the same active-month test as vectors. Each active one
                    ' adds 1 to the subscription count and its acts count to the activity total.
                    ' Zero totals display as blank cells.
                    For Each abon In c.abos
                        If abon.Value.luna_start <= stlu AndAlso (abon.Value.luna_stop >= stlu Or abon.Value.luna_stop = "") Then
                            abn01 = abn01 + 1
                            acn01 = acn01 + abon.Value.acts.Count
                        End If
                    Next
                    rez01 = ""
                    If abn01 > 0 Then rez01 = CStr(abn01)
                    DataGridView3.Rows(n).Cells("fiab").Value = rez01
                    rez01 = ""
                    If acn01 > 0 Then rez01 = CStr(acn01)
                    DataGridView3.Rows(n).Cells("fiac").Value = rez01

                    'Spv
                    rez01 = ""
                    If c.spv Then rez01 = "●"
                    Dim g1 As Color = Color.ForestGreen
                    ' The colour is set even when no dot is shown. It turns orange-red when the
                    ' last SPV check is more than 5 hours before procesStart.
                    If c.spv_ult.ToLocalTime < procesStart.AddHours(-5) Then g1 = Color.OrangeRed
                    DataGridView3.Rows(n).Cells("fispv").Style.ForeColor = g1
                    DataGridView3.Rows(n).Cells("fispv").Value = rez01

                    'Efactura
                    rez01 = ""
                    ' The e-invoice and transport dots appear only when SPV is also enabled for
                    ' the firm; their staleness colours follow the same 5-hour rule.
                    If c.spv AndAlso c.efa Then rez01 = "●"
                    g1 = Color.ForestGreen
                    If c.efa_ult.ToLocalTime < procesStart.AddHours(-5) Then g1 = Color.OrangeRed
                    DataGridView3.Rows(n).Cells("fiefa").Style.ForeColor = g1
                    DataGridView3.Rows(n).Cells("fiefa").Value = rez01

                    'Efacturatr
                    rez01 = ""
                    If c.spv AndAlso c.etr Then rez01 = "●"
                    g1 = Color.ForestGreen
                    If c.etr_ult.ToLocalTime < procesStart.AddHours(-5) Then g1 = Color.OrangeRed
                    DataGridView3.Rows(n).Cells("fietr").Style.ForeColor = g1
                    DataGridView3.Rows(n).Cells("fietr").Value = rez01

                    'EPLATI
                    g1 = Color.ForestGreen
                    rez01 = ""
                    If c.epl Then rez01 = "●"
                    ' Green means the stored month begins with the current year.month. Otherwise
                    ' it is orange-red, but a value ending in "X" is steel blue, because that
                    ' check runs last.
                    If Not c.epl_luna.StartsWith(stal) Then g1 = Color.OrangeRed
                    If c.epl_luna.EndsWith("X") Then g1 = Color.SteelBlue
                    DataGridView3.Rows(n).Cells("fiepl").Value = rez01
                    DataGridView3.Rows(n).Cells("fiepl").Style.ForeColor = g1

                    'SMS_TRIMITE
                    g1 = Color.ForestGreen
                    rez01 = ""
                    If c.stp Then rez01 = "●"
                    If Not c.stp_luna.StartsWith(stal) Then g1 = Color.OrangeRed
                    If c.stp_luna.EndsWith("X") Then g1 = Color.SteelBlue
                    DataGridView3.Rows(n).Cells("fistp").Value = rez01
                    DataGridView3.Rows(n).Cells("fistp").Style.ForeColor = g1
                    DataGridView3.Rows(n).Cells("fiusn").Value = c.usn
                    ' Later checks override earlier ones, so an inactive firm is tomato even with
                    ' ONRC remarks. ONRC remarks (yellow) override tiptva 2 (light grey).
                    g1 = Color.WhiteSmoke
                    If c.tiptva = 2 Then g1 = Color.LightGray
                    If c.onrcse.Length > 0 Then g1 = Color.Yellow
                    If c.activa = False Then g1 = Color.Tomato
                    DataGridView3.Rows(n).DefaultCellStyle.BackColor = g1
                    n += 1
                Next
                ' Leftover rows from a longer previous list are removed so the grid holds exactly
                ' the firms returned.
                While DataGridView3.Rows.Count > n
                    DataGridView3.Rows.Remove(DataGridView3.Rows(n))
                End While
                fifsc.Text = to10k(DataGridView3.Rows.Count)
            End If
        End If
    End Sub

End Class
