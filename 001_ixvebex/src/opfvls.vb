' Turns a company's declared and notified payment obligations into treasury payment documents. add
' and addsp fold each source into the pls entries, then rebuild plati, the per-account lines that
' every output reads, and reload refreshes the converted total. genereaza must run after those
' calls: it picks by tipdoc the list writer (PDF, XLSX, CSV), the multi-payment form filler or the
' printed order drawer, then fills vars with months, the due date from scadenta, totals and an
' HTML summary. Each writer numbers documents from nrdoc and stores the next number in
' myCf.nropfv; setiban and calcul_iban supply payer and beneficiary accounts.
Imports Drawing = System.Drawing
Imports Xml = System.Xml
Imports ixvebex.proces
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports OfficeOpenXml
Imports MongoDB.Driver
Imports System.Xml

''' <summary>
''' Holds the payer identity, the accumulated payment lines and the output settings for one oCf
''' record, all in public fields so callers can read plati, vars, somatie and fls after genereaza;
''' reset clears only the per-run accumulators.
''' </summary>
Public Class opfvls
    Private Const beneficiar As String = "BUGETUL GENERAL CONSOLIDAT"    'denumire beneficiar standard
    ''' <summary>
    ''' Company record this instance works on; its vector, trez and iban list are read, and nropfv
    ''' and iban are written back by the generators and setiban.
    ''' </summary>
    Public myCf As oCf
    ''' <summary>
    ''' CIF printed as payer; it starts as myCf._id and New may switch it to another active record
    ''' of the same company.
    ''' </summary>
    Public maincui As Long = 0
    ''' <summary>
    ''' Paths of the files written by the last genereaza call; cleared at its start, and a path is
    ''' added only after its file was written without an exception.
    ''' </summary>
    Public fls As New List(Of String)
    ''' <summary>
    ''' Output kind read by genereaza: LS, PDF, XLSX, CSV, OPME, OP or FV; an empty value falls back
    ''' to LS.
    ''' </summary>
    Public tipdoc As String = "LS"
    Public firma As String = "" 'max 30 characters    
    Public adresa As String = ""    'max 66 carac
    ''' <summary>
    ''' When True, a key seen again in add pays the difference between the latest and the earliest
    ''' receipt amounts instead of the latest amount alone.
    ''' </summary>
    Public difri As Boolean = False
    ''' <summary>
    ''' Set by add when a pls key is met again with a receipt index outside the stored range.
    ''' </summary>
    Public hasrec As Boolean = False
    ''' <summary>
    ''' When True, lines with a zero amount (zero or negative in the CSV export) are kept out of
    ''' plati and of every output; False keeps them.
    ''' </summary>
    Public fnn As Boolean = True
    ''' <summary>
    ''' When True, lines sharing account and CIF merge into one; False appends the obligation code
    ''' to the plati key so each obligation stays on its own line.
    ''' </summary>
    Public fsu As Boolean = True
    ''' <summary>
    ''' Next document number; every emitted order, form row or CSV row consumes one, and the value
    ''' reached is stored in myCf.nropfv.
    ''' </summary>
    Public nrdoc As Integer = 1
    ''' <summary>
    ''' Number of copies of each order drawn on one page by genereaza_opfv, each shifted 430 points
    ''' down.
    ''' </summary>
    Public opfv2pp As Integer = 1
    ''' <summary>
    ''' True puts all orders in one PDF with one order per page; False writes a separate file per
    ''' order.
    ''' </summary>
    Public opfvtpd As Boolean = True
    ''' <summary>
    ''' One output line of plati: the summed amount, its currency, the months it covers and two
    ''' texts, obiect being the first text set for the key and xpl the one actually printed.
    ''' </summary>
    Public Class oPl
        Public val As Decimal = 0
        Public mon As String = "RON"
        ''' <summary>
        ''' Months kept unique and sorted; a line that covers exactly one month may get that month
        ''' appended to its text in add.
        ''' </summary>
        Public luna As New List(Of String)
        Public obiect As String = ""
        Public xpl As String = ""
    End Class
    ''' <summary>
    ''' One pls entry: the month or due date, the lowest and highest receipt index seen with their
    ''' amounts, and the oPlata whose val is what add and addsp copy into plati.
    ''' </summary>
    Public Class oDp
        ''' <summary>
        ''' A seven-character month from declarations or a ten-character yyyy-MM-dd due date from
        ''' addsp; scadenta tells them apart by length.
        ''' </summary>
        Public luna As String = ""
        Public recip_init As Long = 0
        Public recip_final As Long = 0
        Public val_init As Decimal = 0
        Public val_final As Decimal = 0
        Public pl As oPlata
    End Class
    ''' <summary>
    ''' Amounts taken from the TVA_NEG and TVA_RMB lines when mySet.lsngtva is on; they are only
    ''' reported in vars and the PDF list, never paid.
    ''' </summary>
    Public TVA_NEG As Long = 0
    Public TVA_RMB As Long = 0
    ''' <summary>
    ''' Sum of plati converted with prc.cursvalutar, rebuilt by reload after every add and addsp.
    ''' </summary>
    Public total As Decimal = 0
    ''' <summary>
    ''' Issue date used on forms, barcodes and CSV rows; it defaults to the day the instance is
    ''' created.
    ''' </summary>
    Public dataazi As Date = Date.Today
    ''' <summary>
    ''' Keyed "account:cui", or "account:cui:obligation" when fsu is False; being a
    ''' SortedDictionary, its key order is the row order of every output.
    ''' </summary>
    Public plati As New SortedDictionary(Of String, oPl)
    ''' <summary>
    ''' Raw entries from both sources: add keys them "cui_month_obligation", addsp
    ''' "cui_account_obligation", so the two never share an entry.
    ''' </summary>
    Public pls As New SortedDictionary(Of String, oDp)
    ''' <summary>
    ''' Named values filled at the end of genereaza: LUNA, SCADENTA, SUM, DESTXT, DESCRIERE and TVA.
    ''' </summary>
    Public vars As New Dictionary(Of String, String)
    ''' <summary>
    ''' Declarations passed to add, kept for the declaration tables of the PDF and XLSX lists.
    ''' </summary>
    Public decl As New List(Of oDe)
    ''' <summary>
    ''' Documents passed to addsp, kept for the document tables; a non-empty list also changes the
    ''' December rule in scadenta.
    ''' </summary>
    Public spvl As New List(Of oSp)
    ''' <summary>
    ''' Document numbers of the addsp sources, one per line.
    ''' </summary>
    Public somatie As String = ""
    ''' <summary>
    ''' Payer bank details, filled by setiban from a 24-character IBAN.
    ''' </summary>
    Public Class oBa
        Public banca As String = ""
        Public iban As String = ""
        Public swift As String = ""
        Public bic As String = ""
    End Class
    Public ba As New oBa
    ''' <summary>
    ''' Matches every character other than word characters, hyphen, parentheses, dot, slash and
    ''' space; New replaces those in the address with spaces.
    ''' </summary>
    Private rgx As New Text.RegularExpressions.Regex("[^\w\-\(\)\.\/ ]")
    Private prc As ixvebex.proces
    ''' <summary>
    ''' en-US number format, so amounts written with it into the form XML and CSV use a dot decimal
    ''' separator whatever the machine culture.
    ''' </summary>
    Private nfi As Globalization.NumberFormatInfo = New Globalization.CultureInfo("en-US").NumberFormat
    ''' <summary>
    ''' Copies the output settings from cf, then derives payer CIF, name and address; name and
    ''' address are cut to 30 and 66 characters for the form fields.
    ''' </summary>
    Public Sub New(pr As proces, cf As proces.oCf)
        prc = pr
        myCf = cf
        tipdoc = cf.tipopfv
        nrdoc = cf.nropfv
        fsu = myCf.suopfv
        opfvtpd = myCf.tpdopfv
        'determinam maincui
        maincui = myCf._id
        firma = prc.str_firma(myCf.firma)
        If firma.Length > 30 Then firma = firma.Substring(0, 30)
        ' Double spaces left by the replacement are collapsed in one pass and " - " is tightened
        ' to "-" before the length cut.
        adresa = rgx.Replace(prc.str_dia(myCf.adresa), " ").Replace("  ", " ").Replace(" - ", "-")
        If adresa.Length > 66 Then adresa = adresa.Substring(0, 66)
        ' Only for tiptva 2 can another active record of the same firma take over as payer CIF.
        If cf.tiptva = 2 Then
            ' Months compare as strings; with the fixed yyyy.MM width, string order matches
            ' calendar order.
            Dim luna_curenta As String = Date.Today.ToString("yyyy.MM")
            Dim qf = Builders(Of proces.oCf).Filter
            ' Reads every active record with the same firma from the "cf" collection of prc.db;
            ' the check below runs only when there are at least two.
            Dim vlcs = prc.db.GetCollection(Of proces.oCf)("cf").Find(qf.And(qf.Eq("firma", cf.firma), qf.Eq("activa", True))).ToList
            If vlcs.Count > 1 Then  'daca sunt 2 asociati, verificam daca cel curent este unul micro
                For Each vlc In vlcs
                    Dim micro As Boolean = False
                    For Each itm In vlc.vector
                        ' A record counts as qualifying when a vector item has category 2, a month
                        ' range covering the current month (empty luna_stop means open-ended) and
                        ' an obe other than 300.
                        If itm.cat = 2 AndAlso itm.luna_start <= luna_curenta AndAlso (itm.luna_stop >= luna_curenta Or itm.luna_stop = "") AndAlso itm.obe <> "300" Then micro = True
                    Next
                    ' Only a record other than cf itself can take over; if several qualify, the
                    ' last one in the query result wins.
                    If micro AndAlso vlc._id <> cf._id Then maincui = vlc._id
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Any string that is not exactly 24 characters is ignored; otherwise ba is refilled and the
    ''' IBAN is remembered in myCf.iban.
    ''' </summary>
    Public Sub setiban(ib As String)
        If ib.Length = 24 Then
            ba.iban = ib
            ' Characters 5 to 8 of the IBAN are the bank code, compared below with the first four
            ' characters of each SWIFT key.
            ba.bic = ib.Substring(4, 4)
            ba.banca = ""
            If ba.bic = "TREZ" Then
                ba.swift = "TREZROBU"
                ' For treasury accounts the next three characters select the office in
                ' prc.trez_id; an unknown office leaves banca empty, so the SWIFT scan below still
                ' runs.
                Dim jud As String = ib.Substring(8, 3)
                If prc.trez_id.ContainsKey(jud) Then ba.banca = "Trezorerie operativa " & prc.trez_id(jud).nume
            End If
            If ba.banca = "" Then
                ' Every matching key overwrites swift and banca, so the last match in prc.swift_id
                ' wins; no match leaves banca empty.
                For Each kvp In prc.swift_id
                    If ba.bic = kvp.Key.Substring(0, 4) Then
                        ba.swift = kvp.Key
                        ba.banca = kvp.Value
                    End If
                Next
            End If
            ' The IBAN is added once; repeated calls with the same value leave the list unchanged.
            If Not myCf.iban.Contains(ib) Then myCf.iban.Add(ib)
        End If
    End Sub
    ''' <summary>
    ''' Draws a w by h box at x,y and writes s centered inside it in Times at the given size; the
    ''' filled fields of the order form are drawn with it.
    ''' </summary>
    Private Sub op_addval(ByRef cb As PdfContentByte, x As Integer, y As Integer, w As Integer, h As Integer, s As String, Optional size As Integer = 8)
        Dim ft As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Times", CSng(size))
        cb.Rectangle(x, y, w, h)
        cb.Stroke()
        Dim frm As New ColumnText(cb)
        frm.SetSimpleColumn(x, y, CInt(x + w), CInt(y + h))
        Dim pr As New iTextSharp.text.Paragraph(CSng(size), s, ft)
        pr.Alignment = Element.ALIGN_CENTER
        frm.AddElement(pr)
        frm.Go()
    End Sub
    ''' <summary>
    ''' Writes a label in Times or Times-Bold in a fixed 200 by 15 point column starting at x,y,
    ''' with 10-point leading whatever the font size.
    ''' </summary>
    Private Sub op_addlabel(ByRef cb As PdfContentByte, bold As Boolean, x As Integer, y As Integer, s As String, Optional size As Integer = 8)
        Dim ft As iTextSharp.text.Font
        If bold Then
            ft = iTextSharp.text.FontFactory.GetFont("Times-Bold", CSng(size))
        Else
            ft = iTextSharp.text.FontFactory.GetFont("Times", CSng(size))
        End If
        Dim frm As New ColumnText(cb)
        frm.SetSimpleColumn(x, y, CInt(x + 200), CInt(y + 15))
        Dim pr As New iTextSharp.text.Paragraph(10, s, ft)
        frm.AddElement(pr)
        frm.Go()
    End Sub
    ''' <summary>
    ''' Clears the accumulators filled by add and addsp and the TVA amounts; settings, nrdoc, ba and
    ''' fls are left as they are.
    ''' </summary>
    Public Sub reset()
        hasrec = False
        somatie = ""
        pls.Clear()
        plati.Clear()
        decl.Clear()
        spvl.Clear()
        TVA_NEG = 0
        TVA_RMB = 0
        total = 0
    End Sub
    ''' <summary>
    ''' Folds one declaration into pls, rebuilds plati from all pls entries, recomputes total and
    ''' keeps the declaration for the list tables.
    ''' </summary>
    Public Sub add(de As oDe)
        For Each pl In de.plati
            Dim id As String = pl.buget
            ' TVA_RMB and TVA_NEG lines are only remembered, and only when mySet.lsngtva is on; in
            ' both cases they skip the rest of the loop and never become payments.
            Select Case id
                Case "TVA_RMB"
                    If prc.mySet.lsngtva Then TVA_RMB = pl.val
                    Continue For
                Case "TVA_NEG"
                    If prc.mySet.lsngtva Then TVA_NEG = pl.val
                    Continue For
            End Select
            ' Obligation codes ending in "e" are taken only when myCf.estopfv is set; all others
            ' are always taken.
            If Not pl.oblig.EndsWith("e") Or (pl.oblig.EndsWith("e") AndAlso myCf.estopfv) Then
                ' One key per CIF, month and obligation, so the same obligation for the same month
                ' from several receipts collapses into one entry.
                Dim pls_key As String = pl.cui.ToString & "_" & de.luna & "_" & pl.oblig
                If Not pls.ContainsKey(pls_key) Then
                    pls.Add(pls_key, New oDp With {.luna = de.luna, .recip_init = de.recip_id, .recip_final = de.recip_id, .val_init = pl.val, .val_final = pl.val, .pl = New oPlata With {.buget = pl.buget, .cui = pl.cui, .oblig = pl.oblig, .val = pl.val}})
                Else
                    Dim itm As oDp = pls(pls_key)
                    ' Receipt indices widen the stored range: a lower index replaces the initial
                    ' amount, a higher one the final amount, and one in between changes nothing.
                    ' Receipts 10 then 12 give init 10 and final 12.
                    If de.recip_id < itm.recip_init Then
                        itm.recip_init = de.recip_id
                        itm.val_init = pl.val
                        hasrec = True
                    ElseIf de.recip_id > itm.recip_final Then
                        itm.recip_final = de.recip_id
                        itm.val_final = pl.val
                        hasrec = True
                    End If
                    ' With difri the payable is final minus initial, so 500 declared then 700
                    ' gives 200; without it the latest amount, 700, is paid.
                    If difri Then
                        itm.pl.val = itm.val_final - itm.val_init
                    Else
                        itm.pl.val = itm.val_final
                    End If
                    itm = Nothing
                End If
            End If
        Next
        ' plati is rebuilt from scratch so that entries left by earlier add or addsp calls are
        ' regrouped under the current rules.
        plati.Clear()
        For Each kvp In pls
            Dim pl = kvp.Value.pl
            ' Default text marks an unknown obligation; texts ending in "!" are neither cut to 70
            ' characters nor given a month suffix later.
            Dim plati_obs As String = "Obligatia " & pl.oblig & " este necunoscuta!"
            Dim plati_key As String = ""
            ' Obligation 398 gets a fixed account, a fixed CIF in the key and a structured
            ' reference instead of a description, and its line is marked EUR further down.
            If pl.oblig = "398" Then
                pl.buget = "RO30RNCB0090000695510027"
                plati_key = pl.buget & ":4193117"
                plati_obs = "RO/"
                Dim tcl As String = pl.cui.ToString
                Dim tat As String = "RO"
                ' The reference type comes from the CIF text: starting with 642 and nine
                ' characters long gives EU, starting with 642 with another length gives IM,
                ' anything else RO.
                If tcl.StartsWith("642") Then
                    If tcl.Length = 9 Then
                        tat = "EU"
                    Else
                        tat = "IM"
                    End If

                End If
                plati_obs &= tat & tcl & "/"
                Select Case tat
                    Case "RO", "EU"
                        ' RO and EU references carry a quarter, the month number divided by three
                        ' and rounded, so month 6 gives Q2 and month 12 gives Q4; IM references
                        ' carry the month itself.
                        plati_obs &= "Q" & Math.Round(Integer.Parse(kvp.Value.luna.Substring(5, 2)) / 3) & "." & kvp.Value.luna.Substring(0, 4)
                    Case "IM"
                        plati_obs &= "M" & kvp.Value.luna.Substring(5, 2) & "." & kvp.Value.luna.Substring(0, 4)
                End Select

            ElseIf prc.trez_obl.ContainsKey(pl.oblig) Then
                ' Known obligations take the account from prc.trez_obl, except when buget is
                ' already 5504XXXXXX, which is kept as it is.
                If pl.buget = "5504XXXXXX" Then
                Else
                    pl.buget = prc.trez_obl(pl.oblig).iban
                End If
                plati_key = pl.buget & ":" & pl.cui
                ' With fsu the text names the budget account from prc.trez_cdb, since lines are
                ' merged by account; otherwise it names the obligation code and its description.
                If fsu Then
                    If prc.trez_cdb.ContainsKey(pl.buget) Then
                        plati_obs = prc.trez_cdb(pl.buget)
                    Else
                        plati_obs = "Contul bugetar " & pl.buget & " este necunoscut!"
                    End If
                Else
                    plati_obs = pl.oblig & " " & prc.trez_obl(pl.oblig).des
                End If
            Else
                ' Obligations missing from prc.trez_obl stay keyed by their own code and carry the
                ' unknown-code text.
                plati_key = pl.oblig & ":" & pl.cui
                plati_obs = "Codul obligaţiei " & pl.oblig & " este necunoscut!"
            End If
            ' Without fsu the obligation is added to the key, so two obligations paid into the
            ' same account stay on separate lines.
            If Not fsu Then plati_key &= ":" & pl.oblig
            ' Known texts are cut to 70 characters; texts flagged with "!" keep their full length.
            If Not plati_obs.EndsWith("!") AndAlso plati_obs.Length > 70 Then
                plati_obs = plati_obs.Substring(0, 70)
            End If
            ' Lines whose account is XXXXXXXXXX are dropped, and zero amounts are dropped while
            ' fnn is set.
            If pl.buget <> "XXXXXXXXXX" AndAlso (pl.val <> 0 Or Not fnn) Then
                If Not plati.ContainsKey(plati_key) Then
                    ' The first entry for a key fixes obiect; later entries with the same key only
                    ' add months and amounts.
                    plati.Add(plati_key, New oPl With {.obiect = plati_obs, .xpl = plati_obs})
                End If
                Dim itm As oPl = plati(plati_key)
                If Not itm.luna.Contains(kvp.Value.luna) Then
                    itm.luna.Add(kvp.Value.luna)
                    itm.luna.Sort()
                End If
                plati_obs = itm.obiect
                ' A month suffix is added only for a known text on a non-398 line covering exactly
                ' one month while mySet.plluna is on; the base is cut to 62 characters so 62 plus
                ' a space plus a seven-character month stays within 70.
                If Not itm.obiect.EndsWith("!") AndAlso pl.oblig <> "398" AndAlso itm.luna.Count = 1 Then
                    If prc.mySet.plluna Then
                        If plati_obs.Length > 62 Then plati_obs = plati_obs.Substring(0, 62)
                        plati_obs &= " " & itm.luna(0)
                    End If
                End If
                ' xpl is recomputed from obiect on every pass, so when a second month joins the
                ' line its suffix disappears again.
                itm.xpl = plati_obs
                itm.val += pl.val
                ' Only the 398 line is marked EUR; reload converts it through prc.cursvalutar.
                If pl.oblig = "398" Then itm.mon = "EUR"
                itm = Nothing
            End If
        Next
        ' The total is refreshed before the declaration is stored in decl.
        reload()
        decl.Add(de)
    End Sub
    ''' <summary>
    ''' Folds the payments of one document into pls keyed by CIF, account and obligation, derives a
    ''' due date from the document kind, then rebuilds plati as add does, but using the obligation
    ''' code, or the document number when fsu is on, as text.
    ''' </summary>
    Public Sub addsp(Sp As oSp)
        For Each pl In Sp.plati
            Dim key As String = pl.cui.ToString & "_" & pl.buget & "_" & pl.oblig
            Dim ob As New oDp
            With ob
                ' Documents whose details mention "Somatii si Titluri executorii" fall due 15 days
                ' after their date, taken through toRomanianTime and stored as yyyy-MM-dd.
                If Sp.detalii.Contains("Somatii si Titluri executorii") Then
                    .luna = Sp.data.toRomanianTime.AddDays(15).ToString("yyyy-MM-dd")
                End If
                ' For "Decizii de calcul accesorii" the due date is the 5th of the next month when
                ' the document is dated on or before the 15th, otherwise the 20th of the next
                ' month; a document dated the 16th gives the 20th of the following month.
                If Sp.detalii.Contains("Decizii de calcul accesorii") Then
                    If Sp.data.toRomanianTime.Day <= 15 Then
                        .luna = New Date(Sp.data.toRomanianTime.Year, Sp.data.toRomanianTime.Month, 5).AddMonths(1).ToString("yyyy-MM-dd")
                    Else
                        .luna = New Date(Sp.data.toRomanianTime.Year, Sp.data.toRomanianTime.Month, 20).AddMonths(1).ToString("yyyy-MM-dd")
                    End If
                End If
                ' Only recip_final is set; when neither phrase matches, luna stays empty and
                ' scadenta skips the entry, since it is neither 7 nor 10 characters long.
                .recip_final = Sp.anafID
                .pl = New oPlata With {.buget = pl.buget, .cui = pl.cui, .oblig = pl.oblig}
            End With
            ' A document with a higher index replaces the stored entry, so its amount restarts
            ' from this document's value; an equal or lower index adds its amount to the stored
            ' entry.
            If pls.ContainsKey(key) Then
                If pls(key).recip_final < Sp.anafID Then pls(key) = ob
            Else
                pls.Add(key, ob)
            End If
            ' The amount is added to whichever entry the key now points to, the fresh one or the
            ' kept one.
            pls(key).pl.val += pl.val
        Next
        ' Document numbers are collected one per line.
        If somatie <> "" Then somatie &= Environment.NewLine
        somatie &= Sp.docnr
        plati.Clear()
        For Each kvp In pls
            Dim pl = kvp.Value.pl
            ' Entries that came from add already carry the account set there, so a single
            ' "account:cui" key serves both sources; obligation 398 keeps its fixed CIF.
            Dim plati_key As String = pl.buget & ":" & pl.cui
            If pl.oblig = "398" Then plati_key = pl.buget & ":4193117"
            ' The text is the obligation code, or the document number when fsu merges lines by
            ' account; with fsu this applies to the entries that came from add as well.
            Dim xplat As String = pl.oblig
            If Not fsu Then
                plati_key &= ":" & pl.oblig
            Else
                xplat = Sp.docnr
            End If
            ' Same filter as in add: the XXXXXXXXXX account is dropped, and zero amounts are
            ' dropped while fnn is set.
            If pl.buget <> "XXXXXXXXXX" AndAlso (pl.val <> 0 Or Not fnn) Then
                If Not plati.ContainsKey(plati_key) Then
                    plati.Add(plati_key, New oPl With {.obiect = xplat, .xpl = xplat})
                End If
                Dim itm As oPl = plati(plati_key)
                ' The cut to 70 characters happens after obiect was set for a new key, so obiect
                ' may keep the longer text while xpl stays bounded.
                If xplat.Length > 70 Then
                    xplat = xplat.Substring(0, 70)
                End If
                ' The last entry processed for a key decides its printed text.
                itm.xpl = xplat
                itm.val += pl.val
                If pl.oblig = "398" Then itm.mon = "EUR"
            End If
        Next
        reload()
        spvl.Add(Sp)
    End Sub
    ''' <summary>
    ''' Converts each plati amount with its rate from prc.cursvalutar and rounds each line to two
    ''' decimals before adding it; a currency with no rate adds nothing to the total.
    ''' </summary>
    Private Sub reload()
        total = 0
        For Each kvp In plati
            If prc.cursvalutar.ContainsKey(kvp.Value.mon) Then total += Math.Round(kvp.Value.val * prc.cursvalutar(kvp.Value.mon), 2)
        Next
    End Sub
    ''' <summary>
    ''' Runs the writer for tipdoc, which fills fls and advances nrdoc, then builds the vars values
    ''' from plati, pls and the TVA fields; an unrecognised tipdoc writes no file but vars are still
    ''' filled.
    ''' </summary>
    Public Sub genereaza()
        fls.Clear()
        ' LS reaches genereaza_ls, whose Select has no LS branch, so for LS no file is written and
        ' only vars and myCf.nropfv are produced.
        If tipdoc = "" Then tipdoc = "LS"

        Select Case tipdoc
            Case "LS", "PDF", "XLSX", "CSV"

                genereaza_ls()
            Case "OPME"
                genereaza_om()
            Case "OP", "FV"
                genereaza_opfv()
        End Select
        Dim hdr As New List(Of String)
        Dim tva As String = ""
        ' Shared header of the HTML tables; a RON table and an EUR table are each started only
        ' when a line in that currency appears.
        Dim cols As String = "<table style=""border-collapse:collapse;width:96%;font-size:1em;"" cellpadding=""5""><thead style=""text-align:left;background:#EEE;border-bottom:1px solid black;""><tr><th>#</th><th>CIF beneficiar</th><th>Reprezentând</th><th>Cod IBAN beneficiar</th><th>Suma</th><th>M</th></tr></thead><tbody>"
        Dim descr = "Trezorerie operativa " & prc.trez_id(myCf.trez).nume
        Dim c As Integer = 0
        Dim html_rons As String = ""
        Dim html_euro As String = ""
        Dim txt_des As String = ""
        Dim tot_rons As Decimal = 0
        Dim tot_euro As Decimal = 0
        ' TVA amounts are shown as absolute values.
        If TVA_NEG <> 0 Then
            tva &= " TVA negativa=" & Math.Abs(TVA_NEG)
        End If
        If TVA_RMB <> 0 Then
            tva &= " TVA rambursata=" & Math.Abs(TVA_RMB)
        End If
        For Each kvp In plati
            ' Months of every plati line are collected for LUNA before the zero-amount filter, so
            ' filtered lines still contribute their months.
            For Each dt In kvp.Value.luna
                If Not hdr.Contains(dt) Then hdr.Add(dt)
            Next
            If kvp.Value.val <> 0 Or Not fnn Then
                Select Case kvp.Value.mon
                    Case "RON"
                        If html_rons = "" Then html_rons = cols
                        Dim ps = kvp.Key.Split(":"c)
                        ' The first key part is an account code or a 24-character IBAN;
                        ' calcul_iban expands codes with the company's treasury id.
                        Dim iban = calcul_iban(myCf.trez, ps(0))
                        Dim cif = ps(1)
                        Dim val As Decimal = kvp.Value.val
                        tot_rons += val
                        ' Negative RON lines show a recovery note in place of an account.
                        If val < 0 Then iban = "(Sumă de recuperat)"
                        ' RON amounts are shown without decimals and EUR amounts with two, in both
                        ' the table and the text list.
                        Dim spl As String = val.ToString("N0")
                        Dim xpl As String = kvp.Value.xpl
                        c += 1
                        html_rons &= "<tr style=""border-bottom:1px solid lightgray;""><td>" & c & "</td><td>" & cif & "</td><td>" & xpl & "</td><td>" & iban & "</td><td>" & spl & "</td><td>" & kvp.Value.mon & "</td></tr>"
                        txt_des &= Environment.NewLine & "- " & xpl & ", în contul " & iban & ", suma " & spl & " " & kvp.Value.mon
                    Case "EUR"
                        If html_euro = "" Then html_euro = cols
                        Dim ps = kvp.Key.Split(":"c)
                        ' EUR keys already hold the full account set in add, so no expansion is
                        ' done.
                        Dim iban = ps(0)
                        Dim cif = ps(1)
                        Dim val As Decimal = kvp.Value.val
                        tot_euro += val
                        Dim spl As String = val.ToString("N2")
                        Dim xpl As String = kvp.Value.xpl
                        c += 1
                        html_euro &= "<tr style=""border-bottom:1px solid lightgray;""><td>" & c & "</td><td>" & cif & "</td><td>" & xpl & "</td><td>" & iban & "</td><td>" & spl & "</td><td>" & kvp.Value.mon & "</td></tr>"
                        txt_des &= Environment.NewLine & "- " & xpl & ", în contul " & iban & ", suma " & spl & " " & kvp.Value.mon
                End Select
            End If
        Next
        If html_rons <> "" Then
            html_rons &= "<tr><td colspan=4>Total de plată la BUGETUL GENERAL CONSOLIDAT - " & descr & "</td><td><b>" & tot_rons.ToString("N0") & "</b></td><td>RON</td></tr></tbody></table>"
        End If
        If html_euro <> "" Then
            html_euro &= "<tr><td colspan=4>Total de plată la DGRFP BUCURESTI</td><td><b>" & tot_euro.ToString("N2") & "</b></td><td>EUR</td></tr></tbody></table>"
        End If
        ' Months sort as text, which for fixed-width strings is chronological order.
        hdr.Sort()
        vars.Clear()
        vars.Add("LUNA", String.Join(",", hdr.ToArray))
        ' SCADENTA comes from scadenta over the current pls entries.
        vars.Add("SCADENTA", scadenta)
        ' SUM is the converted total from reload, EUR lines included, without decimals.
        vars.Add("SUM", total.ToString("N0"))
        vars.Add("DESTXT", txt_des)
        vars.Add("DESCRIERE", html_rons & html_euro)
        vars.Add("TVA", tva)
    End Sub
    ''' <summary>
    ''' Fills the multi-payment XFA form at prc.formular_opem with one row per payment; when that
    ''' path is empty no file is written but myCf.nropfv is still updated.
    ''' </summary>
    Private Sub genereaza_om()
        Dim xfa As String = ""
        Dim cale_om As String = prc.formular_opem
        If cale_om <> "" Then
            ' The payer account must be a treasury one: if ba.iban lacks "TREZ", the first such
            ' IBAN in myCf.iban is applied, and if there is none ba stays as it is.
            If Not ba.iban.Contains("TREZ") Then
                For Each ib In myCf.iban
                    If ib.Contains("TREZ") Then
                        setiban(ib)
                        Exit For
                    End If
                Next
            End If

            ' The blank template is opened here only to read its XFA code, which is rebuilt as
            ' "F1129_A" followed by prc.valueintre's result for that marker and "<"; without an
            ' XFA document the code stays empty.
            Dim pdfRd As New iTextSharp.text.pdf.PdfReader(cale_om)
            Dim xfaDocument = pdfRd.AcroFields.Xfa.DomDocument
            If Not IsNothing(xfaDocument) Then
                Dim xfaCont As String = xfaDocument.InnerXml
                xfa = "F1129_A" & prc.valueintre(xfaCont, "F1129_A", "<")

            End If
            pdfRd.Close()

            ' This local total hides the field: it is the plain sum of all plati amounts with no
            ' currency conversion, while c counts only the rows that will be written.
            Dim total As Decimal = 0
            Dim c As Integer = 0
            For Each kvp In plati
                Dim suma As Decimal = kvp.Value.val
                total += kvp.Value.val
                If kvp.Value.val <> 0 Or Not fnn Then c += 1
            Next
            Dim an As String = dataazi.ToString("yyyy")
            Dim luna As String = dataazi.ToString("MM")
            Dim zua As String = dataazi.ToString("dd")
            Dim DenTrez As String = "Trezorerie " & prc.trez_id(myCf.trez).nume.Replace("-", " ")
            Dim oStringWriter As New System.IO.MemoryStream
            Dim oXmlWriter As New Xml.XmlTextWriter(oStringWriter, System.Text.Encoding.UTF8)
            oXmlWriter.Formatting = Xml.Formatting.Indented
            oXmlWriter.WriteStartDocument()
            oXmlWriter.WriteStartElement("form1", "")
            oXmlWriter.WriteStartElement("MainForm", "")
            oXmlWriter.WriteStartElement("SubformAntetOP", "")
            oXmlWriter.WriteElementString("Suma_opm", total.ToString("F2", nfi))
            oXmlWriter.WriteElementString("DataOP", an & "-" & luna & "-" & zua)
            oXmlWriter.WriteElementString("AdresaPl", adresa.Replace(".", " ").Replace("-", " "))
            oXmlWriter.WriteElementString("cif", maincui.ToString)
            oXmlWriter.WriteElementString("DenPlatitor", firma)
            oXmlWriter.WriteElementString("NrInregistrari", c)
            oXmlWriter.WriteElementString("universalCode", xfa)
            ' totalPlata_A is the numeric CIF of myCf plus the total, formatted with nfi.
            oXmlWriter.WriteElementString("totalPlata_A", (Long.Parse(myCf._id) + total).ToString(nfi))
            oXmlWriter.WriteElementString("d_rec", 0)
            oXmlWriter.WriteElementString("an_r", an)
            oXmlWriter.WriteElementString("luna_r", luna)
            ' The document number is zero-padded to ten digits.
            oXmlWriter.WriteElementString("NrDocument", nrdoc.ToString("0000000000"))
            oXmlWriter.WriteElementString("RadioButtonTipEnt", 2)
            oXmlWriter.WriteEndElement()
            'new linie omiete
            oXmlWriter.WriteStartElement("TableOP", "")
            oXmlWriter.WriteStartElement("Row1", "")
            oXmlWriter.WriteElementString("NrOp", "")
            oXmlWriter.WriteElementString("IbanPlatitor", "")
            oXmlWriter.WriteElementString("DenTrezorerie", "")
            oXmlWriter.WriteElementString("CodProgram", "")
            oXmlWriter.WriteElementString("CodAngajament", "")
            oXmlWriter.WriteElementString("IndAngajament", "")
            oXmlWriter.WriteElementString("DenBeneficiar", "")
            oXmlWriter.WriteElementString("CifBeneficiar", "")
            oXmlWriter.WriteElementString("IbanBeneficiar", "")
            oXmlWriter.WriteElementString("DenBancaTrez", "")
            oXmlWriter.WriteElementString("SumaOp", "")
            oXmlWriter.WriteElementString("NrEvidPlatii", "")
            oXmlWriter.WriteElementString("Explicatii", "")
            oXmlWriter.WriteEndElement()
            ' Each written row takes its own document number; nrdoc advances after every row, so
            ' the file name below carries the number after the last row.
            For Each kvp In plati
                If kvp.Value.val <> 0 Or Not fnn Then
                    Dim ps = kvp.Key.Split(":"c)
                    Dim cdb = ps(0)
                    Dim cif = ps(1)
                    Dim iban = calcul_iban(myCf.trez, cdb)
                    oXmlWriter.WriteStartElement("Row1", "")
                    oXmlWriter.WriteElementString("NrOp", nrdoc)
                    oXmlWriter.WriteElementString("IbanPlatitor", ba.iban)
                    oXmlWriter.WriteElementString("DenTrezorerie", ba.banca.Replace("-", " "))
                    oXmlWriter.WriteElementString("CodProgram", "")
                    oXmlWriter.WriteElementString("CodAngajament", "")
                    oXmlWriter.WriteElementString("IndAngajament", "")
                    oXmlWriter.WriteElementString("DenBeneficiar", beneficiar)
                    oXmlWriter.WriteElementString("CifBeneficiar", cif)
                    oXmlWriter.WriteElementString("IbanBeneficiar", iban)
                    oXmlWriter.WriteElementString("DenBancaTrez", DenTrez)
                    oXmlWriter.WriteElementString("SumaOp", kvp.Value.val.ToString("F2", nfi))
                    oXmlWriter.WriteElementString("NrEvidPlatii", "")
                    ' The explanation keeps only ASCII letters, digits and spaces; double spaces
                    ' from the replacement are collapsed in one pass.
                    oXmlWriter.WriteElementString("Explicatii", Text.RegularExpressions.Regex.Replace(kvp.Value.xpl, "[^a-zA-Z0-9 ]", " ").Replace("  ", " "))
                    oXmlWriter.WriteEndElement()
                    nrdoc += 1
                End If
            Next
            ' Closes TableOP, MainForm and form1 in that order.
            oXmlWriter.WriteEndElement()
            oXmlWriter.WriteEndElement()
            oXmlWriter.WriteEndElement()
            oXmlWriter.WriteEndDocument()
            oXmlWriter.Close()
            Dim Fn As String = prc.outfolder(False) & "Plati " & firma & " " & nrdoc & ".pdf"
            Dim cnxml As New XmlDocument
            ' Substring(1) drops the byte-order mark that the UTF-8 writer emits first, so LoadXml
            ' starts at the XML declaration.
            cnxml.LoadXml(System.Text.Encoding.UTF8.GetString(oStringWriter.ToArray).Substring(1))
            Dim ch As XmlNode = cnxml.SelectSingleNode("/form1")


            Dim fJson As PdfReader = Nothing
            Dim fsOut As IO.FileStream = Nothing
            Try
                ' The template is opened again and stamped in append mode with its PDF version
                ' kept, and its XFA data is replaced by the /form1 node built above.
                fJson = New PdfReader(cale_om)
                fsOut = New IO.FileStream(Fn, IO.FileMode.Create)
                Dim stamper As New PdfStamper(fJson, fsOut, ChrW(0), True)


                stamper.AcroFields.Xfa.FillXfaForm(ch)
                stamper.Close()
                fJson.Close()
            Catch ex As Exception
                ' On any failure the streams are released and the method returns without listing
                ' the file or storing nrdoc in myCf.nropfv.
                If fsOut IsNot Nothing Then fsOut.Dispose()
                If fJson IsNot Nothing Then fJson.Close()
                Exit Sub
            End Try
            fls.Add(Fn)
        End If
        ' Reached only after a successful write or when no template path is set.
        myCf.nropfv = nrdoc
    End Sub
    ''' <summary>
    ''' Draws OP or FV forms with iTextSharp, one per plati line that passes the zero filter, each
    ''' with a PDF417 code of its fields; when no line passes, it writes a single page saying there
    ''' are no payments.
    ''' </summary>
    Private Sub genereaza_opfv()
        Dim tit = If(tipdoc = "OP", "ORDIN DE PLATA", "Foaie de varsamânt")
        Dim descr = "Trezorerie operativa " & prc.trez_id(myCf.trez).nume
        Dim c As Integer = 0
        Dim fName As String = ""

        Dim pdfWr As PdfWriter = Nothing
        Dim doc As Document = Nothing
        Dim cb As PdfContentByte = Nothing

        For Each kvp In plati
            If kvp.Value.val <> 0 Or Not fnn Then
                c += 1
                ' The payer bank is taken from the first stored IBAN only when none is set yet.
                If ba.iban = "" AndAlso myCf.iban.Count > 0 Then
                    setiban(myCf.iban(0))

                End If
                ' A new file starts for every order when opfvtpd is off, or only for the first
                ' order when it is on; later orders then get a new page in the same document.
                If Not opfvtpd Or c = 1 Then
                    fName = prc.outfolder(False) & "Plati " & firma & " " & nrdoc & ".pdf"
                    doc = New Document(PageSize.A4, 0, 0, 0, 0)
                    Try
                        pdfWr = PdfWriter.GetInstance(doc, New System.IO.FileStream(fName, System.IO.FileMode.Create))
                    Catch ex As Exception
                        ' If the file cannot be created the method returns at once, leaving
                        ' myCf.nropfv unchanged.
                        Exit Sub
                    End Try
                    doc.Open()
                    doc.AddTitle(tipdoc)
                    doc.AddAuthor("IxveBex")
                    cb = pdfWr.DirectContent
                Else
                    doc.NewPage()
                End If
                cb.SetLineWidth(0.5)
                Dim ps = kvp.Key.Split(":"c)
                Dim cdp = ps(0)
                Dim cif = ps(1)
                Dim val As Decimal = kvp.Value.val
                Dim iban = calcul_iban(myCf.trez, cdp)
                Dim nr As String = nrdoc.ToString
                ' The amount text uses a comma decimal and drops ",00": 1500.50 gives "1500,50"
                ' and 1500 gives "1500".
                Dim sum As String = val.ToString("F2").Replace(".", ",").Replace(",00", "")
                Dim pfi As String = firma
                Dim pcc As String = maincui.ToString
                Dim padr As String = adresa
                Dim pcb As String = ""
                Dim pbn As String = ""
                ' Payer IBAN and BIC appear only on OP; for FV they stay empty in both the form
                ' and the barcode.
                If tipdoc = "OP" Then
                    pcb = ba.iban
                    pbn = ba.swift
                End If
                Dim bfi As String = beneficiar
                Dim bcc As String = cif
                Dim bcb As Object = iban
                Dim bbn As String = "TREZROBU"
                Dim bdn As String = descr
                Dim mon As String = "LEI"
                ' EUR lines switch the beneficiary name, BIC, bank name and currency word.
                If kvp.Value.mon = "EUR" Then
                    bfi = "DGRFP BUCURESTI"
                    bbn = "RNCBROBU"
                    bdn = "BANCA COMERCIALA ROMANA"
                    mon = "EUR"
                End If
                Dim ncf As String = ""
                Dim xpl As String = kvp.Value.xpl
                Dim sid As String = ""
                ' The issue date is filled only when dataazi is past a fixed cutoff; otherwise sid
                ' stays empty on the form and in the barcode.
                If dataazi > #1/1/2011# Then sid = dataazi.ToString("dd\/MM\/yyyy")
                ' Barcode payload lists the form fields in order, separated by commas, with text
                ' fields wrapped in "#".
                Dim str = "#" & nr & "#," & sum & ",#" & pfi & "#," & pcc & ",#" & padr & "#,#" & pcb & "#,#" & pbn & "#,#" & bfi & "#," & bcc & ",#" & bcb & "#,#" & bbn & "#," & ncf & ",#" & xpl & "#," & sid
                Dim barcode As New BarcodePDF417
                ' PDF417 with error correction level 2, set explicitly through the option flag.
                barcode.ErrorLevel = 2
                barcode.Options = BarcodePDF417.PDF417_USE_ERROR_LEVEL
                barcode.SetText(str)
                Dim sz As Rectangle = barcode.GetBarcodeSize()
                Dim scale1 As Double = 0.75
                Dim scale2 As Double = 2.25
                ' The barcode is drawn once into a template and reused as an image for every copy
                ' on the page.
                Dim Tmp As PdfTemplate = cb.CreateTemplate(scale1 * sz.Width, scale2 * sz.Height)
                barcode.PlaceBarcode(Tmp, BaseColor.BLACK, CSng(scale2), CSng(scale1))
                Dim bondy As Image = Image.GetInstance(Tmp)
                ' Each copy is shifted 430 points down: copy 0 fills y 468 to 811 and copy 1 y 38
                ' to 381 on the A4 page.
                For dp2p As Integer = 0 To opfv2pp - 1
                    Dim dp As Integer = -dp2p * 430
                    cb.Rectangle(18, dp + 468, 540, 343)
                    cb.Stroke()
                    cb.MoveTo(18, dp + 768)
                    cb.LineTo(558, dp + 768)
                    cb.MoveTo(18, dp + 636)
                    cb.LineTo(324, dp + 636)
                    cb.MoveTo(324, dp + 768)
                    cb.LineTo(324, dp + 468)
                    cb.MoveTo(330, dp + 504)
                    cb.LineTo(468, dp + 504)
                    ' OP adds the signature lines, transfer-type boxes and stamp circles that FV
                    ' does not have.
                    If tipdoc = "OP" Then
                        cb.MoveTo(420, dp + 642)
                        cb.LineTo(492, dp + 642)
                        cb.MoveTo(378, dp + 624)
                        cb.LineTo(492, dp + 624)
                        cb.MoveTo(324, dp + 618)
                        cb.LineTo(558, dp + 618)
                        cb.MoveTo(324, dp + 576)
                        cb.LineTo(558, dp + 576)
                        cb.Circle(537, dp + 639, 19)
                        cb.Circle(537, dp + 539, 19)
                    End If
                    cb.Stroke()
                    op_addlabel(cb, True, 24, dp + 785, tit, 16)
                    op_addlabel(cb, True, 177, dp + 792, "Nr.", 8)
                    op_addval(cb, 195, dp + 789, 55, 15, nr, 9)
                    op_addlabel(cb, True, 258, dp + 792, "PLATITI", 8)
                    op_addval(cb, 300, dp + 789, 192, 15, sum, 12)
                    op_addlabel(cb, True, 506, dp + 792, mon & " , adicã", 8)
                    ' Amount in words from num2txt, in the line's currency.
                    op_addval(cb, 24, dp + 771, 528, 15, num2txt(val, kvp.Value.mon), 10)
                    op_addlabel(cb, True, 24, dp + 750, "PLATITOR", 8)
                    op_addval(cb, 84, dp + 747, 234, 15, pfi, 8)
                    op_addlabel(cb, True, 24, dp + 731, "Cod de identificare fiscalã", 8)
                    op_addval(cb, 138, dp + 729, 109, 15, pcc, 10)
                    op_addlabel(cb, True, 266, dp + 726, "Adresa", 8)
                    op_addval(cb, 24, dp + 709, 294, 17, padr, 8)
                    If tipdoc = "OP" Then
                        op_addlabel(cb, True, 24, dp + 690, "Cod IBAN", 8)
                        op_addlabel(cb, True, 24, dp + 681, "plãtitor", 8)
                        op_addval(cb, 84, dp + 681, 180, 15, pcb, 9)
                        op_addlabel(cb, True, 270, dp + 695, "Codul BIC", 8)
                        op_addval(cb, 264, dp + 681, 54, 15, pbn, 8)
                        op_addlabel(cb, True, 24, dp + 665, "De la", 8)
                        op_addval(cb, 48, dp + 662, 270, 15, ba.banca, 8)
                    End If
                    op_addlabel(cb, False, 24, dp + 651, "Angajament :  Cod", 8)
                    op_addval(cb, 24, dp + 639, 108, 15, "", 8)
                    op_addlabel(cb, False, 133, dp + 651, "Indicator", 8)
                    op_addval(cb, 138, dp + 639, 31, 15, "", 8)
                    op_addlabel(cb, False, 216, dp + 651, "Cod program", 8)
                    op_addval(cb, 192, dp + 639, 96, 15, "", 8)
                    op_addlabel(cb, True, 24, dp + 618, "BENEFICIAR", 8)
                    op_addval(cb, 24, dp + 601, 294, 17, bfi, 8)
                    op_addlabel(cb, True, 24, dp + 581, "Cod de identificare fiscalã", 8)
                    op_addval(cb, 138, dp + 579, 109, 15, bcc, 10)
                    op_addlabel(cb, True, 24, dp + 569, "Cod IBAN", 8)
                    op_addlabel(cb, True, 24, dp + 560, "beneficiar", 8)
                    op_addval(cb, 84, dp + 561, 180, 15, iban, 9)
                    If tipdoc = "OP" Then
                        op_addlabel(cb, True, 270, dp + 574, "Codul BIC", 8)
                        op_addval(cb, 264, dp + 561, 54, 15, bbn, 8)
                    End If

                    op_addlabel(cb, True, 24, dp + 546, "La", 8)
                    op_addval(cb, 36, dp + 542, 282, 15, bdn, 8)
                    op_addlabel(cb, False, 24, dp + 528, "Nr.de evidentã a plãtii", 7)
                    op_addlabel(cb, False, 24, dp + 520, "pt. Decizie de impunere/ PV", 7)
                    op_addval(cb, 108, dp + 524, 210, 15, ncf, 8)
                    op_addlabel(cb, False, 150, dp + 510, "Reprezentând :", 8)
                    op_addval(cb, 24, dp + 486, 294, 24, xpl, 8)
                    op_addlabel(cb, False, 24, dp + 474, "(" & c & ")", 8)

                    If tipdoc = "OP" Then
                        op_addlabel(cb, True, 330, dp + 641, "Primirea/ Acceptarea", 8)
                        op_addlabel(cb, True, 330, dp + 623, "Semnãtura", 8)
                        op_addlabel(cb, True, 330, dp + 587, "Tipul transferului", 8)
                        op_addlabel(cb, True, 408, dp + 599, "NORMAL", 8)
                        op_addval(cb, 420, dp + 581, 18, 18, "", 8)
                        op_addlabel(cb, True, 462, dp + 599, "URGENT", 8)
                        op_addval(cb, 468, dp + 581, 18, 18, "", 8)
                        op_addlabel(cb, True, 486, dp + 485, "EXP.", 8)
                        op_addval(cb, 486, dp + 471, 18, 15, "", 8)
                        op_addlabel(cb, False, 530, dp + 634, "L.S.", 8)
                        op_addlabel(cb, False, 530, dp + 534, "L.S.", 8)
                    End If
                    op_addlabel(cb, True, 330, dp + 528, "Data emiterii", 8)
                    op_addval(cb, 390, dp + 525, 84, 15, sid, 10)
                    op_addlabel(cb, True, 330, dp + 492, "Semnãtura plãtitorului si Stampila", 8)
                    op_addlabel(cb, True, 330, dp + 474, "Data debitãrii", 8)
                    op_addval(cb, 390, dp + 471, 84, 15, "", 8)
                    op_addlabel(cb, False, 527, dp + 474, "v.2023", 8)
                    bondy.SetAbsolutePosition(327, dp + 762.5 - scale2 * sz.Height)
                    ' The barcode is placed on RON orders only.
                    If kvp.Value.mon = "RON" Then cb.AddImage(bondy)
                Next
                ' Each order consumes one number even when it shares a file with others.
                nrdoc += 1
                ' Per-order files are closed here; the shared file is closed once after the loop.
                If Not opfvtpd Then doc.Close()
                ' The shared file is listed once, when its first order is drawn.
                If Not opfvtpd OrElse c = 1 Then fls.Add(fName)
            End If
        Next

        If opfvtpd And c > 0 Then doc.Close()
        If c = 0 Then 'inseamna ca nu a fost nici o plata
            ' The notice file is named with the unchanged nrdoc, since no order consumed a number.
            fName = prc.outfolder(False) & "Plati " & firma & " " & nrdoc & ".pdf"
            doc = New Document(PageSize.A4, 0, 0, 0, 0)
            Try
                pdfWr = PdfWriter.GetInstance(doc, New System.IO.FileStream(fName, System.IO.FileMode.Create))
            Catch ex As Exception
                Exit Sub
            End Try
            doc.Open()
            doc.AddTitle(tipdoc)
            doc.AddAuthor("IxveBex")
            cb = pdfWr.DirectContent
            op_addlabel(cb, True, 24, 785, "Nu existã plãti", 8)
            doc.Close()
            fls.Add(fName)
        End If
        myCf.nropfv = nrdoc
    End Sub
    ''' <summary>
    ''' Returns a 24-character code unchanged; for a known budget account code builds a treasury
    ''' IBAN from "TREZ", the treasury id, the code and a three-letter suffix, with ISO 13616 check
    ''' digits; anything else gives "?".
    ''' </summary>
    Private Function calcul_iban(trez As String, cod As String) As Object
        If cod.Length = 24 Then
            Return cod
        Else
            If prc.trez_cdb.ContainsKey(cod) Then
                Dim tva As String = "XXX"
                ' The two listed accounts take the suffix TVA, all others XXX.
                If cod = "20A100101X" Or cod = "20A100102X" Then tva = "TVA"
                Dim baza As String = "TREZ" & trez & cod & tva
                ' Check digits follow ISO 13616: the country code with "00" goes after the body,
                ' letters become two-digit numbers (A=10 to Z=35, so "T" gives 84 - 55 = 29) and
                ' digits stay as they are.
                Dim iban As String = baza & "RO00"
                Dim cifre As String = ""
                For Each ch As Char In iban
                    Dim v As Object
                    If Char.IsLetter(ch) Then
                        v = Asc(ch) - 55
                    Else
                        v = Integer.Parse(ch.ToString)
                    End If
                    cifre &= v.ToString
                Next
                iban = cifre
                ' The long digit string is reduced one digit at a time, keeping n below 97, so it
                ' never overflows an Integer.
                Dim n As Integer = Integer.Parse(iban.Substring(0, 1))
                For i As Integer = 1 To iban.Length - 1
                    Dim x As Integer = Integer.Parse(iban.Substring(i, 1))
                    n *= 10
                    n += x
                    n = n Mod 97
                Next
                ' Check digits are 98 minus the remainder, padded: a remainder of 95 gives "03".
                Dim c As String = (98 - n).ToString.PadLeft(2, "0"c)
                Return "RO" & c & baza
            End If
        End If
        Return "?"
    End Function
    ''' <summary>
    ''' Writes the payment list as PDF, XLSX or CSV depending on tipdoc; PDF and XLSX also list the
    ''' stored declarations and documents, CSV only the RON payments in a bank-specific layout.
    ''' </summary>
    Private Sub genereaza_ls()
        Select Case tipdoc
            Case "PDF"
                Dim fName As String = prc.outfolder(False) & "Plati " & firma & " " & nrdoc & ".pdf"
                Dim cols As New List(Of String)
                ' Relative widths of the six list columns.
                Dim wid As Integer() = {2, 12, 49, 24, 9, 4}
                Dim lin As New List(Of Object)
                cols.AddRange({"#", "CIF beneficiar", "Reprezentând", "Cod IBAN beneficiar", "Suma", "M"})
                Dim d As Integer = 1
                Dim doc As Document = New Document(PageSize.A4, 30, 30, 20, 30)
                Try
                    PdfWriter.GetInstance(doc, New System.IO.FileStream(fName, System.IO.FileMode.Create))
                Catch ex As Exception
                    Exit Sub
                End Try
                Dim descr = "Trezorerie operativa " & prc.trez_id(myCf.trez).nume
                doc.Open()
                doc.AddTitle(tipdoc)
                doc.AddAuthor("IxveBex")

                Dim fh As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", "Cp1250", False, 12)
                Dim fp As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", "Cp1250", False, 9, Font.NORMAL)
                Dim fd As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", "Cp1250", False, 8)
                Dim fat As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", "Cp1250", False, 6)
                Dim fad As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", "Cp1250", False, 6, Font.NORMAL, New BaseColor(Drawing.Color.Gray))
                Dim par As New Paragraph("Listă plăţi " & myCf.firma, fh)
                par.Alignment = Element.ALIGN_CENTER
                doc.Add(par)
                Dim pad As New Paragraph("BelriLix . " & Date.Now.ToString("dd.MM.yyyy HH:mm"), fad)
                pad.Alignment = Element.ALIGN_CENTER
                doc.Add(pad)
                Dim c As Integer = 0
                Dim tab As PdfPTable = Nothing
                Dim tae As PdfPTable = Nothing
                ' RON and EUR lines go to separate tables, each created with its header row when
                ' the first line of that currency appears.
                If plati.Count > 0 Then
                    Dim sumt As Long = 0
                    Dim sume As Decimal = 0
                    For Each kvp In plati
                        If kvp.Value.val <> 0 Or Not fnn Then
                            Select Case kvp.Value.mon
                                Case "RON"
                                    If IsNothing(tab) Then
                                        tab = New PdfPTable(wid.Length)
                                        tab.HeaderRows = 1
                                        tab.SetWidths(wid)
                                        tab.WidthPercentage = 100
                                        tab.DefaultCell.BorderColor = New BaseColor(Drawing.Color.Black)
                                        tab.DefaultCell.Padding = 5
                                        d = 1
                                        For Each s In cols
                                            Dim cel = New PdfPCell(New Phrase(s, fp))
                                            cel.MinimumHeight = 30
                                            cel.VerticalAlignment = Element.ALIGN_MIDDLE
                                            tab.AddCell(cel)
                                            d += 1
                                        Next
                                    End If
                                    Dim ps = kvp.Key.Split(":"c)
                                    Dim cdb = ps(0)
                                    Dim cif = ps(1)
                                    Dim val As Decimal = kvp.Value.val
                                    ' sumt is a Long, so each RON amount is rounded to a whole
                                    ' number as it is added to the printed total.
                                    sumt += val
                                    Dim iban = calcul_iban(myCf.trez, cdb)
                                    If val < 0 Then iban = "(Sumă de recuperat)"
                                    ' RON amounts print without decimals when whole, otherwise
                                    ' with two.
                                    Dim spl As String = If(val Mod 1 = 0, val.ToString("N0"), val.ToString("N2"))
                                    Dim xpl As String = kvp.Value.xpl
                                    c += 1
                                    lin.Clear()
                                    lin.AddRange({c, cif, xpl, iban, val, kvp.Value.mon})
                                    Dim cell As PdfPCell = New PdfPCell(New Phrase(CStr(c), fd))
                                    cell.MinimumHeight = 20
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    cell.HorizontalAlignment = Element.ALIGN_RIGHT
                                    tab.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(cif, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tab.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(xpl, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tab.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(CStr(iban), fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tab.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(spl, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    cell.HorizontalAlignment = Element.ALIGN_RIGHT
                                    tab.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(kvp.Value.mon, fat))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tab.AddCell(cell)
                                Case "EUR"
                                    If IsNothing(tae) Then
                                        tae = New PdfPTable(wid.Length)
                                        tae.HeaderRows = 1
                                        tae.SetWidths(wid)
                                        tae.WidthPercentage = 100
                                        tae.DefaultCell.BorderColor = New BaseColor(Drawing.Color.Black)
                                        tae.DefaultCell.Padding = 5
                                        d = 1
                                        For Each s In cols
                                            Dim cel = New PdfPCell(New Phrase(s, fp))
                                            cel.MinimumHeight = 30
                                            cel.VerticalAlignment = Element.ALIGN_MIDDLE
                                            tae.AddCell(cel)
                                            d += 1
                                        Next
                                    End If
                                    Dim ps = kvp.Key.Split(":"c)
                                    Dim cdb = ps(0)
                                    Dim cif = ps(1)
                                    Dim val As Decimal = kvp.Value.val
                                    sume += val
                                    Dim spl As String = val.ToString("N2")
                                    Dim xpl As String = kvp.Value.xpl
                                    c += 1
                                    lin.Clear()
                                    lin.AddRange({c, cif, xpl, cdb, val, kvp.Value.mon})
                                    Dim cell As PdfPCell = New PdfPCell(New Phrase(CStr(c), fd))
                                    cell.MinimumHeight = 20
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    cell.HorizontalAlignment = Element.ALIGN_RIGHT
                                    tae.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(cif, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tae.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(xpl, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tae.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(cdb, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tae.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(spl, fd))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    cell.HorizontalAlignment = Element.ALIGN_RIGHT
                                    tae.AddCell(cell)
                                    cell = New PdfPCell(New Phrase(kvp.Value.mon, fat))
                                    cell.VerticalAlignment = Element.ALIGN_MIDDLE
                                    tae.AddCell(cell)

                            End Select
                        End If
                    Next
                    ' Each table gets a total row spanning the first four columns and is added
                    ' under its own heading.
                    If IsNothing(tab) = False Then
                        doc.Add(New Paragraph("Către " & descr & " :", fh))
                        Dim cell As PdfPCell = New PdfPCell(New Phrase("Total de plată la BUGETUL GENERAL CONSOLIDAT", fp))
                        cell.MinimumHeight = 20
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        cell.Colspan = 4
                        tab.AddCell(cell)
                        cell = New PdfPCell(New Phrase(sumt.ToString("N0"), fp))
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        cell.HorizontalAlignment = Element.ALIGN_RIGHT
                        tab.AddCell(cell)
                        cell = New PdfPCell(New Phrase("RON", fat))
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        tab.AddCell(cell)
                        tab.SpacingBefore = 5
                        doc.Add(tab)
                    End If
                    If IsNothing(tae) = False Then
                        doc.Add(New Paragraph("Către DGRFP BUCURESTI :", fh))
                        Dim cell As PdfPCell = New PdfPCell(New Phrase("Total de plată la DGRFP BUCURESTI", fp))
                        cell.MinimumHeight = 20
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        cell.Colspan = 4
                        tae.AddCell(cell)
                        cell = New PdfPCell(New Phrase(sume.ToString("N2"), fp))
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        cell.HorizontalAlignment = Element.ALIGN_RIGHT
                        tae.AddCell(cell)
                        cell = New PdfPCell(New Phrase("EUR", fat))
                        cell.VerticalAlignment = Element.ALIGN_MIDDLE
                        tae.AddCell(cell)
                        tae.SpacingBefore = 5
                        doc.Add(tae)
                    End If
                    ' Without fsu a note says that lines to the same account may be joined into
                    ' one payment document.
                    If Not fsu Then doc.Add(New Paragraph("Plăţile către acelaşi cod IBAN beneficiar pot fi însumate într-un singur document de plată (OP / FV).", fd))
                Else
                    doc.Add(New Paragraph("Nu există plăţi pentru CIF " & myCf._id.ToString, fd))
                End If
                If TVA_NEG <> 0 Then
                    doc.Add(New Paragraph("Există o sumă negativă de TVA, în valoare de " & Math.Abs(TVA_NEG).ToString("N0") & " RON, ce ar putea fi compensată / rambursată în perioada următoare.", fd))
                End If
                If TVA_RMB <> 0 Then
                    doc.Add(New Paragraph("Există o sumă negativă de TVA, în valoare de " & Math.Abs(TVA_RMB).ToString("N0") & " RON, ce a fost solicitată pentru rambursare.", fp))
                End If
                If decl.Count > 0 Then
                    cols.Clear()
                    wid = {2, 7, 7, 10, 10, 51, 9, 4}
                    cols.AddRange({"#", "Luna", "Tip", "Index", "Data", "Obligaţie", "Suma", "M"})
                    c = 0
                    ' Declarations are listed newest month first, by descending string order.
                    decl.Sort(Function(x, y) y.luna.CompareTo(x.luna))
                    Dim lst As Paragraph = New Paragraph("Listă declaraţii cu obligaţii de plată", fh)
                    lst.Alignment = Element.ALIGN_CENTER
                    lst.SpacingBefore = 15
                    doc.Add(lst)
                    Dim tbd As PdfPTable = New PdfPTable(wid.Length)
                    tbd.HeaderRows = 1
                    tbd.SetWidths(wid)
                    tbd.WidthPercentage = 100
                    tbd.DefaultCell.BorderColor = New BaseColor(Drawing.Color.Black)
                    tbd.DefaultCell.Padding = 5
                    For Each s In cols
                        Dim cel = New PdfPCell(New Phrase(s, fp))
                        cel.MinimumHeight = 30
                        cel.VerticalAlignment = Element.ALIGN_MIDDLE
                        tbd.AddCell(cel)
                    Next
                    For Each oD In decl
                        c += 1
                        Dim tip = oD.tip
                        Dim dta = ""
                        Dim rnd = 0
                        If oD.rect Then tip &= "R"
                        For Each l In oD.plati
                            ' rnd counts the lines this declaration will show; TVA lines count
                            ' only when mySet.lsngtva is on.
                            If prc.mySet.lsngtva OrElse Not l.buget.StartsWith("TVA") Then rnd += 1
                        Next
                        ' A declaration with nothing to show is skipped and its row number is
                        ' given back.
                        If rnd = 0 Then
                            c -= 1
                            Continue For
                        End If
                        If oD.recip_data <> Nothing Then dta = oD.recip_data.toRomanianTime.ToString("dd.MM.yyyy", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
                        lin.Clear()
                        lin.AddRange({c, oD.luna, tip, oD.recip_id, dta})
                        For Each l In lin
                            Dim cel = New PdfPCell(New Phrase(CStr(l), fd))
                            cel.MinimumHeight = 20
                            cel.VerticalAlignment = Element.ALIGN_MIDDLE
                            ' The first five cells span all the obligation rows of the
                            ' declaration.
                            cel.Rowspan = rnd
                            tbd.AddCell(cel)
                        Next
                        For Each l In oD.plati
                            Dim bug As String = ""
                            Dim val As String = ""
                            Dim mon As String = ""
                            If prc.mySet.lsngtva OrElse Not l.buget.StartsWith("TVA") Then
                                Select Case l.buget
                                    Case "TVA_NEG"
                                        bug = "Sumă negativă de TVA, ce ar putea fi compensată / rambursată în perioada următoare"
                                    Case "TVA_RMB"
                                        bug = "Sumă negativă de TVA, ce a fost solicitată pentru rambursare"
                                    Case Else
                                        bug = l.buget
                                        If prc.trez_obl.ContainsKey(l.oblig) Then bug = l.oblig & " " & prc.trez_obl(l.oblig).des
                                End Select
                                mon = "RON"
                                val = l.val.ToString("N0")
                                ' Obligation 398 lines are shown in EUR with two decimals.
                                If l.oblig = "398" Then
                                    mon = "EUR"
                                    val = l.val.ToString("N2")
                                End If
                                Dim cel = New PdfPCell(New Phrase(bug, fd))
                                cel.MinimumHeight = 20
                                cel.VerticalAlignment = Element.ALIGN_MIDDLE
                                tbd.AddCell(cel)
                                cel = New PdfPCell(New Phrase(val, fd))
                                cel.VerticalAlignment = Element.ALIGN_MIDDLE
                                cel.HorizontalAlignment = Element.ALIGN_RIGHT
                                tbd.AddCell(cel)
                                cel = New PdfPCell(New Phrase(mon, fat))
                                cel.VerticalAlignment = Element.ALIGN_MIDDLE
                                tbd.AddCell(cel)
                            End If
                        Next
                    Next
                    tbd.SpacingBefore = 15
                    doc.Add(tbd)
                End If
                If spvl.Count > 0 Then
                    cols.Clear()
                    wid = {2, 14, 64, 10, 10}
                    cols.AddRange({"#", "Tip", "Detalii", "Index", "Data"})
                    c = 0
                    ' Documents are listed newest first by date.
                    spvl.Sort(Function(x, y) y.data.CompareTo(x.data))
                    Dim lst As Paragraph = New Paragraph("Listă documente SPV cu obligaţii de plată", fh)
                    lst.Alignment = Element.ALIGN_CENTER
                    lst.SpacingBefore = 15
                    doc.Add(lst)
                    Dim tbs As PdfPTable = New PdfPTable(wid.Length)
                    tbs.HeaderRows = 1
                    tbs.SetWidths(wid)
                    tbs.WidthPercentage = 100
                    tbs.DefaultCell.BorderColor = New BaseColor(Drawing.Color.Black)
                    tbs.DefaultCell.Padding = 5
                    For Each s In cols
                        Dim cel = New PdfPCell(New Phrase(s, fp))
                        cel.MinimumHeight = 30
                        cel.VerticalAlignment = Element.ALIGN_MIDDLE
                        tbs.AddCell(cel)
                    Next
                    For Each oD In spvl
                        c += 1
                        Dim dta = oD.data.toRomanianTime.ToString("dd.MM.yyyy", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
                        lin.Clear()
                        lin.AddRange({c, oD.tip, oD.detalii, oD.anafId, dta})
                        For Each l In lin
                            Dim cel = New PdfPCell(New Phrase(CStr(l), fd))
                            cel.MinimumHeight = 20
                            cel.VerticalAlignment = Element.ALIGN_MIDDLE
                            tbs.AddCell(cel)
                        Next
                    Next
                    tbs.SpacingBefore = 15
                    doc.Add(tbs)
                End If
                doc.Close()
                fls.Add(fName)
            Case "XLSX"
                Dim fName As String = prc.outfolder(False) & "Plati " & firma & " " & nrdoc & ".xlsx"
                Using epp As New ExcelPackage
                    Dim wks As ExcelWorksheet = epp.Workbook.Worksheets.Add("Plati")
                    wks.Row(1).Height = 30
                    Dim cols As New List(Of String)
                    Dim wid As Integer() = {2, 12, 48, 24, 9, 4}
                    Dim lin As New List(Of Object)
                    cols.AddRange({"#", "CIF beneficiar", "Reprezentând", "Cod IBAN beneficiar", "Suma", "M"})
                    Dim i As Integer = 1
                    For Each s In cols
                        ' Excel column widths are the PDF relative widths scaled by 1.5.
                        wks.Column(i).Width = wid(i - 1) * 1.5
                        wks.Cells(1, i).Value = s
                        If s.Contains("Suma") Then wks.Column(i).Style.Numberformat.Format = "#,##0.00"
                        i += 1
                    Next
                    Dim descr = "Trezorerie operativa " & prc.trez_id(myCf.trez).nume
                    Dim c As Integer = 0
                    If plati.Count > 0 Then
                        For Each kvp In plati
                            If kvp.Value.val <> 0 Or Not fnn Then
                                Select Case kvp.Value.mon
                                    Case "RON"
                                        Dim ps = kvp.Key.Split(":"c)
                                        Dim cdb = ps(0)
                                        Dim cif = ps(1)
                                        Dim val As Decimal = kvp.Value.val
                                        Dim iban = calcul_iban(myCf.trez, cdb)
                                        If val < 0 Then iban = "(Sumă de recuperat)"
                                        Dim xpl As String = kvp.Value.xpl
                                        c += 1
                                        lin.Clear()
                                        lin.AddRange({c, cif, xpl, iban, val, kvp.Value.mon})
                                        i = 1
                                        For Each l In lin
                                            ' Data starts in row 2; using c+1 keeps rows
                                            ' consecutive across RON and EUR lines.
                                            wks.Cells(c + 1, i).Value = l
                                            i += 1
                                        Next
                                    Case "EUR"
                                        Dim ps = kvp.Key.Split(":"c)
                                        Dim cdb = ps(0)
                                        Dim cif = ps(1)
                                        Dim val As Decimal = kvp.Value.val
                                        Dim xpl As String = kvp.Value.xpl
                                        c += 1
                                        lin.Clear()
                                        lin.AddRange({c, cif, xpl, cdb, val, kvp.Value.mon})
                                        i = 1
                                        For Each l In lin
                                            wks.Cells(c + 1, i).Value = l
                                            i += 1
                                        Next
                                End Select
                            End If
                        Next
                    End If
                    ' At least two rows are covered, so a sheet holding only the header row still
                    ' gets a table range with a data row.
                    Using rng = wks.Cells(wks.Dimension.Start.Row, wks.Dimension.Start.Column, Math.Max(2, wks.Dimension.End.Row), wks.Dimension.End.Column)
                        rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
                        ' Table names tblp, tbld and tbls differ because table names must be
                        ' unique within a workbook.
                        Dim tbl As OfficeOpenXml.Table.ExcelTable = wks.Tables.Add(rng, "tblp")
                        tbl.TableStyle = OfficeOpenXml.Table.TableStyles.Light14
                        tbl.ShowFilter = True
                        tbl.ShowTotal = True
                        ' Table columns are zero-based here: the label goes under the IBAN column
                        ' and the sum under Suma.
                        tbl.Columns(3).TotalsRowLabel = "Total"
                        tbl.Columns(4).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Sum
                    End Using
                    If decl.Count > 0 Then
                        wks = epp.Workbook.Worksheets.Add("Declaratii")
                        wks.Row(1).Height = 30
                        cols.Clear()
                        wid = {2, 7, 7, 10, 10, 51, 9, 4}
                        cols.AddRange({"#", "Luna", "Tip", "Index", "Data", "Obligaţie", "Suma", "M"})
                        c = 0
                        i = 1
                        For Each s In cols
                            wks.Column(i).Width = wid(i - 1) * 1.5
                            wks.Cells(1, i).Value = s
                            If s.Contains("Data") Then wks.Column(i).Style.Numberformat.Format = Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                            If s.Contains("Suma") Then wks.Column(i).Style.Numberformat.Format = "#,##0.00"
                            i += 1
                        Next
                        decl.Sort(Function(x, y) y.luna.CompareTo(x.luna))
                        For Each oD In decl
                            Dim tip = oD.tip
                            If oD.rect Then tip &= "R"
                            Dim dta = ""
                            If oD.recip_data <> Nothing Then dta = oD.recip_data.toRomanianTime.ToString("dd.MM.yyyy", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
                            For Each l In oD.plati
                                ' Every obligation of every declaration gets its own row here, TVA
                                ' lines included whatever mySet.lsngtva says.
                                c += 1
                                Dim det = "Codul obligaţiei " & l.oblig & " este necunoscut!"
                                ' TVA lines show their budget name; a known obligation code
                                ' overrides both that and the unknown-code text.
                                If l.buget.StartsWith("TVA") Then det = l.buget
                                If prc.trez_obl.ContainsKey(l.oblig) Then det = l.oblig & " " & prc.trez_obl(l.oblig).des
                                Dim mon = "RON"
                                If l.oblig = "398" Then mon = "EUR"
                                lin.Clear()
                                lin.AddRange({c, oD.luna, tip, oD.recip_id, dta, det, l.val, mon})
                                i = 1
                                For Each rowValue In lin
                                    wks.Cells(c + 1, i).Value = rowValue
                                    i += 1
                                Next
                            Next
                        Next
                        Using rng = wks.Cells(wks.Dimension.Start.Row, wks.Dimension.Start.Column, Math.Max(2, wks.Dimension.End.Row), wks.Dimension.End.Column)
                            rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
                            Dim tbl As OfficeOpenXml.Table.ExcelTable = wks.Tables.Add(rng, "tbld")
                            tbl.TableStyle = OfficeOpenXml.Table.TableStyles.Light14
                            tbl.ShowFilter = True
                        End Using
                    End If
                    If spvl.Count > 0 Then
                        wks = epp.Workbook.Worksheets.Add("DocumenteSPV")
                        wks.Row(1).Height = 30
                        cols.Clear()
                        wid = {2, 14, 64, 10, 10}
                        cols.AddRange({"#", "Tip", "Detalii", "Index", "Data"})
                        c = 0
                        i = 1
                        For Each s In cols
                            wks.Column(i).Width = wid(i - 1) * 1.5
                            wks.Cells(1, i).Value = s
                            If s.Contains("Data") Then wks.Column(i).Style.Numberformat.Format = Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                            i += 1
                        Next
                        spvl.Sort(Function(x, y) y.data.CompareTo(x.data))
                        For Each SP In spvl
                            c += 1
                            Dim dta = SP.data.toRomanianTime.ToString("dd.MM.yyyy", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
                            lin.Clear()
                            lin.AddRange({c, SP.tip, SP.detalii, SP.anafID, dta})
                            i = 1
                            For Each rowValue In lin
                                wks.Cells(c + 1, i).Value = rowValue
                                i += 1
                            Next
                        Next
                        Using rng = wks.Cells(wks.Dimension.Start.Row, wks.Dimension.Start.Column, Math.Max(2, wks.Dimension.End.Row), wks.Dimension.End.Column)
                            rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
                            Dim tbl As OfficeOpenXml.Table.ExcelTable = wks.Tables.Add(rng, "tbls")
                            tbl.TableStyle = OfficeOpenXml.Table.TableStyles.Light14
                            tbl.ShowFilter = True
                        End Using
                    End If
                    prc.xlsxfit(epp, "Plăţi")
                    Try
                        epp.SaveAs(New IO.FileInfo(fName))
                    Catch ex As Exception
                        ' A failed save exits without listing the file or updating myCf.nropfv.
                        Exit Sub
                    End Try
                    fls.Add(fName)

                End Using
            Case "CSV"
                Dim fName As String = prc.outfolder(False) & "Plati " & firma & " " & nrdoc & ".csv"
                Dim lin As String = ""
                Dim sep As String = ""
                ' The payer bank's SWIFT code decides the separator, the header line and the
                ' column order; an unrecognised code writes no file and leaves myCf.nropfv
                ' unchanged.
                Select Case ba.swift
                    Case "BRDEROBU"     'B.R.D.
                        sep = ";"
                        lin = "Banca platitor;IBAN Platitor;Nume platitor;Cod fiscal platitor;Banca beneficiar;IBAN Beneficiar;Nume Beneficiar;Cod fiscal beneficiar;Numar OP;Data;Valuta (RON);Suma;Detalii 1;Detalii 2;Detalii 3;Detalii 4;Urgent;Plata buget" & Environment.NewLine
                    Case "BRELROBU"
                        sep = "\"

                    Case "BTRLRO22"     '"Banca Transilvania"
                        sep = ","
                        lin = "OrderNumber,SourceAccountNumber,TargetAccountNumber,BeneficiaryName,BeneficiaryBankBIC,BeneficiaryFiscalCode," &
                            "Amount,PaymentRef1,PaymentRef2,ValueDate,Urgent" & Environment.NewLine
                    Case "INGBROBU"     'ING
                        sep = vbTab
                    Case "OTPVROBU"     'OTP Bank
                        sep = vbTab
                    Case "PIRBROBU"
                        sep = ","
                    Case "RZBRROBU"     'Raiffeisen
                        sep = ";"
                    Case "MIROROBU"
                        sep = ";"
                        lin = "SourceAccount;BeneficiaryAccountIban;BeneficiaryFiscalCode;BeneficiaryName;BeneficiaryAddress1;BeneficiaryAddress2;" &
                            "Amount;RegistrationDate;EvidenceNumber;Urgent;PurposeOfOrder;OrderNumber;PaymentDate;PaymentRef" & Environment.NewLine
                    Case "BRMAROBU"
                        sep = ","
                    Case Else
                        Exit Sub
                End Select
                For Each kvp In plati
                    ' Only RON lines are exported, and while fnn is set only positive amounts.
                    If kvp.Value.mon = "RON" AndAlso (kvp.Value.val > 0 Or Not fnn) Then
                        Dim ps = kvp.Key.Split(":"c)
                        Dim cdb = ps(0)
                        Dim cif = ps(1)
                        Dim iban = calcul_iban(myCf.trez, cdb)
                        ' suma keeps a dot decimal through nfi, sum is the same value with a
                        ' comma; each bank layout below takes the one it uses.
                        Dim suma = kvp.Value.val.ToString("F2", nfi)
                        Dim sum As String = suma.Replace(".", ",")
                        ' Commas are removed from the text, which is then split at 35 characters:
                        ' an 80-character text gives 35 in des1 and 45 in des2.
                        Dim des1 As String = kvp.Value.xpl.Replace(",", " ")
                        Dim des2 As String = ""
                        If des1.Length > 35 Then
                            des2 = des1.Substring(35)   'diacritics problem: 1 long char alters the table in .txt format
                            des1 = des1.Substring(0, 35)
                        End If
                        ' Treasury name without the "Municipiul " prefix, passed through
                        ' prc.str_dia.
                        Dim trez As String = prc.str_dia(prc.trez_id(myCf.trez).nume.Replace("Municipiul ", ""))
                        Dim lon As New List(Of String)
                        Select Case ba.swift
                            Case "BRDEROBU"     'B.R.D.
                                lon.AddRange({"BRDE", ba.iban, firma, myCf._id, "TREZ", iban, beneficiar, cif, nrdoc,
                                          "", "RON", sum, des1, des2, "", "", "", "Yes"})
                            Case "BRELROBU"
                                lon.AddRange({suma, iban, "Trezorerie " & trez, beneficiar, "RON",
                                          kvp.Value.xpl, ba.iban, firma, nrdoc, "Buget", dataazi.ToString("dd\/MM\/yyyy")})

                            Case "BTRLRO22"     '"Banca Transilvania"
                                lon.AddRange({nrdoc, ba.iban, iban, beneficiar, "", cif, suma, des1, des2,
                                             dataazi.ToString("dd\/MM\/yyyy"), "F"})

                            Case "INGBROBU"     'ING
                                lon.AddRange({beneficiar, iban, suma, kvp.Value.xpl, cif})
                            Case "OTPVROBU"     'OTP Bank
                                lon.AddRange({nrdoc.ToString("0000000000"), ba.iban, suma, nrdoc, dataazi.ToString("dd.MM.yyyy"),
                                             kvp.Value.xpl, beneficiar, iban, "", trez, cif, "", ".", "T"})
                            Case "PIRBROBU"
                                lon.AddRange({ba.iban, iban, Chr(34) & sum & Chr(34), Chr(34) & kvp.Value.xpl & Chr(34), beneficiar,
                                              "TREZROBU", "RON", "", "", nrdoc, "", 0, cif, ""})
                                'cod TVA cel mai potrivitin general cazul nostru, facturi intracomunitare = 1
                            Case "RZBRROBU"     'Raiffeisen
                                lon.AddRange({ba.iban, iban, sum, "RON", dataazi.ToString("ddMMyyyy"), des1, des2, nrdoc, cif, "", beneficiar})
                            Case "MIROROBU"
                                lon.AddRange({ba.iban, iban, cif, firma, prc.str_dia(prc.trez_id(myCf.trez).nume), "", sum,
                                                  dataazi.ToString("dd\/MM\/yyyy"), "", 0, kvp.Value.xpl, nrdoc, dataazi.ToString("dd\/MM\/yyyy"),
                                                  nrdoc.ToString("0000000000")})
                            Case "BRMAROBU"
                                lon.AddRange({nrdoc.ToString("0000000000"), ba.iban, sum, nrdoc, dataazi.ToString("dd.MM.yyyy"),
                                              Chr(34) & kvp.Value.xpl & Chr(34), beneficiar, iban, "TREZROBU", "", cif, "", cif, "T"})
                        End Select
                        ' Each exported row consumes one document number.
                        nrdoc += 1
                        Dim tlin As String = ""
                        ' Fields are joined with the bank's separator; no value is quoted unless
                        ' quotes were added above.
                        For Each l In lon
                            If tlin <> "" Then tlin &= sep
                            tlin &= l
                        Next
                        lin &= tlin & Environment.NewLine
                    End If
                Next
                Try
                    System.IO.File.WriteAllText(fName, lin)
                Catch ex As Exception
                    Exit Sub
                End Try
                fls.Add(fName)

        End Select
        ' Stores the number reached even when the Select wrote nothing, as for LS.
        myCf.nropfv = nrdoc
    End Sub
    ''' <summary>
    ''' Returns the earliest due date among pls entries as dd.MM.yyyy: a declaration month gives the
    ''' 25th of the next month unless an active myCf.vector item sets another rule, and full dates
    ''' from addsp count as they are.
    ''' </summary>
    Public Function scadenta() As String
        Dim d1 As Date = Nothing
        Dim d2 As Date = Nothing
        For Each kvp In pls
            If kvp.Value.luna.Length = 7 Then
                ' lp is the 25th of the entry's month; d defaults to the 25th of the following
                ' month and d2 keeps the earliest such default.
                Dim lp As New Date(CInt(kvp.Value.luna.Substring(0, 4)), CInt(kvp.Value.luna.Substring(5, 2)), 25)
                Dim d As Date = lp.AddMonths(1)
                If d2 = Nothing Or d < d2 Then d2 = d
                For Each itm In myCf.vector
                    ' Only category-2 items for this obligation whose month range covers the entry
                    ' (an empty luna_stop is open-ended) change d and feed d1.
                    If itm.cat = 2 AndAlso itm.obe = kvp.Value.pl.oblig AndAlso itm.luna_start <= kvp.Value.luna AndAlso (itm.luna_stop >= kvp.Value.luna Or itm.luna_stop = "") Then
                        ' For 130, June and December of one specific year move to the 25th of that
                        ' December and of the next June; other months keep the default.
                        If itm.obe = "130" Then
                            If lp.Month = 6 AndAlso lp.Year = 2021 Then
                                d = New Date(lp.Year, 12, 25)
                            ElseIf lp.Month = 12 AndAlso lp.Year = 2021 Then
                                d = New Date(lp.Year + 1, 6, 25)
                            End If
                        ElseIf {"120", "121"}.Contains(itm.obe) Then
                            ' For 120 and 121 only the December of that same year moves, to the
                            ' 25th of the next June.
                            If lp.Month = 12 AndAlso lp.Year = 2021 Then
                                d = New Date(lp.Year + 1, 6, 25)
                            End If
                        ElseIf {"100", "102", "103", "105", "750"}.Contains(itm.obe) Then
                            ' For 100, 102, 103, 105 and 750: that year's December moves to the
                            ' next June except for 750; otherwise December with ter 12 keeps lp,
                            ' and a quarterly December moves to month ter of the next year, at
                            ' least January.
                            If lp.Month = 12 AndAlso lp.Year = 2021 And itm.obe <> "750" Then
                                d = New Date(lp.Year + 1, 6, 25)
                            ElseIf itm.ter = 12 AndAlso lp.Month = 12 Then  'Norma 50/2019 modif. 171
                                d = lp
                            ElseIf itm.per = 3 AndAlso lp.Month = 12 Then   'Norma 50/2019 modif. 173
                                d = New Date(lp.Year + 1, Math.Max(1, itm.ter), 25)
                            End If
                        ElseIf itm.per = 12 Then
                            ' Yearly periods fall on the 25th of month ter of the next year; a ter
                            ' of 0 or less becomes January.
                            d = New Date(lp.Year + 1, Math.Max(1, itm.ter), 25)
                        ElseIf itm.per = 6 Then
                            If lp.Month = 12 Then
                                d = New Date(lp.Year + 1, Math.Max(1, itm.ter), 25)
                            Else
                                d = New Date(lp.Year, Math.Max(7, itm.ter), 25)
                            End If
                        ElseIf {"412", "432", "441", "451", "457", "458", "459", "461", "464", "469", "471", "472", "473", "474", "480", "481", "482", "483", "484", "486", "487", "602", "611", "619", "622", "623", "624", "625"}.Contains(itm.obe) AndAlso itm.per = 3 Then
                            'tva trimestriala
                            Select Case lp.Month Mod 3
                                ' Quarterly TVA: every month of a quarter lands on the 25th of the
                                ' month after the quarter, so month 1 adds 3, month 2 adds 2 and
                                ' month 3 adds 1, all giving month 4.
                                Case 0
                                    d = lp.AddMonths(1)
                                Case 1
                                    d = lp.AddMonths(3)
                                Case 2
                                    d = lp.AddMonths(2)
                            End Select
                        End If
                        If d1 = Nothing Or d < d1 Then d1 = d
                    End If
                Next
            ElseIf kvp.Value.luna.Length = 10 Then  'daca se forteaza decontul anterior
                ' Ten-character values are exact due dates from addsp and compete directly for the
                ' earliest.
                Dim ld As Date = Date.ParseExact(kvp.Value.luna, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                If d1 = Nothing Or ld < d1 Then d1 = ld
            End If
        Next
        ' With no vector match and no exact date, the earliest default from d2 is used, else the
        ' 25th of the current month.
        If d1 = Nothing Then    'data ver 6.3.8
            If d2 <> Nothing Then
                d1 = d2
            Else
                d1 = New Date(Date.Today.Year, Date.Today.Month, 25)
            End If
        End If
        ' In December with no addsp documents the date moves back four days, then further back
        ' past a weekend; otherwise a weekend date moves forward to Monday. The 25th on a Monday
        ' gives the 21st, a Thursday.
        If d1.Month = 12 AndAlso spvl.Count = 0 Then    'data ver. 6.4.3
            d1 = d1.AddDays(-4)
            Do While d1.DayOfWeek = DayOfWeek.Saturday Or d1.DayOfWeek = DayOfWeek.Sunday
                d1 = d1.AddDays(-1)
            Loop
        Else    'data ver.6.5.1
            Do While d1.DayOfWeek = DayOfWeek.Saturday Or d1.DayOfWeek = DayOfWeek.Sunday
                d1 = d1.AddDays(1)
            Loop
        End If
        ' The date is formatted with the ro-RO culture.
        Return d1.ToString("dd.MM.yyyy", Globalization.CultureInfo.CreateSpecificCulture("ro-RO"))
    End Function
    ''' <summary>
    ''' Spells an amount in Romanian words written together without spaces, so 1234 RON gives
    ''' "unamiedouasutetreizecisipatrulei"; a non-zero fraction is appended as digits plus "bani" or
    ''' "centi", such as ",50bani".
    ''' </summary>
    Public Function num2txt(suma As Decimal, mon As String) As String
        ' After F2 and the comma swap, the text before the comma is the integer part and the rest
        ' the fraction.
        Dim sum As String = suma.ToString("F2").Replace(".", ",")
        Dim bn = ""
        bn = sum.Substring(sum.IndexOf(","))
        If bn = ",00" Then bn = ""
        If bn <> "" Then
            Select Case mon
                Case "RON"
                    bn &= "bani"
                Case Else
                    bn &= "centi"
            End Select
        End If
        Dim ni As Long = Long.Parse(sum.Substring(0, sum.IndexOf(",")))
        ' An integer part of 1 returns a fixed word for the currency and 0 returns "zero", both
        ' without the fraction text.
        If ni = 1 Then
            Select Case mon
                Case "RON"
                    Return "unleu"
                Case Else
                    Return "uneuro"
            End Select
        ElseIf ni = 0 Then
            Return "zero"
        Else
            ' The sign is removed and the digits padded to 12, giving four groups of three read
            ' from the right: c=1 units, 2 thousands, 3 millions, 4 billions.
            Dim rb = ni.ToString.Replace("-", "").PadLeft(12, "0"c)
            Dim sl = ""
            Dim rn = ""
            Dim c As Integer = 1
            Dim rs As String() = {"zero", "un", "doi", "trei", "patru", "cinci", "sase", "sapte", "opt", "noua"}
            Dim st As Integer
            Dim sz As Integer
            Dim su As Integer
            While rb <> ""
                ' Get the last 3 digits
                Dim iu = rb.Substring(rb.Length - 3, 3)
                st = Integer.Parse(iu.Substring(0, 1))
                sz = Integer.Parse(iu.Substring(1, 1))
                su = Integer.Parse(iu.Substring(2, 1))
                sl = ""
                ' A group equal to "001" takes a single fixed word ("unu", "unamie",
                ' "unmilion", "unmiliard") instead of "un" plus the plural.
                If iu = "001" Then
                    Select Case c
                        Case 1
                            sl = "unu"
                        Case 2
                            sl = "unamie"
                        Case 3
                            sl = "unmilion"
                        Case 4
                            sl = "unmiliard"
                    End Select
                Else
                    ' Hundreds digit: 1 and 2 have their own forms, others take the digit word
                    ' plus "sute", and 0 adds nothing.
                    Select Case st
                        Case 1
                            sl &= "unasuta"
                        Case 2
                            sl &= "douasute"
                        Case 0
                            'nu face nimic
                        Case Else
                            sl = sl & rs(st) & "sute"
                    End Select
                    ' Tens digit: 1 forms the teens from the units digit, so "015" gives
                    ' "cincisprezece"; 2 has its own form and others take the digit word plus
                    ' "zeci".
                    Select Case sz
                        Case 1
                            If su = 0 Then
                                sl &= "zece"
                            Else
                                sl = sl & rs(su) & "sprezece"
                            End If
                        Case 2
                            sl &= "douazeci"
                        Case 0
                            'nu face nimic
                        Case Else
                            sl = sl & rs(sz) & "zeci"
                    End Select
                    ' Units join the tens with "si"; in thousands and above, 1 and 2 take the
                    ' forms "una" and "doua", so 21000 gives "douazecisiunamii".
                    If sz <> 1 Then
                        Select Case su
                            Case 0
                                'NU FACE NIMIC
                            Case 1
                                If sz >= 2 Then sl &= "si"
                                If c >= 2 Then
                                    sl &= "una"
                                Else
                                    sl &= "unu"
                                End If
                            Case 2
                                If sz >= 2 Then sl &= "si"
                                If c >= 2 Then
                                    sl &= "doua"
                                Else
                                    sl &= "doi"
                                End If
                            Case Else
                                If sz >= 2 Then sl &= "si"
                                sl &= rs(su)
                        End Select
                    End If
                    ' Empty groups get no scale word, so 1000000 gives "unmilion" with nothing for
                    ' the zero thousands.
                    If sl <> "" Then
                        Select Case c
                            Case 2
                                sl &= "mii"
                            Case 3
                                sl &= "milioane"
                            Case 4
                                sl &= "miliarde"
                        End Select
                    End If
                End If
                ' Each group is put in front of the text built so far, so the highest group ends
                ' up first.
                rn = sl & rn
                c += 1
                rb = rb.Substring(0, rb.Length - 3)
            End While
            ' Negative amounts get a "minus " prefix before the currency word is added.
            If ni < 0 Then rn = "minus " & rn
            Select Case mon
                Case "RON"
                    Return rn & "lei" & bn
                Case Else
                    Return rn & "euro" & bn
            End Select
        End If

    End Function

End Class
