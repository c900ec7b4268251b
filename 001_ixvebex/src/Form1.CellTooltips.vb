' Builds hover tooltips for six data grids. When the pointer enters a new cell, the handler
' recolors the row's text and, for certain column names, assembles a multi-line explanation from
' database records. The main record is always fetched by _id using the hovered row's first column,
' as a Long for company columns and as an ObjectId for the others. Secondary lookups follow ids
' stored on that record into the "cf", "et" and "up" collections. Columns without a branch fall
' back to their own cell text. The field lastcell carries state between calls so the work runs
' once per cell entry, and it is updated only at the end, so any early exit makes the next move
' over the same cell repeat the lookup.
Imports Microsoft.VisualBasic.Logging
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Driver
Imports System.Linq.Expressions
Imports System.Math
Imports System.Net.WebRequestMethods
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Forms.ComponentModel.Com2Interop

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by all six grids. sender is typed Object, so every grid member used here is resolved
    ''' by late binding at run time. e.RowIndex is -1 over the column header.
    ''' </summary>
    Private Sub DataGridView_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove, DataGridView2.CellMouseMove, DataGridView3.CellMouseMove, DataGridView4.CellMouseMove, DataGridView5.CellMouseMove, DataGridView6.CellMouseMove
        Dim s As String = ""
        ' Packs the cell as X = row index and Y = column index. Comparing it with lastcell detects
        ' a move to another cell, and moves within the same cell do nothing.
        Dim p As New Point(e.RowIndex, e.ColumnIndex)
        ' rowleavecolor runs on every cell change, including a move onto the header, before the
        ' new row gets its color.
        If p <> lastcell Then
            rowleavecolor(sender)
            ' The header row skips all tooltip work, so s stays empty and the tooltips are cleared
            ' below.
            If e.RowIndex >= 0 Then
                Dim col As Object = sender.Rows(p.X).DefaultCellStyle.BackColor
                ' Picks a text color that contrasts with the row background from the weighted
                ' brightness R*0.2126 + G*0.7152 + B*0.0722. A background of (100,150,50) gives
                ' 21.26 + 107.28 + 3.61 = 132.15, which is below 200, so the text turns
                ' LightYellow; pure white gives 255 and turns Magenta.
                If p.X >= 0 Then col = If(col.R * 0.2126 + col.G * 0.7152 + col.B * 0.0722 < 200, Color.LightYellow, Color.Magenta)
                Dim i As Object
                ' Starts at column 1, so the key column keeps its color.
                For i = 1 To sender.Columns.Count - 1
                    ' Only cells whose ForeColor is still unset are filled, so colors assigned
                    ' elsewhere are kept.
                    If sender.Rows(p.X).Cells(i).Style.ForeColor = Nothing Then sender.Rows(p.X).Cells(i).Style.ForeColor = col
                Next
                ' The raw cell text is the default tooltip. The deplati and spplati branches also
                ' test it to decide what to show.
                Dim t As String = sender.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                Dim n As String = sender.Columns(e.ColumnIndex).Name
                ' Both plan columns share one builder, and the later checks add lines specific to
                ' each column.
                If n = "fiepl" Or n = "fistp" Then
                    t = ""
                    ' Company rows keep their numeric key in column 0, which is used as the _id in
                    ' the "cf" collection.
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    ' When no company matches, the handler returns before the tooltip or lastcell
                    ' is touched. The previous tooltip text stays, and the lookup repeats on the
                    ' next move.
                    If IsNothing(fir) Then Exit Sub
                    ' Only myluan, vectorcomplet, obls and opls are read from the vector. myluan
                    ' follows the "Termen" label, and vectorcomplet chooses between the complete
                    ' and incomplete wording.
                    Dim ov As New obligsVector(pr.db, fir, Nothing)
                    t = "Termen " & ov.myluan & Environment.NewLine & "Vector "
                    If ov.vectorcomplet Then
                        t &= "îndeplinit."
                    Else
                        t &= "incomplet:"
                    End If
                    t &= Environment.NewLine
                    ' With no required items the opls list is not printed at all, even if it has
                    ' entries.
                    If ov.obls.Count = 0 Then
                        t &= "Fără obligații" & Environment.NewLine
                    Else
                        ' Each obls entry maps a name to a Boolean: True prints "ok" and False
                        ' prints "lipsă", separated from the name by a tab.
                        For Each kvp In ov.obls
                            t &= kvp.Key & vbTab
                            If kvp.Value Then
                                t &= "ok"
                            Else
                                t &= "lipsă"
                            End If
                            t &= Environment.NewLine
                        Next
                        For Each kvp In ov.opls
                            ' Optional entries are printed with the label "opțional" and no
                            ' status.
                            t &= kvp.Key & vbTab & "opțional" & Environment.NewLine
                        Next
                    End If
                    ' The email address is checked only for the email plan column and the phone
                    ' number only for the SMS plan column; the treasury field is checked for both.
                    If n = "fiepl" AndAlso fir.email = "" Then
                        t &= "Adresă email" & vbTab & "lipsă" & Environment.NewLine
                    End If
                    If (n = "fiepl" Or n = "fistp") AndAlso fir.trez = "" Then
                        t &= "Trezorerie" & vbTab & "lipsă" & Environment.NewLine
                    End If
                    If n = "fistp" AndAlso fir.tel = "" Then
                        t &= "Număr telefon" & vbTab & "lipsă" & Environment.NewLine
                    End If
                    If n = "fiepl" Then
                        ' epl_luna has three states. Empty means nothing was sent. A value ending
                        ' in "X" marks a month with zero payments, and only its first seven
                        ' characters, the yyyy.MM part, are shown. Anything else is shown whole as
                        ' the month of the last email.
                        If fir.epl_luna = "" Then
                            t += "Nu a fost trimis email"
                        ElseIf fir.epl_luna.EndsWith("X") Then
                            t &= "Valoare plăți 0 în " & fir.epl_luna.Substring(0, 7)
                        Else
                            t += "Ultimul email trimis în " & fir.epl_luna
                        End If
                        t += Environment.NewLine
                    End If
                    If n = "fistp" Then
                        ' Same three-state reading as epl_luna, applied to stp_luna for SMS.
                        If fir.stp_luna = "" Then
                            t += "Nu a fost trimis SMS"
                        ElseIf fir.stp_luna.EndsWith("X") Then
                            t &= "Valoare plăți 0 în " & fir.stp_luna.Substring(0, 7)
                        Else
                            t += "Ultimul SMS trimis în " & fir.stp_luna
                        End If
                        t += Environment.NewLine
                    End If


                ElseIf n = "fiprts" Then
                    t = ""
                    ' Same key rule as above: column 0 parsed as a Long selects the company.
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    ' prts holds the names of the automatically printed file types. An empty list
                    ' gets a single explanatory line instead of a heading.
                    If fir.prts.Count = 0 Then
                        t = "Nu se tipăresc automat fișiere"
                    Else
                        t = "Se tipăresc automat fișierele:" & Environment.NewLine
                        For Each sf In fir.prts
                            t &= sf & Environment.NewLine
                        Next
                    End If

                ElseIf n = "fiemls" Then
                    t = ""
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    ' An empty emls list gives a single line saying nothing is emailed
                    ' automatically.
                    If fir.emls.Count = 0 Then
                        t = "Nu se trimit automat fișiere pe email"
                    Else
                        t = "Se trimit automat fișierele pe email:" & Environment.NewLine
                        For Each sf In fir.emls
                            ' Each file type in emls is listed, followed by its own address when
                            ' emailfi has an entry for that type; otherwise nothing is appended to
                            ' the name.
                            t &= sf & If(fir.emailfi.ContainsKey(sf), " la " & fir.emailfi(sf), "") & Environment.NewLine
                        Next
                    End If

                ElseIf n = "fiab" Then
                    t = ""
                    ' Month strings in yyyy.MM form compare correctly as text because the year
                    ' comes first and both parts are zero padded. The active test below depends on
                    ' this.
                    Dim luna As String = Date.Now.ToString("yyyy.MM")
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    For Each ab In fir.abos
                        t &= ab.Value.nume
                        ' A subscription is active when it started in or before the current month
                        ' and either ends in or after it or has an empty luna_stop, which the test
                        ' treats as having no end month.
                        If ab.Value.luna_start <= luna AndAlso (ab.Value.luna_stop >= luna Or ab.Value.luna_stop = "") Then
                            t &= " - activ"
                        Else
                            t &= " - inactiv"
                        End If
                        t &= Environment.NewLine
                    Next
                    ' The heading is added only when at least one subscription produced a line, so
                    ' a company without subscriptions leaves t empty.
                    If t <> "" Then
                        t = "Contracte de abonament:" & Environment.NewLine & t
                    End If

                ElseIf n = "fiac" Then
                    t = ""
                    Dim luna As String = Date.Now.ToString("yyyy.MM")
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    For Each ab In fir.abos
                        ' Every activity of every subscription is listed, and each takes the
                        ' active or inactive state of its parent subscription rather than a date
                        ' of its own.
                        For Each ac In ab.Value.acts
                            t &= ac.nume
                            If ab.Value.luna_start <= luna AndAlso (ab.Value.luna_stop >= luna Or ab.Value.luna_stop = "") Then
                                t &= " - activ"
                            Else
                                t &= " - inactiv"
                            End If
                            t &= Environment.NewLine
                        Next
                    Next
                    If t <> "" Then
                        t = "Activități (task-uri):" & Environment.NewLine & t
                    End If

                ElseIf n = "fispv" Then
                    t = ""
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    ' The stored times are converted with ToLocalTime before formatting, so the
                    ' tooltip shows the machine's local clock.
                    t = "Lista mesaje SPV actualizată la " & fir.spv_ult.ToLocalTime.ToString("dd.MM.yyyy HH:mm") & Environment.NewLine & "Ultima încercare de actualizare la " & fir.spv_try.ToLocalTime.ToString("dd.MM.yyyy HH:mm")
                ElseIf n = "fiefa" Then
                    t = ""
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    ' Shows three e-Factura timestamps: the last successful list update, the last
                    ' attempt, and when the invoice summary was sent.
                    t = "Lista e-Factura actualizată la " & fir.efa_ult.ToLocalTime.ToString("dd.MM.yyyy HH:mm") & Environment.NewLine &
                        "Ultima încercare de actualizare la " & fir.efa_try.ToLocalTime.ToString("dd.MM.yyyy HH:mm") & Environment.NewLine &
                        "Sumar facturi trimis la " & fir.sfa_ult.ToLocalTime.ToString("dd.MM.yyyy HH:mm")
                ElseIf n = "fietr" Then
                    t = ""
                    Dim cui As Long = Long.Parse(sender.Rows(e.RowIndex).Cells(0).Value.ToString)
                    Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
                    If IsNothing(fir) Then Exit Sub
                    ' Same two-timestamp layout as the SPV branch, read from the e-Transport
                    ' fields.
                    t = "Lista e-Transport actualizată la " & fir.etr_ult.ToLocalTime.ToString("dd.MM.yyyy HH:mm") & Environment.NewLine & "Ultima încercare de actualizare la " & fir.etr_try.ToLocalTime.ToString("dd.MM.yyyy HH:mm")

                ElseIf n = "deemail_de_stare" Then
                    t = ""
                    ' The row's ObjectId key finds the declaration, and email_de_id links it to a
                    ' record in the "et" collection.
                    Dim de As oDe = pr.db.GetCollection(Of oDe)("de").Find(Builders(Of oDe).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                    ' Any value other than pr.Object0 is used as an email record id. That email's
                    ' status is shown and no reasons are listed; if the record cannot be found, t
                    ' stays empty.
                    If de.email_de_id <> pr.Object0 Then
                        Dim em As oEt = pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", de.email_de_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                        End If
                    Else
                        ' Each unmet condition below adds one "- " line. If none is added, the
                        ' tooltip says the email should go out shortly.
                        t = ""
                        Dim flg As Boolean = False
                        ' The loop only tests whether any template in pr.mySet.htmsg has the
                        ' matching category. It keeps going after a match, which does not change
                        ' the result.
                        For Each msg In pr.mySet.htmsg
                            If msg.Value.cat = "Email declarații" Then flg = True
                        Next
                        If Not flg Then t &= "- Nu este definit un model ""Email declarații"" în Setări > Mesaje" & Environment.NewLine
                        ' Dates older than 30 days before now are reported.
                        If de.recip_data < Date.Now.AddDays(-30) Then
                            t &= "- Nu este mai recentă de 30 zile" & Environment.NewLine
                        End If
                        ' Only stare_tip values 20 and 21 are accepted here.
                        If Not (de.stare_tip = 20 Or de.stare_tip = 21) Then
                            t &= "- Nu este ok recipisa" & Environment.NewLine
                        End If
                        ' Either a PDF or a receipt file is enough, so the reason appears only
                        ' when both are missing.
                        If de.file_PDF = pr.Object0 AndAlso de.file_recip = pr.Object0 Then
                            t &= "- Nu există fișierul PDF" & Environment.NewLine
                        End If
                        Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", de.cui)).FirstOrDefault
                        If Not IsNothing(fir) Then
                            ' Either DECLARATIE or RECIPISA in emls satisfies the file selection
                            ' check.
                            If Not (fir.emls.Contains("DECLARATIE") Or fir.emls.Contains("RECIPISA")) Then
                                t &= "- Nu este selectată DECLARATIE/RECIPISA în Modifică firma > Fișiere" & Environment.NewLine
                            End If
                            ' The address check passes if the general email is set or emailfi has
                            ' a per-file address for DECLARATIE or RECIPISA.
                            If fir.email = "" AndAlso Not fir.emailfi.ContainsKey("DECLARATIE") AndAlso Not fir.emailfi.ContainsKey("RECIPISA") Then
                                t &= "- Nu este definită o adresă de email în Modifică firma" & Environment.NewLine
                            End If
                        Else
                            t &= "- Nu este definită firma" & Environment.NewLine
                        End If
                        ' When reasons are present, a heading is put in front of them. Otherwise
                        ' the tooltip says the email is due shortly and, when it exists, adds the
                        ' time from the "up" document with _id "em".
                        If t <> "" Then
                            t = "Nu a fost trimis prin email deoarece:" & Environment.NewLine & t
                        Else
                            t = "Ar trebui să fie trimis prin email în scurt timp." & Environment.NewLine
                            Dim up As oUp = pr.db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "em")).FirstOrDefault
                            If Not IsNothing(up) Then
                                t &= "Ultima actualizare a fost la " & up.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                            End If
                        End If
                    End If

                ElseIf n = "faemail_fa_stare" Then
                    t = ""
                    Dim fa As oFa = pr.db.GetCollection(Of oFa)("fa").Find(Builders(Of oFa).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                    ' Same structure as the declaration branch, except that stare_tip 22 is also
                    ' accepted and an XML file is required instead of a PDF.
                    If fa.email_fa_id <> pr.Object0 Then
                        Dim em As oEt = pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", fa.email_fa_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                        End If
                    Else
                        t = ""
                        Dim flg As Boolean = False
                        For Each msg In pr.mySet.htmsg
                            If msg.Value.cat = "Email facturi" Then flg = True
                        Next
                        If Not flg Then t &= "- Nu este definit un model ""Email facturi"" în Setări > Mesaje" & Environment.NewLine
                        If fa.recip_data < Date.Now.AddDays(-30) Then
                            t &= "- Nu este mai recentă de 30 zile" & Environment.NewLine
                        End If
                        If Not (fa.stare_tip = 20 Or fa.stare_tip = 21 Or fa.stare_tip = 22) Then
                            t &= "- Nu s-a primit răspuns" & Environment.NewLine
                        End If
                        If fa.file_XML = pr.Object0 Then
                            t &= "- Nu există fișierul XML" & Environment.NewLine
                        End If
                        Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", fa.cui)).FirstOrDefault
                        If Not IsNothing(fir) Then
                            Dim email As String = ""
                            ' When the company defines contracts, the first contract that matches
                            ' the invoice decides the address, and the emls and email checks are
                            ' skipped.
                            If fir.ctrs.Count > 0 Then
                                For Each ctr In fir.ctrs
                                    ' Each contract field is either a wildcard ("" for text, 0 for
                                    ' cui_p) or must equal the invoice; cui_p may match either
                                    ' cui_c or cui_f. A contract with tip "", cui_p 0 and empty
                                    ' ctr and ord matches every invoice, and the loop stops at it.
                                    If (ctr.tip = fa.tip Or ctr.tip = "") AndAlso (ctr.cui_p = fa.cui_c Or ctr.cui_p = fa.cui_f Or ctr.cui_p = 0) AndAlso (fa.fact_ctr = ctr.ctr Or ctr.ctr = "") AndAlso (fa.fact_ord = ctr.ord Or ctr.ord = "") Then
                                        email = ctr.email
                                        Exit For
                                    End If
                                Next
                                ' A matching contract with an empty email is reported the same way
                                ' as no matching contract.
                                If email = "" Then
                                    t &= "- Nu este definit un contract/comandă corespunzător în Modifică firma" & Environment.NewLine
                                End If
                            Else
                                ' Without contracts, the invoice type picks which file option and
                                ' per-file address apply. Type "E" always adds a reason, and any
                                ' other type not listed adds none.
                                Select Case fa.tip
                                    Case "P"
                                        If Not fir.emls.Contains("FACTURI PRIMITE") Then
                                            t &= "- Nu este selectată opțiunea FACTURI PRIMITE în Modifică firma > Fișiere" & Environment.NewLine
                                        End If
                                        If fir.email = "" AndAlso Not fir.emailfi.ContainsKey("FACTURI PRIMITE") Then
                                            t &= "- Nu este definită o adresă de email în Modifică firma" & Environment.NewLine
                                        End If
                                    Case "T"
                                        If Not fir.emls.Contains("FACTURI TRIMISE") Then
                                            t &= "- Nu este selectată opțiunea FACTURI TRIMISE în Modifică firma > Fișiere" & Environment.NewLine
                                        End If
                                        If fir.email = "" AndAlso Not fir.emailfi.ContainsKey("FACTURI TRIMISE") Then
                                            t &= "- Nu este definită o adresă de email în Modifică firma" & Environment.NewLine
                                        End If
                                    Case "E"
                                        t &= "- Este un mesaj de eroare neasociat unei facturi" & Environment.NewLine
                                End Select
                            End If
                        Else
                            t &= "- Nu este definită firma" & Environment.NewLine
                        End If
                        If t <> "" Then
                            t = "Nu a fost trimis prin email deoarece:" & Environment.NewLine & t
                        Else
                            t = "Ar trebui să fie trimis prin email în scurt timp." & Environment.NewLine
                            Dim up As oUp = pr.db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "em")).FirstOrDefault
                            If Not IsNothing(up) Then
                                t &= "Ultima actualizare a fost la " & up.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                            End If
                        End If
                    End If

                ElseIf n = "tremail_tr_stare" Then
                    t = ""
                    Dim tr As oTr = pr.db.GetCollection(Of oTr)("tr").Find(Builders(Of oTr).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                    ' The transport branch follows the invoice rules: stare_tip 20, 21 or 22, an
                    ' XML file, and the TRANSPORTURI option with either a general or a per-file
                    ' address.
                    If tr.email_tr_id <> pr.Object0 Then
                        Dim em As oEt = pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", tr.email_tr_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                        End If
                    Else
                        t = ""
                        Dim flg As Boolean = False
                        For Each msg In pr.mySet.htmsg
                            If msg.Value.cat = "Email transporturi" Then flg = True
                        Next
                        If Not flg Then t &= "- Nu este definit un model ""Email transporturi"" în Setări > Mesaje" & Environment.NewLine
                        If tr.recip_data < Date.Now.AddDays(-30) Then
                            t &= "- Nu este mai recentă de 30 zile" & Environment.NewLine
                        End If
                        If Not (tr.stare_tip = 20 Or tr.stare_tip = 21 Or tr.stare_tip = 22) Then
                            t &= "- Nu s-a primit răspuns" & Environment.NewLine
                        End If
                        If tr.file_XML = pr.Object0 Then
                            t &= "- Nu există fișierul XML" & Environment.NewLine
                        End If
                        Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", tr.cui)).FirstOrDefault
                        If Not IsNothing(fir) Then
                            If Not fir.emls.Contains("TRANSPORTURI") Then
                                t &= "- Nu este selectată opțiunea TRANSPORTURI în Modifică firma > Fișiere" & Environment.NewLine
                            End If
                            If fir.email = "" AndAlso Not fir.emailfi.ContainsKey("TRANSPORTURI") Then
                                t &= "- Nu este definită o adresă de email în Modifică firma" & Environment.NewLine
                            End If
                        Else
                            t &= "- Nu este definită firma" & Environment.NewLine
                        End If
                        If t <> "" Then
                            t = "Nu a fost trimis prin email deoarece:" & Environment.NewLine & t
                        Else
                            t = "Ar trebui să fie trimis prin email în scurt timp." & Environment.NewLine
                            Dim up As oUp = pr.db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "em")).FirstOrDefault
                            If Not IsNothing(up) Then
                                t &= "Ultima actualizare a fost la " & up.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                            End If
                        End If
                    End If

                ElseIf n = "spemail_sp_stare" Then
                    t = ""
                    Dim sp As oSp = pr.db.GetCollection(Of oSp)("sp").Find(Builders(Of oSp).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                    ' For SPV messages, the file option and the per-file address key are the
                    ' message's own tip, the age test uses its data field, and only stare_tip 20
                    ' is accepted.
                    If sp.email_sp_id <> pr.Object0 Then
                        Dim em As oEt = pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", sp.email_sp_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                        End If
                    Else
                        t = ""
                        Dim flg As Boolean = False
                        For Each msg In pr.mySet.htmsg
                            If msg.Value.cat = "Email spv" Then flg = True
                        Next
                        If Not flg Then t &= "- Nu este definit un model Email spv în Setări > Mesaje" & Environment.NewLine
                        If sp.data < Date.Now.AddDays(-30) Then
                            t &= "- Nu este mai recentă de 30 zile" & Environment.NewLine
                        End If
                        If Not (sp.stare_tip = 20) Then
                            t &= "- Nu s-a primit răspuns ok" & Environment.NewLine
                        End If
                        If sp.file_PDF = pr.Object0 Then
                            t &= "- Nu există fișierul PDF" & Environment.NewLine
                        End If
                        Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", sp.cui)).FirstOrDefault
                        If Not IsNothing(fir) Then
                            ' The option name in the reason is built from sp.tip, so each message
                            ' type names its own missing setting.
                            If Not fir.emls.Contains(sp.tip) Then
                                t &= "- Nu este selectată opțiunea " & sp.tip & " în Modifică firma > Fișiere" & Environment.NewLine
                            End If
                            If fir.email = "" AndAlso Not fir.emailfi.ContainsKey(sp.tip) Then
                                t &= "- Nu este definită o adresă de email în Modifică firma" & Environment.NewLine
                            End If
                        Else
                            t &= "- Nu este definită firma" & Environment.NewLine
                        End If
                        If t <> "" Then
                            t = "Nu a fost trimis prin email deoarece:" & Environment.NewLine & t
                        Else
                            t = "Ar trebui să fie trimis prin email în scurt timp." & Environment.NewLine
                            Dim up As oUp = pr.db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "em")).FirstOrDefault
                            If Not IsNothing(up) Then
                                t &= "Ultima actualizare a fost la " & up.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                            End If
                        End If
                    End If

                ElseIf n = "acemail_ac_stare" Then
                    t = ""
                    Dim ac As oAc = pr.db.GetCollection(Of oAc)("ac").Find(Builders(Of oAc).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                    If ac.email_ac_id <> pr.Object0 Then
                        Dim em As oEt = pr.db.GetCollection(Of oEt)("et").Find(Builders(Of oEt).Filter.Eq("_id", ac.email_ac_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                        End If
                    Else
                        t = ""
                        ' When notif is False, the only reason given is that no notification is
                        ' needed, and none of the other checks run.
                        If ac.notif Then
                            Dim email As String = ""
                            ' The company's general email is the default address. It stays empty
                            ' if the company is missing, which the final check then reports.
                            Dim fir As oCf = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", ac.cui)).FirstOrDefault
                            If Not IsNothing(fir) Then
                                email = fir.email
                            End If
                            ' stare_tip 0, 1 and 2 use the reminder template and date checks, and
                            ' 20, 21 and 22 use the requests template. Any other value gets only
                            ' the address check.
                            Select Case ac.stare_tip
                                Case 0, 1, 2
                                    Dim flg As Boolean = False
                                    For Each msg In pr.mySet.htmsg
                                        If msg.Value.cat = "Email reamintiri" Then flg = True
                                    Next
                                    If Not flg Then t &= "- Nu este definit un model Email reamintiri în Setări > Mesaje" & Environment.NewLine
                                    ' A time_start in the future means the waiting period since
                                    ' the record was added has not yet passed.
                                    If ac.time_start > Date.Now Then
                                        t &= "- Nu au trecut suficiente zile de la adăugare" & Environment.NewLine
                                    End If
                                    If ac.data_init < Date.Now.AddDays(-30) Then
                                        t &= "- Nu este mai recentă de 30 zile" & Environment.NewLine
                                    End If
                                    ' For stare_tip 0 and 2 the address comes from ac.res instead
                                    ' of the company. An empty res is then reported even when the
                                    ' company has an email.
                                    If Not (ac.stare_tip = 1) Then
                                        email = ac.res
                                    End If
                                Case 20, 21, 22
                                    Dim flg As Boolean = False
                                    For Each msg In pr.mySet.htmsg
                                        If msg.Value.cat = "Email solicitări" Then flg = True
                                    Next
                                    If Not flg Then t &= "- Nu este definit un model Email solicitări în Setări > Mesaje" & Environment.NewLine
                                    ' data_final is age-checked only when it is later than the
                                    ' fixed cutoff date. An unset value, which defaults to the
                                    ' earliest DateTime, is therefore not reported as stale.
                                    If ac.data_final > #01/01/2011# Then
                                        If ac.data_final < Date.Now.AddDays(-30) Then
                                            t &= "- Nu este mai recentă de 30 zile" & Environment.NewLine
                                        End If
                                    End If
                            End Select
                            ' This check runs for every stare_tip whenever notif is True.
                            If email = "" Then
                                t &= "- Nu este definită o adresă de email" & Environment.NewLine
                            End If
                        Else
                            t &= "- Nu este necesară notificarea" & Environment.NewLine
                        End If
                        If t <> "" Then
                            t = "Nu a fost trimis prin email deoarece:" & Environment.NewLine & t
                        Else
                            t = "Ar trebui să fie trimis prin email în scurt timp." & Environment.NewLine
                            Dim up As oUp = pr.db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq("_id", "em")).FirstOrDefault
                            If Not IsNothing(up) Then
                                t &= "Ultima actualizare a fost la " & up.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                            End If
                        End If
                    End If

                ElseIf n = "deplati" Then
                    ' At this point t still holds the cell text. Empty means no payment
                    ' obligations, "ramburs" means a refund request, and any other text leads to a
                    ' lookup of how the payment document was delivered.
                    If t = "" Then
                        t = "Fără obligații de plată"
                    ElseIf t = "ramburs" Then
                        t = "Solicitat rambursarea soldului sumei negative de TVA"
                    Else
                        t = ""
                        ' A missing declaration exits early, leaving the previous tooltip and
                        ' lastcell as they were.
                        Dim de As oDe = pr.db.GetCollection(Of oDe)("de").Find(Builders(Of oDe).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                        If IsNothing(de) Then Exit Sub
                        Dim et As IMongoCollection(Of oEt) = pr.db.GetCollection(Of oEt)("et")
                        ' Email and SMS statuses go on one line, each followed by a space, and
                        ' either may be absent.
                        If de.email_pl_id <> pr.Object0 Then
                            Dim em As oEt = et.Find(Builders(Of oEt).Filter.Eq("_id", de.email_pl_id)).FirstOrDefault
                            If Not IsNothing(em) Then
                                t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss") & " "
                            End If
                        End If
                        If de.sms_pl_id <> pr.Object0 Then
                            Dim em As oEt = et.Find(Builders(Of oEt).Filter.Eq("_id", de.sms_pl_id)).FirstOrDefault
                            If Not IsNothing(em) Then
                                t &= "SMS " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss") & " "
                            End If
                        End If
                        ' The generation time is shown only when neither an email nor an SMS
                        ' status was found. The comparison with Nothing skips the default
                        ' DateTime.
                        If de.pl_data <> Nothing AndAlso t = "" Then
                            t &= "Generat la " & de.pl_data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                        End If
                        If t = "" Then
                            t = "Nu a fost generat document cu plăți"
                        End If
                    End If

                ElseIf n = "spplati" AndAlso t <> "" Then
                    ' Reached only when the spplati cell has text; an empty cell skips this branch
                    ' and passes t on empty. The rest mirrors the deplati lookup against the sp
                    ' record.
                    t = ""
                    Dim sp As oSp = pr.db.GetCollection(Of oSp)("sp").Find(Builders(Of oSp).Filter.Eq("_id", New ObjectId(sender.Rows(e.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                    ' A missing record exits early, leaving the previous tooltip and lastcell
                    ' unchanged.
                    If IsNothing(sp) Then Exit Sub
                    Dim et As IMongoCollection(Of oEt) = pr.db.GetCollection(Of oEt)("et")
                    If sp.email_pl_id <> pr.Object0 Then
                        Dim em As oEt = et.Find(Builders(Of oEt).Filter.Eq("_id", sp.email_pl_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "Email " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss") & " "
                        End If
                    End If
                    If sp.sms_pl_id <> pr.Object0 Then
                        Dim em As oEt = et.Find(Builders(Of oEt).Filter.Eq("_id", sp.sms_pl_id)).FirstOrDefault
                        If Not IsNothing(em) Then
                            t &= "SMS " & em.stare_text & " la " & em.data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss") & " "
                        End If
                    End If
                    If sp.pl_data <> Nothing AndAlso t = "" Then
                        t &= "Generat la " & sp.pl_data.ToLocalTime.ToString("dd.MM.yyyy HH:mm:ss")
                    End If
                    If t = "" Then
                        t = "Nu a fost generat document cu plăți"
                    End If

                End If
                ' Whatever text the branches produced goes through dgvtext, and an empty result
                ' clears the tooltip below.
                s = dgvtext(t)
            End If

            If s = "" Then
                ' RemoveAll clears every tooltip ToolTip1 holds, not only this grid's.
                ToolTip1.RemoveAll()
            Else
                ' 15000 milliseconds keeps a shown tooltip visible for 15 seconds.
                ToolTip1.AutoPopDelay = 15000
                ' The tooltip is attached to the whole grid, and its text is replaced on each cell
                ' change instead of being set per cell.
                ToolTip1.SetToolTip(sender, s)
            End If
            ' Recorded only here, after the tooltip is set, so the early exits above leave
            ' lastcell unchanged.
            lastcell = p
        End If

    End Sub

End Class
