' Turns the text typed into a search RichTextBox into a MongoDB filter for one record list, chosen
' by the first two letters of the control's name, and colours each token it recognises inside the
' box. The constructor does all the work in a fixed order of regex passes over a working copy of
' the text: quoted key="value" pairs, res/rep names, quoted phrases, type and period codes,
' keyword flags, months and years, digit runs accepted by pr.verif_cif or pr.verif_nui, UIT codes
' and PJ/PF. Each pass cuts its matches out so later passes cannot read them again, and whatever
' is left becomes loose free-text terms. A final Select Case turns the collected lists and flags
' into one FilterDefinition stored in the myFilters field for that box, ANDing clauses and ORing
' the alternatives inside a clause. The res/rep name cache myress is reloaded only when the box
' differs from the one last loaded, and the ttm timer is restarted at the very end.
Imports System.Globalization
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports ExcelLibrary
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports MailKit
Imports MailKit.Net.Imap
Imports MimeKit
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports ixvebex.proces

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Partial Public Class tbfilters
        ''' <summary>
        ''' Keyed by document field name, each entry holding a list of oDtiv ranges with vstart,
        ''' vstop and eq. Every branch of the final Select Case except "fi" reads it and turns each
        ''' range into a Gte vstart / Lt vstop clause, negated when eq is False. It is an instance
        ''' field, so it starts empty for each new tbfilters.
        ''' </summary>
        Public dtiv As New Dictionary(Of String, List(Of oDtiv))

        ''' <summary>
        ''' Everything runs inside the constructor, so building a new tbfilters is how a search is
        ''' re-parsed. The box passed in is both read and recoloured; its caret and selection are
        ''' saved first and put back before the filters are built. The result is not returned but
        ''' written to the myFilters field matching the box's two-letter prefix.
        ''' </summary>
        Public Sub New(ByRef rtb As RichTextBox)
            tb = rtb
            ' Per-search accumulators: wcui holds numeric ids, wtip/wper hold codes with an
            ' optional period, wluna holds month ranges, wamef holds accepted digit strings, wtxt
            ' holds free-text terms and wfld holds explicit field conditions. The Boolean and
            ' Integer flags come from keyword phrases. The *_err integers stay 0 when no error
            ' wording is given, become 1 for "eroare"/"erori" and become 2 for the "fara/fără
            ' erori" form.
            Dim wcui As New List(Of Long)
            Dim wtip As New List(Of oTipv)
            Dim wper As New List(Of oTipv)
            Dim wluna As New List(Of oLuiv)
            Dim wamef As New List(Of String)
            Dim wtxt As New List(Of oTxtf)
            Dim wfld As New List(Of oFld)
            Dim permact As String = ""
            Dim nificp As Boolean = False
            Dim pers_j As Boolean = False
            Dim pers_f As Boolean = False
            Dim plati_i As Boolean = False
            Dim plati_e As Boolean = False
            Dim plati_rmb As Boolean = False
            Dim plati_gen As Boolean = False
            Dim email_plati As Boolean = False
            Dim email_err As Integer = 0
            Dim sms_plati As Boolean = False
            Dim sms_err As Integer = 0
            Dim email_send As Boolean = False
            Dim email_nosend As Boolean = False
            Dim email_send_err As Integer = 0
            ' The placeholder text is treated as an empty query, so an untouched box produces the
            ' default filter for its list.
            Dim txt As String = tb.Text
            If txt = "Caută..." Then txt = ""
            ' wtxt0 keeps the untouched text for the key="value" pass. txt is consumed step by
            ' step: each later pass removes what it recognised, so the final free-text pass only
            ' sees leftovers.
            Dim wtxt0 As String = txt
            ' The two-letter prefix of the control name ("de", "fa", "tr", "sp", "ac", "fi", "em",
            ' "et", "lg") selects both the key mapping and the filter branch. A control whose name
            ' is shorter than two characters makes Substring throw.
            ttb = tb.Name.Substring(0, 2)
            Dim pst As Integer = tb.SelectionStart
            Dim plen As Integer = tb.SelectionLength
            ' myfsearch remembers the last query per box prefix, overwritten on every call even
            ' when the query is empty.
            If Not myfsearch.ContainsKey(ttb) Then
                myfsearch.Add(ttb, "")
            End If
            myfsearch(ttb) = txt
            ' The whole text is reset to black on a transparent background before the passes below
            ' colour individual tokens. Without this, colours from an earlier parse would stay on
            ' text that no longer matches.
            If txt <> "" Then
                tb.SelectAll()
                tb.SelectionColor = Color.Black
                tb.SelectionBackColor = Color.Transparent
            End If
            ' Matches key, operator and a double-quoted value, such as nume!="abc". The lazy key
            ' group stops at the first operator that is followed by a quote, so nume=-"x" yields
            ' key nume with operator "=-": the "=" alternative fails because "-" is not a quote,
            ' and the regex then backtracks to "=-".
            Dim re As New Regex("([^\s]+?)(=|#|!=|=-|<>)""([^""]*)""")
            Dim fld As Match = re.Match(wtxt0)
            Do While fld.Success
                Dim key As String = fld.Groups(1).Value.ToString.ToLower
                Dim val As Object = fld.Groups(3).Value.ToString.Trim
                Dim cmp As String = ""
                Dim typ As String = "S"
                ' Only a plain "=" means match. "#", "!=", "=-" and "<>" all set eq to False,
                ' which later wraps the field's clause in Filter.Not.
                eq = (fld.Groups(2).Value.ToString = "=")
                ' Maps the user-facing key to the document field (cmp) and value type (typ): S is
                ' text, L is Long, D is date, B is Boolean, V is a vars entry. A key not listed
                ' for the current box leaves cmp empty, so no condition is added, but the token is
                ' still cut from txt below. "fi" is the exception, because its Case Else turns any
                ' other key into a V lookup.
                Select Case ttb
                    Case "de"
                        Select Case key
                            Case "nume" : cmp = "firma"
                            Case "luna" : cmp = "luna"
                            Case "tip" : cmp = "tip"
                            Case "stare" : cmp = "stare_text"
                            Case "data" : cmp = "recip_data" : typ = "D"
                            Case "index" : cmp = "recip_id" : typ = "L"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "fa"
                        Select Case key
                            Case "nume" : cmp = "firma"
                            Case "cif_spv" : cmp = "cui" : typ = "L"
                            Case "furnizor" : cmp = "firma_f"
                            Case "cif_fu" : cmp = "cui_f" : typ = "L"
                            Case "cumpărător", "cumparator" : cmp = "firma_c"
                            Case "cif_cu" : cmp = "cui_c" : typ = "L"
                            Case "livrare" : cmp = "firma_l"
                            Case "contract" : cmp = "fact_ctr"
                            Case "comandă", "comanda" : cmp = "fact_ord"
                            Case "nrfact" : cmp = "fact_id"
                            Case "datafact" : cmp = "fact_data" : typ = "D"
                            Case "aviz" : cmp = "aviz_id"
                            Case "stare" : cmp = "stare_text"
                            Case "id_încărcare", "id_incarcare" : cmp = "recip_id" : typ = "L"
                            Case "id_descărcare", "id_descarcare" : cmp = "mesaj_id" : typ = "L"
                            Case "data" : cmp = "recip_data" : typ = "D"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "tr"
                        Select Case key
                            Case "nume" : cmp = "firma"
                            Case "cif_spv" : cmp = "cui" : typ = "L"
                            Case "partener" : cmp = "firma_p"
                            Case "transportator" : cmp = "firma_t"
                            Case "tipop" : cmp = "tr_tipop"
                                ' The typed text is looked up among the values of pr.tran_tipop,
                                ' and the matching integer key becomes the Long value to compare.
                                ' When no value matches, val stays "0", so the filter becomes
                                ' tr_tipop = 0 instead of being dropped.
                                Dim ovl As Object = val
                                val = "0" : typ = "L"
                                For Each kp As KeyValuePair(Of Integer, String) In pr.tran_tipop
                                    If kp.Value = ovl Then val = kp.Key.ToString : Exit For
                                Next
                            Case "vehicul" : cmp = "vehicul"
                            Case "datatr" : cmp = "tr_data" : typ = "D"
                            Case "ref" : cmp = "tr_ref"
                            Case "uit" : cmp = "recip_uit"
                            Case "stare" : cmp = "stare_text"
                            Case "index" : cmp = "recip_id" : typ = "L"
                            Case "data" : cmp = "recip_data" : typ = "D"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "sp"
                        Select Case key
                            Case "nume" : cmp = "firma"
                            Case "tip" : cmp = "tip"
                            Case "detalii" : cmp = "detalii"
                            Case "stare" : cmp = "stare_text"
                            Case "data" : cmp = "data" : typ = "D"
                            Case "descarcat", "descărcat" : cmp = "descarcat" : typ = "D"
                            Case "index" : cmp = "anafId" : typ = "L"
                            Case "solicitare" : cmp = "solicitare"
                            Case "solicitat" : cmp = "solicitat" : typ = "D"
                            Case "întrebare", "intrebare" : cmp = "intrebare"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "ac"
                        Select Case key
                            Case "nume" : cmp = "firma"
                            Case "contract" : cmp = "contract"
                            Case "activitate" : cmp = "activitate"
                            Case "initiata", "inițiată" : cmp = "data_init" : typ = "D"
                            Case "finalizata", "finalizată" : cmp = "data_final" : typ = "D"
                            Case "responsabil" : cmp = "res"
                            Case "stare" : cmp = "stare_text"
                            Case "furnizor" : cmp = "furnizor" : typ = "L"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "fi"
                        Select Case key
                            Case "nume" : cmp = "firma"
                            Case "alias" : cmp = "ali"
                            Case "reg.comerț", "reg.comert" : cmp = "regcom"
                            Case "adresa" : cmp = "adresa"
                            Case "certificat" : cmp = "cert"
                            Case "obs" : cmp = "obs"
                            Case "responsabil" : cmp = "res"
                            Case "grupa" : cmp = "grupa"
                            Case "trez" : cmp = "trez"
                            Case "caen" : cmp = "caen" : typ = "L"
                            Case "email" : cmp = "email"
                            Case "tel" : cmp = "tel"
                            Case "reprezentant" : cmp = "rep"
                            ' These five keys use the key itself as the field name and are
                            ' compared as Booleans; see the B case below for how the value text is
                            ' read.
                            Case "spv", "efa", "etr", "epl", "stp" : cmp = key : typ = "B"
                            Case "user" : cmp = "usn"
                            ' Any other key in the "fi" box becomes a V condition. It is later
                            ' matched against the "vars" array, with k equal to the upper-cased
                            ' key and v holding the value.
                            Case Else : cmp = key : typ = "V"
                        End Select
                    Case "em"
                        Select Case key
                            Case "data" : cmp = "data" : typ = "D"
                            Case "expeditor" : cmp = "expe"
                            Case "destinatar" : cmp = "dest"
                            Case "nume" : cmp = "firma"
                            Case "stare" : cmp = "stare_text"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "et"
                        Select Case key
                            Case "data" : cmp = "data" : typ = "D"
                            Case "expeditor" : cmp = "expe"
                            Case "destinatar" : cmp = "dest"
                            Case "nume" : cmp = "firma"
                            Case "tip" : cmp = "tip"
                            Case "stare" : cmp = "stare_text"
                            Case "user" : cmp = "usn"
                        End Select
                    Case "lg"
                        Select Case key
                            Case "data" : cmp = "data" : typ = "D"
                            Case "categorie" : cmp = "cat"
                            Case "descriere" : cmp = "des"
                            Case "user" : cmp = "usn"
                        End Select
                End Select
                ' The typed value is normalised according to typ before any condition is stored.
                ' The S and V types keep the trimmed text as it is.
                Select Case typ
                    Case "B"
                        ' B values: an empty string, "0" or "nu" give False, and anything else
                        ' gives True. So spv="da" and spv="x" both filter spv = True.
                        val = Not (val = "" Or val = "0" Or val = "nu")
                    Case "L"
                        ' An empty Long value is read as 0, except for caen, where the empty
                        ' string is kept and handled later in the "fi" branch. Any non-digit
                        ' character, for example index="12a", clears cmp, so the condition is
                        ' silently dropped while the token is still removed from txt.
                        If val = "" AndAlso cmp <> "caen" Then val = "0"
                        If Regex.IsMatch(val, "[^\d]") Then cmp = ""
                    Case "D"
                        ' An empty date skips the colouring and dateqq steps below and stores
                        ' Date.MinValue as an equality condition on the field.
                        If val = "" Then val = Date.MinValue : GoTo xit2
                        ' A non-empty date is coloured here, because cmp is cleared two lines
                        ' below and the colouring after xit2 would then skip it. The raw quoted
                        ' value and the field name go to dateqq, and no oFld is added for it.
                        If tb.Find(fld.Groups(0).Value) <> -1 Then tb.SelectionColor = If(eq, Color.SteelBlue, Color.IndianRed)
                        Dim cfdata As String = fld.Groups(3).Value
                        dateqq(cfdata, cmp)
                        cmp = ""
                End Select
xit2:
                ' Reached by every match. Only conditions that survived the mapping and type
                ' checks are stored, and each keeps its own eq flag.
                If cmp <> "" Then wfld.Add(New oFld With {.key = cmp, .val = val, .typ = typ, .eq = eq})
                ' Replace removes every copy of the matched text, so a pair typed twice is cut
                ' from txt in one go even though NextMatch will still visit the second copy of it
                ' in wtxt0.
                txt = txt.Replace(fld.Groups(0).Value, "")
                If cmp <> "" AndAlso tb.Find(fld.Groups(0).Value) <> -1 Then
                    tb.SelectionColor = If(eq, Color.SteelBlue, Color.IndianRed)
                End If
                fld = fld.NextMatch()
            Loop
            ' The res/rep name cache is rebuilt only when the box prefix differs from mytp and a
            ' database handle exists. Repeated searches in the same box reuse it. A null pr.db
            ' leaves whatever myress held before.
            If ttb <> mytp AndAlso Not IsNothing(pr.db) Then
                myress.Clear()
                ' Only active "cf" documents are read, sorted by firma, so each id list below
                ' keeps that order.
                Dim lr = pr.db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("activa", True)).Sort(Builders(Of oCf).Sort.Ascending("firma")).ToList
                For Each cf In lr
                    ' Each non-empty res and rep name maps to the _id values of the documents that
                    ' carry it. A document whose res and rep are the same name contributes its _id
                    ' twice to that name's list.
                    If cf.res <> "" Then
                        If Not myress.ContainsKey(cf.res) Then myress.Add(cf.res, New List(Of Long))
                        myress(cf.res).Add(cf._id)
                    End If
                    If cf.rep <> "" Then
                        If Not myress.ContainsKey(cf.rep) Then myress.Add(cf.rep, New List(Of Long))
                        myress(cf.rep).Add(cf._id)
                    End If
                Next
                mytp = ttb
            End If
            For Each kvr In myress
                ' A cached name must appear as a whole word (\b on both sides). When it does, all
                ' of its ids are added as alternatives and the name is cut from txt. The name is
                ' escaped so that dots or brackets in it are matched literally.
                re = New Regex("\b(" & Regex.Escape(kvr.Key) & ")\b")
                Dim l As Match = re.Match(txt)
                If l.Success Then
                    wcui.AddRange(kvr.Value)
                    txt = txt.Replace(kvr.Key, "")
                    If tb.Find(kvr.Key) <> -1 Then tb.SelectionColor = Color.Magenta
                End If
            Next
            ' A quoted phrase with an optional operator becomes one free-text term. No operator or
            ' "=" includes the term, while "-", "#", "!=", "=-" and "<>" exclude it. For example
            ' -"abc def" adds the term abc def with eq False. The quotes are stripped and blank
            ' phrases are ignored.
            re = New Regex("(=|#|!=|=-|-|<>)?(""[^""]+"")")
            Dim txtf As Match = re.Match(txt)
            Do While txtf.Success
                eq = (txtf.Groups(1).Value = "=" Or txtf.Groups(1).Value = "")
                Dim gtxt As String = txtf.Groups(2).Value.Replace("""", "").Trim
                If gtxt.Length > 0 Then wtxt.Add(New oTxtf With {.txt = gtxt, .eq = eq})
                txt = txt.Replace(txtf.Groups(0).Value, "")
                If tb.Find(txtf.Groups(0).Value) <> -1 Then
                    tb.SelectionColor = If(eq, Color.Black, Color.IndianRed)
                End If
                txtf = txtf.NextMatch()
            Loop
            ' The shared eq flag is reset so the passes below, which never set it, do not inherit
            ' the last phrase's operator.
            eq = True
            If {"fi"}.Contains(ttb) Then
                ' In the "fi" box a code is one letter from the set, 1–4 digits and an optional
                ' G/N/T, or one of AMEF, DAC6, S, SFI. An optional -L/-T/-S/-A suffix gives per =
                ' 1, 3, 6 or 12. For example d300-t is stored as tip D300 with per 3. Without a
                ' suffix per stays 0, and no period condition is applied later.
                Dim tip As New Regex("\b([ABCDFLNRSZ]{1}\d{1,4}[GNT]?|AMEF|DAC6|S|SFI)(-[ALST])?\b", RegexOptions.IgnoreCase)
                Dim tx As Match = tip.Match(txt)
                Do While tx.Success
                    Dim fpr As Integer = 0
                    Select Case tx.Groups(2).Value.Replace("-", "").ToUpper
                        Case "L" : fpr = 1
                        Case "T" : fpr = 3
                        Case "S" : fpr = 6
                        Case "A" : fpr = 12
                    End Select
                    wtip.Add(New oTipv With {.tip = tx.Groups(1).Value.ToUpper, .per = fpr})
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.SteelBlue
                    End If
                    tx = tx.NextMatch()
                Loop
                ' Three-digit codes count only when pr.trez_obl has them as a key, with the same
                ' period suffixes as above. An unknown three-digit number is left in txt, so the
                ' digit-run pass further down may still pick it up.
                tip = New Regex("\b(\d{3})(-[ALST])?\b")
                tx = tip.Match(txt)
                Do While tx.Success
                    If pr.trez_obl.ContainsKey(tx.Groups(1).Value) Then
                        Dim fpr As Integer = 0
                        Select Case tx.Groups(2).Value.Replace("-", "").ToUpper
                            Case "L" : fpr = 1
                            Case "T" : fpr = 3
                            Case "S" : fpr = 6
                            Case "A" : fpr = 12
                        End Select
                        wper.Add(New oTipv With {.tip = tx.Groups(1).Value, .per = fpr})
                        txt = txt.Replace(tx.Groups(0).Value, "")
                        If tb.Find(tx.Groups(0).Value) <> -1 Then
                            tb.SelectionColor = Color.DodgerBlue
                        End If
                    End If
                    tx = tx.NextMatch()
                Loop
            End If
            'ceva/de
            If {"de"}.Contains(ttb) Then
                ' The "de" box uses the same code shapes plus an optional trailing R and no period
                ' suffix. The R is kept in the code and split off when the filter is built, for
                ' example D300R.
                Dim tip As New Regex("\b([ABCDFLNRSZ]{1}\d{1,4}[GNT]?R?|AMEF|DAC6|S|SFI)\b", RegexOptions.IgnoreCase)
                Dim tx As Match = tip.Match(txt)
                Do While tx.Success
                    wtip.Add(New oTipv With {.tip = tx.Groups(1).Value.ToUpper})
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.SteelBlue
                    End If
                    tx = tx.NextMatch()
                Loop
                ' In "de", a three-digit code found in pr.trez_obl is stored without a period.
                ' Unknown ones stay in txt just as in the "fi" pass.
                tip = New Regex("\b(\d{3})\b")
                tx = tip.Match(txt)
                Do While tx.Success
                    If pr.trez_obl.ContainsKey(tx.Groups(1).Value) Then
                        wper.Add(New oTipv With {.tip = tx.Groups(1).Value})
                        txt = txt.Replace(tx.Groups(0).Value, "")
                        If tb.Find(tx.Groups(0).Value) <> -1 Then
                            tb.SelectionColor = Color.DodgerBlue
                        End If
                    End If
                    tx = tx.NextMatch()
                Loop
            End If
            'ceva/de/sp
            If {"de", "sp"}.Contains(ttb) Then
                ' Matches "plati"/"plăți" followed by one or more of the listed words, with \s
                ' allowed as a repeat item between them, so a whole phrase such as "plati email
                ' fara erori" is one match. Flags are then set by substring tests on the
                ' lower-cased match.
                Dim fpr As New Regex("(plati|plăți)(inexistente|existente|generate|ramburs|(email|sms)((\sfara|\sfără)?(\seroare|\serori))?|\s)+", RegexOptions.IgnoreCase)
                Dim tx As Match = fpr.Match(txt)
                Do While tx.Success
                    Dim fpr2 As String = tx.Groups(0).Value.ToLower
                    If fpr2.Contains("inexistente") Then plati_i = True
                    ' The leading space keeps "inexistente" from also setting plati_e. Because the
                    ' phrase must start with "plati", "existente" is always preceded by a space or
                    ' by another word.
                    If fpr2.Contains(" existente") Then plati_e = True
                    If fpr2.Contains("generate") Then plati_gen = True
                    If fpr2.Contains("ramburs") Then plati_rmb = True
                    If fpr2.Contains("email") Then email_plati = True
                    ' The "fara erori" test runs second and overwrites the value. So "email erori"
                    ' gives 1 and "email fara erori" gives 2, because the latter does not contain
                    ' the substring "email ero". The same pattern is used for sms on the next
                    ' lines.
                    If fpr2.Contains("email ero") Then email_err = 1
                    If fpr2.Contains("email fara ero") Or fpr2.Contains("email fără ero") Then email_err = 2
                    If fpr2.Contains("sms") Then sms_plati = True
                    If fpr2.Contains("sms ero") Then sms_err = 1
                    If fpr2.Contains("sms fara ero") Or fpr2.Contains("sms fără ero") Then sms_err = 2
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.LimeGreen
                    End If
                    tx = tx.NextMatch()
                Loop
            End If
            If {"de", "fa", "tr", "sp", "ac"}.Contains(ttb) Then
                ' "trimis email" and "fara/fără email", each optionally followed by "erori" or
                ' "fara erori", set the send flags. For example "trimis email erori" sets
                ' email_send and email_send_err = 1. Each box maps these flags onto its own
                ' email_*_id and email_*_stare fields.
                Dim email As New Regex("(trimis|fara|fără)\semail((\sfara|\sfără)?(\seroare|\serori))?", RegexOptions.IgnoreCase)
                Dim tx As Match = email.Match(txt)
                Do While tx.Success
                    Dim email2 As String = tx.Groups(0).Value.ToLower
                    If email2.Contains("trimis") Then email_send = True
                    If email2.Contains("fara email") Or email2.Contains("fără email") Then email_nosend = True
                    If email2.Contains("email ero") Then email_send_err = 1
                    If email2.Contains("email fara ero") Or email2.Contains("email fără ero") Then email_send_err = 2
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.LimeGreen
                    End If
                    tx = tx.NextMatch()
                Loop
                ' "ascund" or "ascunde" anywhere in the text, with no word boundaries, sets
                ' nificp. In most boxes that re-adds the hide ≠ true clause even when other
                ' criteria are present.
                Dim fpr As New Regex("(ascunde?)", RegexOptions.IgnoreCase)
                tx = fpr.Match(txt)
                Do While tx.Success
                    Dim fpr2 As String = tx.Groups(1).Value
                    nificp = True
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.LimeGreen
                    End If
                    tx = tx.NextMatch()
                Loop
            End If
            'ceva/fa
            If {"fa"}.Contains(ttb) Then
                ' Runs after the email pass above, so "trimis email" has already been removed and
                ' only a standalone "trimis/trimise" or "primit/primite" reaches here. The last
                ' such word wins, setting permact to "T" or "P".
                Dim ntr As New Regex("\b(trimis|trimise|primit|primite)\b", RegexOptions.IgnoreCase)
                Dim tx As Match = ntr.Match(txt)
                Do While tx.Success
                    Dim ntr2 As String = tx.Groups(1).Value.ToLower
                    Select Case ntr2
                        Case "trimis", "trimise" : permact = "T"
                        Case "primit", "primite" : permact = "P"
                    End Select
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.LimeGreen
                    End If
                    tx = tx.NextMatch()
                Loop
            End If
            ' The remaining text goes to dateqq with an empty field argument. This comes after all
            ' keyword passes, so keyword text has already been removed from what it receives.
            Dim sideup As String = ""
            dateqq(txt, sideup)
            'ceva/de
            If {"de"}.Contains(ttb) Then
                ' Month ranges in yyyy.MM - yyyy.MM form, with spaces allowed around the dash.
                ' Ranges are read before single months: the single-month pass would otherwise take
                ' each end as a separate month.
                Dim dper As New Regex("(20\d{2}\.(?:0[1-9]|1[0-2]))\s*\-\s*(20\d{2}\.(?:0[1-9]|1[0-2]))")
                Dim tx As Match = dper.Match(txt)
                Do While tx.Success
                    Dim ustart As String = tx.Groups(1).Value
                    Dim ustop As String = tx.Groups(2).Value
                    ' Plain string comparison is enough because both ends have the same fixed
                    ' yyyy.MM width. A reversed range such as Y.05 - Y.02 is swapped to Y.02 …
                    ' Y.05.
                    If ustart > ustop Then
                        Dim tp As String = ustart : ustart = ustop : ustop = tp
                    End If
                    wluna.Add(New oLuiv With {.ustart = ustart, .ustop = ustop})
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkOrange
                    End If
                    tx = tx.NextMatch()
                Loop
                ' A lone month is stored as a range whose start and end are the same month.
                dper = New Regex("(20\d{2}\.(?:0[1-9]|1[0-2]))")
                tx = dper.Match(txt)
                Do While tx.Success
                    Dim ux As String = tx.Groups(1).Value
                    wluna.Add(New oLuiv With {.ustart = ux, .ustop = ux})
                    txt = txt.Replace(ux, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkOrange
                    End If
                    tx = tx.NextMatch()
                Loop
                ' A quarter such as Y.t2 becomes months (2×3−2)=04 to 2×3=06, formatted with two
                ' digits. t1 gives 01–03 and t4 gives 10–12.
                dper = New Regex("(20\d{2})\.t([1-4])", RegexOptions.IgnoreCase)
                tx = dper.Match(txt)
                Do While tx.Success
                    Dim ustart As String = tx.Groups(1).Value & "." & (Integer.Parse(tx.Groups(2).Value) * 3 - 2).ToString("D2")
                    Dim ustop As String = tx.Groups(1).Value & "." & (Integer.Parse(tx.Groups(2).Value) * 3).ToString("D2")
                    wluna.Add(New oLuiv With {.ustart = ustart, .ustop = ustop})
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkOrange
                    End If
                    tx = tx.NextMatch()
                Loop
                ' A bare year covers .01 to .12. This pass runs last because \b also matches
                ' between a year and the dot of a month token, so an earlier run would take the
                ' year out of Y.05.
                dper = New Regex("\b(20\d{2})\b", RegexOptions.IgnoreCase)
                tx = dper.Match(txt)
                Do While tx.Success
                    Dim ustart As String = tx.Groups(1).Value & ".01"
                    Dim ustop As String = tx.Groups(1).Value & ".12"
                    wluna.Add(New oLuiv With {.ustart = ustart, .ustop = ustop})
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkOrange
                    End If
                    tx = tx.NextMatch()
                Loop
            End If
            ' For "fa" and "tr", months become real date bounds on fact_data or tr_data instead of
            ' luna strings. field, vstart and vstop must all be set before each dtivadd call,
            ' which takes no arguments.
            If {"fa", "tr"}.Contains(ttb) Then
                Select Case ttb
                    Case "fa" : field = "fact_data"
                    Case "tr" : field = "tr_data"
                End Select
                Dim dper As New Regex("(20\d{2}\.(?:0[1-9]|1[0-2]))\s*\-\s*(20\d{2}\.(?:0[1-9]|1[0-2]))")
                Dim tx As Match = dper.Match(txt)
                Do While tx.Success
                    vstart = Date.ParseExact(tx.Groups(1).Value & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
                    ' The end bound is the first day of the month after the last month, minus one
                    ' second. So a range ending in month M stops at 23:59:59 on M's last day,
                    ' whatever the month length.
                    vstop = Date.ParseExact(tx.Groups(2).Value & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture).AddMonths(1).AddSeconds(-1)
                    dtivadd()
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkOrange
                    End If
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    tx = tx.NextMatch()
                Loop
                dper = New Regex("(20\d{2}\.(?:0[1-9]|1[0-2]))")
                tx = dper.Match(txt)
                Do While tx.Success
                    vstart = Date.ParseExact(tx.Groups(1).Value & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture)
                    ' A single month uses the same start and end month, giving the whole month
                    ' from 00:00:00 on day 1 to the last second of its final day.
                    vstop = Date.ParseExact(tx.Groups(1).Value & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture).AddMonths(1).AddSeconds(-1)
                    dtivadd()
                    If tb.Find(tx.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.DarkOrange
                    End If
                    txt = txt.Replace(tx.Groups(0).Value, "")
                    tx = tx.NextMatch()
                Loop
            End If
            ' An optional "RO" and 2–13 digits, with no word boundaries, so longer digit runs are
            ' cut into pieces of at most 13. Only pieces for which pr.verif_cif returns True are
            ' kept as numbers and removed together with any "RO". Rejected pieces stay in txt for
            ' the next passes.
            re = New Regex("(?:RO)?(\d{2,13})")
            Dim cif As Match = re.Match(txt)
            Do While cif.Success
                Dim Fcif As String = cif.Groups(1).Value
                If pr.verif_cif(Fcif) Then
                    wcui.Add(CLng(Fcif))
                    txt = txt.Replace(cif.Groups(0).Value, "")
                    If tb.Find(cif.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.Magenta
                    End If
                End If
                cif = cif.NextMatch()
            Loop
            If {"de", "fi", "em", "lg"}.Contains(ttb) Then
                ' Ten digits not starting with 0, optionally followed by _dddd_dddd, kept only
                ' when pr.verif_nui returns True. This runs after the previous pass, so a digit
                ' run already accepted there never reaches it. The kept values contain only digits
                ' and underscores.
                re = New Regex("([1-9]\d{9}(?:_\d{4}_\d{4})?)")
                Dim amef As Match = re.Match(txt)
                Do While amef.Success
                    Dim Fnui As String = amef.Groups(1).Value
                    If pr.verif_nui(Fnui) Then
                        wamef.Add(Fnui)
                        txt = txt.Replace(Fnui, "")
                        If tb.Find(amef.Groups(0).Value) <> -1 Then
                            tb.SelectionColor = Color.Green
                        End If
                    End If
                    amef = amef.NextMatch()
                Loop
            End If
            'ceva/tr
            If {"tr"}.Contains(ttb) Then
                ' Fourteen digits or upper-case letters followed by two digits become a recip_uit
                ' condition. Its typ "s" is neither L nor D, so the "tr" branch turns it into a
                ' case-insensitive regex match.
                re = New Regex("([\dA-Z]{14}\d{2})")
                Dim uit As Match = re.Match(txt)
                Do While uit.Success
                    Dim Fuit As String = uit.Groups(1).Value
                    wfld.Add(New oFld With {.key = "recip_uit", .val = Fuit, .typ = "s"})
                    txt = txt.Replace(Fuit, "")
                    If tb.Find(uit.Groups(0).Value) <> -1 Then
                        tb.SelectionColor = Color.Green
                    End If
                    uit = uit.NextMatch()
                Loop
            End If
            ' PJ and PF are matched case-sensitively as whole words. Giving both sets both flags,
            ' whose cui clauses then exclude each other.
            re = New Regex("\b(PJ|PF)\b")
            Dim tert As Match = re.Match(txt)
            Do While tert.Success
                Dim nup As String = tert.Groups(1).Value
                Select Case nup
                    Case "PJ" : pers_j = True
                    Case "PF" : pers_f = True
                End Select
                txt = txt.Replace(nup, "")
                If tb.Find(tert.Groups(0).Value) <> -1 Then
                    tb.SelectionColor = Color.DarkMagenta
                End If
                tert = tert.NextMatch()
            Loop
            ' Last pass over the leftovers: each whitespace-separated token, with an optional
            ' leading operator, becomes a free-text term. Characters other than letters, digits,
            ' underscore, hyphen, dot, @ and space are stripped, so a token made only of
            ' punctuation adds nothing. Tokens are not removed from txt here.
            re = New Regex("(=|#|!=|=-|-|<>)?(\S+)")
            Dim nscf As Match = re.Match(txt)
            Do While nscf.Success
                eq = (nscf.Groups(1).Value = "=" Or nscf.Groups(1).Value = "")
                Dim gtxt As String = Regex.Replace(nscf.Groups(2).Value, "[^\w\-\.\@ ]", "").Trim
                If gtxt.Length > 0 Then wtxt.Add(New oTxtf With {.txt = gtxt, .eq = eq})
                If tb.Find(nscf.Groups(0).Value) <> -1 Then
                    tb.SelectionColor = If(eq, Color.Black, Color.IndianRed)
                End If
                nscf = nscf.NextMatch()
            Loop
            eq = True
            ' The colouring above moved the selection with Find and SelectAll. Restoring the saved
            ' start and length puts the user's caret back where it was typed.
            tb.DeselectAll()
            tb.SelectionStart = pst
            tb.SelectionLength = plen
            'alte filtre
            Select Case ttb
                Case "de"
                    Dim whr As New List(Of FilterDefinition(Of oDe))

                    ' When nothing was recognised at all, the only clause is hide ≠ true. Once any
                    ' criterion is present, hidden records are excluded only if the "ascunde" flag
                    ' was given.
                    If wcui.Count + dtiv.Count + wluna.Count + wtip.Count + wper.Count + wamef.Count + wtxt.Count + wfld.Count = 0 And Not nificp And Not pers_f And Not pers_j And Not plati_e And Not plati_i And Not plati_gen And Not plati_rmb And Not email_plati And Not sms_plati And Not email_send And Not email_nosend Then
                        whr.Add(Builders(Of oDe).Filter.Ne("hide", True))
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oDe))
                        If nificp Then whr.Add(Builders(Of oDe).Filter.Ne("hide", True))
                        ' PF keeps records with cui ≥ 1000000000000 and PJ keeps those below it.
                        ' The single-argument Or adds nothing beyond its inner clause.
                        If pers_f Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Lt("cui", 1000000000000)))
                        ' Existing payments: some plati.val above 0, pl_data before the fixed
                        ' cutoff date, and both email_pl_id and sms_pl_id equal to pr.Object0.
                        ' Generated payments need pl_data after that cutoff with the same two id
                        ' conditions.
                        If plati_e Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Gt(Of Long)("plati.val", 0), Builders(Of oDe).Filter.Lt("pl_data", #1/1/2011#), Builders(Of oDe).Filter.Eq("email_pl_id", pr.Object0), Builders(Of oDe).Filter.Eq("sms_pl_id", pr.Object0))))
                        If plati_i Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Size("plati", 0)))
                        If plati_rmb Then whr.Add(Builders(Of oDe).Filter.Eq("plati.buget", "TVA_RMB"))
                        If plati_gen Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Gt("pl_data", #1/1/2011#), Builders(Of oDe).Filter.Eq("email_pl_id", pr.Object0), Builders(Of oDe).Filter.Eq("sms_pl_id", pr.Object0))))
                        ' email_pl_id, sms_pl_id and email_de_id are compared with pr.Object0: Gt
                        ' for "sent" flags and Eq for "fara email". The *_stare fields are
                        ' compared with the 1/2 error code set by the keyword passes.
                        If email_plati Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Gt("email_pl_id", pr.Object0)))
                        If email_err > 0 Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq("email_pl_stare", email_err)))
                        If sms_plati Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Gt("sms_pl_id", pr.Object0)))
                        If sms_err > 0 Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq("sms_pl_stare", sms_err)))
                        If email_send Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Gt("email_de_id", pr.Object0)))
                        If email_nosend Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq("email_de_id", pr.Object0)))
                        If email_send_err > 0 Then whr.Add(Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq("email_de_stare", email_send_err)))
                        ' The ids from myress names and from the digit-run pass are alternatives.
                        ' A record matches if its cui equals any of them.
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oDe).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oDe).Filter.Or(wxc))
                        End If
                        ' Ranges that share a field name are ANDed, and each excluded range is
                        ' wrapped in Not. Each field name adds its own clause, after wxc is
                        ' cleared.
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oDe) = Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oDe).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oDe).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oDe).Filter.And(wxc))
                            Next
                        End If
                        If wluna.Count > 0 Then
                            wxc.Clear()
                            ' Month ranges are inclusive string comparisons on luna, and any one
                            ' range is enough, since they are ORed.
                            For Each kvr In wluna : wxc.Add(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Gte("luna", kvr.ustart), Builders(Of oDe).Filter.Lte("luna", kvr.ustop))) : Next
                            whr.Add(Builders(Of oDe).Filter.Or(wxc))
                        End If
                        If wper.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wper : wxc.Add(Builders(Of oDe).Filter.Eq("plati.oblig", kvr.tip)) : Next
                            whr.Add(Builders(Of oDe).Filter.Or(wxc))
                        End If
                        If wtip.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtip
                                ' A trailing R asks for rect = true with the code minus its last
                                ' letter. D300R matches tip D300 with rect set.
                                If kvr.tip.EndsWith("R") Then
                                    wxc.Add(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Eq("rect", True), Builders(Of oDe).Filter.Eq("tip", kvr.tip.Substring(0, kvr.tip.Length - 1))))
                                Else
                                    If kvr.tip = "AMEF" Then
                                        ' Three codes expand to wider matches: AMEF becomes a
                                        ' fixed pair of tip values, and S and SFI become anchored
                                        ' case-insensitive prefix regexes. Every other code is an
                                        ' exact tip match.
                                        wxc.Add(Builders(Of oDe).Filter.In("tip", New String() {"A4200", "F4109"}))
                                    ElseIf kvr.tip = "S" Then
                                        wxc.Add(Builders(Of oDe).Filter.Regex("tip", New BsonRegularExpression("^S10\d{2}", "i")))
                                    ElseIf kvr.tip = "SFI" Then
                                        wxc.Add(Builders(Of oDe).Filter.Regex("tip", New BsonRegularExpression("^S11\d{2}", "i")))
                                    Else
                                        wxc.Add(Builders(Of oDe).Filter.Eq("tip", kvr.tip))
                                    End If
                                End If
                            Next
                            whr.Add(Builders(Of oDe).Filter.Or(wxc))
                        End If
                        If wamef.Count > 0 Then
                            wxc.Clear()
                            ' These values are used as regexes without escaping. The pass that
                            ' collects them admits only digits and underscores, so they match
                            ' literally as substrings of amef.
                            For Each kvr In wamef : wxc.Add(Builders(Of oDe).Filter.Regex("amef", New BsonRegularExpression(kvr, "i"))) : Next
                            whr.Add(Builders(Of oDe).Filter.Or(wxc))
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                ' Each term must appear, case-insensitively and escaped, in firma
                                ' or stare_text. An excluded term must appear in neither. All
                                ' terms are ANDed, so "a b" needs both.
                                Dim fxx As FilterDefinition(Of oDe) = Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oDe).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                If Not kvr.eq Then fxx = Builders(Of oDe).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oDe).Filter.And(wxc))
                        End If
                        ' L values are compared as Long and D values as dates; in practice D is
                        ' reached only for empty dates stored as Date.MinValue. An empty text
                        ' value requires the field to equal "", and any other text is an escaped
                        ' case-insensitive substring match.
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oDe) = Nothing
                                Select Case kvr.typ
                                    Case "L" : fxx = Builders(Of oDe).Filter.Eq(kvr.key, CLng(kvr.val))
                                    Case "D" : fxx = Builders(Of oDe).Filter.Eq(kvr.key, CDate(kvr.val))
                                    Case Else
                                        If kvr.val = "" Then
                                            fxx = Builders(Of oDe).Filter.Eq(kvr.key, "")
                                        Else
                                            fxx = Builders(Of oDe).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                        End If
                                End Select
                                If Not kvr.eq Then fxx = Builders(Of oDe).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oDe).Filter.And(wxc))
                        End If
                    End If
                    ' This restriction comes from pr and is added after both branches, so it
                    ' applies even to the default "nothing typed" filter. pr.myExclD112 likewise
                    ' always removes tip D112 records.
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oDe).Filter.In("cui", pr.myFilterCui))
                    If pr.myExclD112 Then whr.Add(Builders(Of oDe).Filter.Ne("tip", "D112"))
                    ' All collected clauses are ANDed into the field read by whatever loads the
                    ' "de" list.
                    myFiltersDe = Builders(Of oDe).Filter.And(whr)
                Case "sp"
                    Dim whr As New List(Of FilterDefinition(Of oSp))
                    ' The emptiness test for "sp" covers only the criteria the sp branch uses,
                    ' since luna, codes and digit strings are never applied here.
                    If wcui.Count + dtiv.Count + wtxt.Count + wfld.Count = 0 And Not nificp And Not pers_f And Not pers_j And Not email_send And Not email_nosend And Not plati_e And Not plati_i And Not plati_gen And Not email_plati And Not sms_plati Then
                        whr.Add(Builders(Of oSp).Filter.Ne("hide", True))
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oSp))
                        If nificp Then whr.Add(Builders(Of oSp).Filter.Ne("hide", True))
                        If pers_f Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Lt("cui", 1000000000000)))
                        If email_send Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Gt("email_sp_id", pr.Object0)))
                        If email_nosend Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Eq("email_sp_id", pr.Object0)))
                        If email_send_err > 0 Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Eq("email_sp_stare", email_send_err)))
                        If plati_e Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Gt(Of Long)("plati.val", 0), Builders(Of oSp).Filter.Lt("pl_data", #1/1/2011#), Builders(Of oSp).Filter.Eq("email_pl_id", pr.Object0), Builders(Of oSp).Filter.Eq("sms_pl_id", pr.Object0))))
                        If plati_i Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Size("plati", 0)))
                        If plati_gen Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Gt("pl_data", #1/1/2011#), Builders(Of oSp).Filter.Eq("email_pl_id", pr.Object0), Builders(Of oSp).Filter.Eq("sms_pl_id", pr.Object0))))
                        If email_plati Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Gt("email_pl_id", pr.Object0)))
                        If email_err > 0 Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Eq("email_pl_stare", email_err)))
                        If sms_plati Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Gt("sms_pl_id", pr.Object0)))
                        If sms_err > 0 Then whr.Add(Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Eq("sms_pl_stare", sms_err)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oSp).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oSp).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oSp) = Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oSp).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oSp).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oSp).Filter.And(wxc))
                            Next
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                ' A free-text term matches if it appears in any of five text
                                ' fields, or if it equals tip or solicitare exactly. The exact
                                ' comparisons are case-sensitive, unlike the regex ones.
                                Dim fxx As FilterDefinition(Of oSp) = Builders(Of oSp).Filter.Or(Builders(Of oSp).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oSp).Filter.Regex("detalii", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oSp).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oSp).Filter.Regex("docnr", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oSp).Filter.Regex("intrebare", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oSp).Filter.Eq("tip", kvr.txt), Builders(Of oSp).Filter.Eq("solicitare", kvr.txt))
                                If Not kvr.eq Then fxx = Builders(Of oSp).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oSp).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oSp) = Nothing
                                Select Case kvr.typ
                                    Case "L" : fxx = Builders(Of oSp).Filter.Eq(kvr.key, CLng(kvr.val))
                                    Case "D" : fxx = Builders(Of oSp).Filter.Eq(kvr.key, CDate(kvr.val))
                                    Case Else
                                        If kvr.val = "" Then
                                            fxx = Builders(Of oSp).Filter.Eq(kvr.key, "")
                                        Else
                                            fxx = Builders(Of oSp).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                        End If
                                End Select
                                If Not kvr.eq Then fxx = Builders(Of oSp).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oSp).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oSp).Filter.In("cui", pr.myFilterCui))
                    myFiltersSp = Builders(Of oSp).Filter.And(whr)
                Case "ac"
                    Dim whr As New List(Of FilterDefinition(Of oAc))
                    ' "ac" follows the same layout as "sp", with its own email_ac_* fields and
                    ' free text searched in firma, solicitare, raspuns and activitate.
                    If wcui.Count + dtiv.Count + wtxt.Count + wfld.Count = 0 And Not email_send And Not email_nosend And Not nificp And Not pers_f And Not pers_j Then
                        whr.Add(Builders(Of oAc).Filter.Ne("hide", True))
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oAc))
                        If nificp Then whr.Add(Builders(Of oAc).Filter.Ne("hide", True))
                        If pers_f Then whr.Add(Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Lt("cui", 1000000000000)))
                        If email_send Then whr.Add(Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Gt("email_ac_id", pr.Object0)))
                        If email_nosend Then whr.Add(Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Eq("email_ac_id", pr.Object0)))
                        If email_send_err > 0 Then whr.Add(Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Eq("email_ac_stare", email_send_err)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oAc).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oAc).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oAc) = Builders(Of oAc).Filter.And(Builders(Of oAc).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oAc).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oAc).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oAc).Filter.And(wxc))
                            Next
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                Dim fxx As FilterDefinition(Of oAc) = Builders(Of oAc).Filter.Or(Builders(Of oAc).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oAc).Filter.Regex("solicitare", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oAc).Filter.Regex("raspuns", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oAc).Filter.Regex("activitate", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                If Not kvr.eq Then fxx = Builders(Of oAc).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oAc).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oAc) = Nothing
                                Select Case kvr.typ
                                    Case "L" : fxx = Builders(Of oAc).Filter.Eq(kvr.key, CLng(kvr.val))
                                    Case "D" : fxx = Builders(Of oAc).Filter.Eq(kvr.key, CDate(kvr.val))
                                    Case Else
                                        If kvr.val = "" Then
                                            fxx = Builders(Of oAc).Filter.Eq(kvr.key, "")
                                        Else
                                            fxx = Builders(Of oAc).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                        End If
                                End Select
                                If Not kvr.eq Then fxx = Builders(Of oAc).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oAc).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oAc).Filter.In("cui", pr.myFilterCui))
                    myFiltersAc = Builders(Of oAc).Filter.And(whr)
                Case "fi"
                    Dim whr As New List(Of FilterDefinition(Of oCf))
                    ' With no criteria, the "fi" filter is just _id ≠ −1 and the jump to oth skips
                    ' the clause building. The myFilterCui restriction is still applied.
                    If wcui.Count + wtip.Count + wper.Count + wamef.Count + wtxt.Count + wfld.Count = 0 And Not pers_f And Not pers_j Then
                        whr.Add(Builders(Of oCf).Filter.Ne("_id", -1L))
                        GoTo oth
                    End If
                    ' tdy is the current month as yyyy.MM. A vector entry counts as current when
                    ' luna_start ≤ tdy and luna_stop is ≥ tdy or empty, compared as strings of
                    ' equal width.
                    Dim tdy As String = Date.Now.ToString("yyyy.MM")
                    Dim wxc As New List(Of FilterDefinition(Of oCf))
                    whr.Add(Builders(Of oCf).Filter.Ne("_id", -1L))
                    If pers_f Then whr.Add(Builders(Of oCf).Filter.Or(Builders(Of oCf).Filter.Gte("_id", 1000000000000)))
                    ' Here PJ uses Lte instead of Lt, so an _id exactly equal to 1000000000000
                    ' passes both the PF and the PJ clause.
                    If pers_j Then whr.Add(Builders(Of oCf).Filter.Or(Builders(Of oCf).Filter.Lte("_id", 1000000000000)))
                    If wcui.Count > 0 Then
                        wxc.Clear()
                        For Each kvr In wcui : wxc.Add(Builders(Of oCf).Filter.Eq("_id", kvr)) : Next
                        whr.Add(Builders(Of oCf).Filter.Or(wxc))
                    End If
                    If wamef.Count > 0 Then
                        wxc.Clear()
                        ' A digit string matches a company with a current vector element of cat 0
                        ' whose obe equals it exactly. Several strings are ORed.
                        For Each kvr In wamef : wxc.Add(Builders(Of oCf).Filter.ElemMatch(Of oVect)("vector", Builders(Of oVect).Filter.And(Builders(Of oVect).Filter.Eq("cat", 0), Builders(Of oVect).Filter.Eq("obe", kvr), Builders(Of oVect).Filter.Lte("luna_start", tdy), Builders(Of oVect).Filter.Or(Builders(Of oVect).Filter.Gte("luna_stop", tdy), Builders(Of oVect).Filter.Eq("luna_stop", ""))))) : Next
                        whr.Add(Builders(Of oCf).Filter.Or(wxc))
                    End If
                    If wtip.Count > 0 Then
                        wxc.Clear()
                        For Each kvr In wtip
                            Select Case kvr.tip
                                Case "AMEF"
                                    ' The AMEF code matches any current cat 0 element. Other codes
                                    ' need a current cat 1 element with that obe, plus per equal
                                    ' to the requested period when a suffix was given;
                                    ' Filter.Empty drops the period test otherwise.
                                    wxc.Add(Builders(Of oCf).Filter.ElemMatch(Of oVect)("vector", Builders(Of oVect).Filter.And(Builders(Of oVect).Filter.Eq("cat", 0), Builders(Of oVect).Filter.Lte("luna_start", tdy), Builders(Of oVect).Filter.Or(Builders(Of oVect).Filter.Gte("luna_stop", tdy), Builders(Of oVect).Filter.Eq("luna_stop", "")))))
                                Case Else
                                    wxc.Add(Builders(Of oCf).Filter.ElemMatch(Of oVect)("vector", Builders(Of oVect).Filter.And(Builders(Of oVect).Filter.Eq("cat", 1), Builders(Of oVect).Filter.Eq("obe", kvr.tip), If(kvr.per > 0, Builders(Of oVect).Filter.Eq("per", kvr.per), Builders(Of oVect).Filter.Empty), Builders(Of oVect).Filter.Lte("luna_start", tdy), Builders(Of oVect).Filter.Or(Builders(Of oVect).Filter.Gte("luna_stop", tdy), Builders(Of oVect).Filter.Eq("luna_stop", "")))))
                            End Select
                        Next
                        whr.Add(Builders(Of oCf).Filter.Or(wxc))
                    End If
                    If wper.Count > 0 Then
                        wxc.Clear()
                        ' Three-digit codes follow the same rule against cat 2 vector elements.
                        For Each kvr In wper : wxc.Add(Builders(Of oCf).Filter.ElemMatch(Of oVect)("vector", Builders(Of oVect).Filter.And(Builders(Of oVect).Filter.Eq("cat", 2), Builders(Of oVect).Filter.Eq("obe", kvr.tip), If(kvr.per > 0, Builders(Of oVect).Filter.Eq("per", kvr.per), Builders(Of oVect).Filter.Empty), Builders(Of oVect).Filter.Lte("luna_start", tdy), Builders(Of oVect).Filter.Or(Builders(Of oVect).Filter.Gte("luna_stop", tdy), Builders(Of oVect).Filter.Eq("luna_stop", ""))))) : Next
                        whr.Add(Builders(Of oCf).Filter.Or(wxc))
                    End If
                    If wtxt.Count > 0 Then
                        ' A single one-character term becomes a case-insensitive "starts with"
                        ' match on firma alone, so typing one letter lists companies by initial.
                        ' Its eq flag is ignored in this case.
                        If wtxt.Count = 1 AndAlso wtxt(0).txt.Length = 1 Then
                            whr.Add(Builders(Of oCf).Filter.And(Builders(Of oCf).Filter.Regex("firma", New BsonRegularExpression("^" & Regex.Escape(wtxt(0).txt), "i"))))
                        Else
                            wxc.Clear()
                            For Each kvr In wtxt
                                ' Longer or multiple terms each search nine text fields
                                ' case-insensitively, or match cert exactly. Excluded terms use
                                ' Not, and all terms are ANDed.
                                Dim fxx As FilterDefinition(Of oCf) = Builders(Of oCf).Filter.Or(Builders(Of oCf).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("ali", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("adresa", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("obs", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("iban", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("email", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("tel", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("rep", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Regex("res", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oCf).Filter.Eq("cert", kvr.txt))
                                If Not kvr.eq Then fxx = Builders(Of oCf).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oCf).Filter.And(wxc))
                        End If
                    End If
                    If wfld.Count > 0 Then
                        wxc.Clear()
                        For Each kvr In wfld
                            Dim fxx As FilterDefinition(Of oCf) = Nothing
                            Select Case kvr.typ
                                Case "B"
                                    ' B values were already turned into True/False by the key
                                    ' pass, so CBool only changes their type.
                                    fxx = Builders(Of oCf).Filter.Eq(kvr.key, CBool(kvr.val))
                                Case "L"
                                    ' A caen value of 1–3 digits acts as a prefix over four-digit
                                    ' codes. "62" gives [6200, 6300), since 62×10² = 6200 and
                                    ' 63×10² = 6300. "0" gives [max(0, 1), 1000) = [1, 1000).
                                    If kvr.key = "caen" AndAlso kvr.val.Length > 0 AndAlso kvr.val.Length < 4 Then
                                        Dim m1 = Math.Max(kvr.val * 10 ^ (4 - kvr.val.Length), 1)
                                        Dim m2 = (kvr.val + 1) * 10 ^ (4 - kvr.val.Length)
                                        fxx = Builders(Of oCf).Filter.And(Builders(Of oCf).Filter.Gte(kvr.key, CLng(m1)), Builders(Of oCf).Filter.Lt(kvr.key, CLng(m2)))
                                    Else
                                        ' An empty caen value reaches here because the key pass
                                        ' kept it as "", and it is compared as 0.
                                        If kvr.val = "" Then kvr.val = "0"
                                        fxx = Builders(Of oCf).Filter.Eq(kvr.key, CLng(kvr.val))
                                    End If
                                Case "V"
                                    ' A V condition needs a vars entry whose k equals the
                                    ' upper-cased key and whose v contains the escaped value
                                    ' case-insensitively. For example abc="x" looks for k = "ABC".
                                    fxx = Builders(Of oCf).Filter.ElemMatch(Of KeyValuePair(Of String, String))("vars", Builders(Of KeyValuePair(Of String, String)).Filter.And(Builders(Of KeyValuePair(Of String, String)).Filter.Eq("k", kvr.key.ToUpper), Builders(Of KeyValuePair(Of String, String)).Filter.Regex("v", New BsonRegularExpression(Regex.Escape(kvr.val), "i"))))
                                Case Else
                                    If kvr.val = "" Then
                                        fxx = Builders(Of oCf).Filter.Eq(kvr.key, "")
                                    Else
                                        fxx = Builders(Of oCf).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                    End If
                            End Select
                            If Not kvr.eq Then fxx = Builders(Of oCf).Filter.Not(fxx)
                            wxc.Add(fxx)
                        Next
                        whr.Add(Builders(Of oCf).Filter.And(wxc))
                    End If
' Both the default path and the built path join here, so the pr.myFilterCui restriction on _id
' always applies.
oth:
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oCf).Filter.In("_id", pr.myFilterCui))
                    myFiltersCf = Builders(Of oCf).Filter.And(whr)
                Case "fa"
                    Dim whr As New List(Of FilterDefinition(Of oFa))

                    If wcui.Count + dtiv.Count + wtxt.Count + wfld.Count = 0 AndAlso permact = "" AndAlso Not email_send AndAlso Not email_nosend AndAlso Not pers_f AndAlso Not pers_j Then
                        whr.Add(Builders(Of oFa).Filter.Ne("hide", True))
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oFa))
                        ' A "trimis" or "primit" word limits results to tip "T" or "P". It also
                        ' changes how ids and free text are matched below.
                        If permact <> "" Then whr.Add(Builders(Of oFa).Filter.Eq("tip", permact))
                        If nificp Then whr.Add(Builders(Of oFa).Filter.Ne("hide", True))
                        If pers_f Then whr.Add(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Lt("cui", 1000000000000)))
                        If email_send Then whr.Add(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Gt("email_fa_id", pr.Object0)))
                        If email_nosend Then whr.Add(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Eq("email_fa_id", pr.Object0)))
                        If email_send_err > 0 Then whr.Add(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Eq("email_fa_stare", email_send_err)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            ' With a direction chosen, ids are compared with cui. Without one, an
                            ' id may match either cui_f or cui_c.
                            For Each kvr In wcui
                                If permact <> "" Then
                                    wxc.Add(Builders(Of oFa).Filter.Eq("cui", kvr))
                                Else
                                    wxc.Add(Builders(Of oFa).Filter.Eq("cui_f", kvr))
                                    wxc.Add(Builders(Of oFa).Filter.Eq("cui_c", kvr))
                                End If
                            Next
                            whr.Add(Builders(Of oFa).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In dtiv
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oFa) = Builders(Of oFa).Filter.And(Builders(Of oFa).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oFa).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oFa).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oFa).Filter.And(wxc))
                            Next
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                Dim fxx As FilterDefinition(Of oFa) = Nothing
                                If permact <> "" Then
                                    ' Free text is searched in firma, fact_id and stare_text by
                                    ' regex, and must equal fact_ctr or fact_ord exactly. Without
                                    ' a direction, firma_f and firma_c are searched too.
                                    fxx = Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oFa).Filter.Regex("fact_id", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oFa).Filter.Eq("fact_ctr", kvr.txt), Builders(Of oFa).Filter.Eq("fact_ord", kvr.txt), Builders(Of oFa).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                Else
                                    fxx = Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oFa).Filter.Regex("firma_f", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oFa).Filter.Regex("firma_c", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oFa).Filter.Regex("fact_id", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oFa).Filter.Eq("fact_ctr", kvr.txt), Builders(Of oFa).Filter.Eq("fact_ord", kvr.txt), Builders(Of oFa).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                End If
                                If Not kvr.eq Then fxx = Builders(Of oFa).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oFa).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oFa) = Nothing
                                Select Case kvr.typ
                                    Case "L" : fxx = Builders(Of oFa).Filter.Eq(kvr.key, CLng(kvr.val))
                                    Case "D" : fxx = Builders(Of oFa).Filter.Eq(kvr.key, CDate(kvr.val))
                                    Case Else
                                        If kvr.val = "" Then
                                            fxx = Builders(Of oFa).Filter.Eq(kvr.key, "")
                                        Else
                                            fxx = Builders(Of oFa).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                        End If
                                End Select
                                If Not kvr.eq Then fxx = Builders(Of oFa).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oFa).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oFa).Filter.In("cui", pr.myFilterCui))
                    myFiltersFa = Builders(Of oFa).Filter.And(whr)
                Case "tr"
                    Dim whr As New List(Of FilterDefinition(Of oTr))
                    ' "tr" follows the shared pattern, with its own email_tr_* fields and free
                    ' text searched in six fields.
                    If wcui.Count + dtiv.Count + wtxt.Count + wfld.Count = 0 AndAlso Not email_send AndAlso Not email_nosend AndAlso Not pers_f AndAlso Not pers_j Then
                        whr.Add(Builders(Of oTr).Filter.Ne("hide", True))
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oTr))
                        If nificp Then whr.Add(Builders(Of oTr).Filter.Ne("hide", True))
                        If pers_f Then whr.Add(Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Lt("cui", 1000000000000)))
                        If email_send Then whr.Add(Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Gt("email_tr_id", pr.Object0)))
                        If email_nosend Then whr.Add(Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Eq("email_tr_id", pr.Object0)))
                        If email_send_err > 0 Then whr.Add(Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Eq("email_tr_stare", email_send_err)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oTr).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oTr).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oTr) = Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oTr).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oTr).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oTr).Filter.And(wxc))
                            Next
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                Dim fxx As FilterDefinition(Of oTr) = Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oTr).Filter.Regex("firma_p", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oTr).Filter.Regex("firma_t", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oTr).Filter.Regex("vehicul", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oTr).Filter.Regex("tr_ref", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oTr).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                If Not kvr.eq Then fxx = Builders(Of oTr).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oTr).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oTr) = Nothing
                                Select Case kvr.typ
                                    Case "L" : fxx = Builders(Of oTr).Filter.Eq(kvr.key, CLng(kvr.val))
                                    Case "D" : fxx = Builders(Of oTr).Filter.Eq(kvr.key, CDate(kvr.val))
                                    Case Else
                                        If kvr.val = "" Then
                                            fxx = Builders(Of oTr).Filter.Eq(kvr.key, "")
                                        Else
                                            fxx = Builders(Of oTr).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                        End If
                                End Select
                                If Not kvr.eq Then fxx = Builders(Of oTr).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oTr).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oTr).Filter.In("cui", pr.myFilterCui))
                    myFiltersTr = Builders(Of oTr).Filter.And(whr)
                Case "et"
                    Dim whr As New List(Of FilterDefinition(Of oEt))
                    ' The "et", "em" and "lg" lists have no hide field. With no criteria their
                    ' filter is Filter.Empty, which matches every document.
                    If wcui.Count + dtiv.Count + wtxt.Count + wfld.Count = 0 And Not pers_f And Not pers_j Then
                        whr.Add(Builders(Of oEt).Filter.Empty)
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oEt))
                        If pers_f Then whr.Add(Builders(Of oEt).Filter.Or(Builders(Of oEt).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oEt).Filter.Or(Builders(Of oEt).Filter.Lt("cui", 1000000000000)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oEt).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oEt).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oEt) = Builders(Of oEt).Filter.And(Builders(Of oEt).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oEt).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oEt).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oEt).Filter.And(wxc))
                            Next
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                Dim fxx As FilterDefinition(Of oEt) = Builders(Of oEt).Filter.Or(Builders(Of oEt).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oEt).Filter.Regex("expe", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oEt).Filter.Regex("dest", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oEt).Filter.Eq("tip", kvr.txt), Builders(Of oEt).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                If Not kvr.eq Then fxx = Builders(Of oEt).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oEt).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            ' These lists ignore typ, so every explicit field condition is an
                            ' escaped substring regex, or an equality with "" when the value is
                            ' empty.
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oEt) = Nothing
                                If kvr.val = "" Then
                                    fxx = Builders(Of oEt).Filter.Eq(kvr.key, "")
                                Else
                                    fxx = Builders(Of oEt).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                End If
                                If Not kvr.eq Then fxx = Builders(Of oEt).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oEt).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oEt).Filter.In("cui", pr.myFilterCui))
                    myFiltersEt = Builders(Of oEt).Filter.And(whr)
                Case "em"
                    Dim whr As New List(Of FilterDefinition(Of oEm))
                    If wcui.Count + dtiv.Count + wamef.Count + wtxt.Count + wfld.Count = 0 And Not pers_f And Not pers_j Then
                        whr.Add(Builders(Of oEm).Filter.Empty)
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oEm))
                        If pers_f Then whr.Add(Builders(Of oEm).Filter.Or(Builders(Of oEm).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oEm).Filter.Or(Builders(Of oEm).Filter.Lt("cui", 1000000000000)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oEm).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oEm).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oEm) = Builders(Of oEm).Filter.And(Builders(Of oEm).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oEm).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oEm).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oEm).Filter.And(wxc))
                            Next
                        End If
                        If wamef.Count > 0 Then
                            wxc.Clear()
                            ' As in "de", the digit strings here come only from the
                            ' digit/underscore pattern, so using them as unescaped regexes matches
                            ' them literally.
                            For Each kvr In wamef : wxc.Add(Builders(Of oEm).Filter.Regex("amef", New BsonRegularExpression(kvr, "i"))) : Next
                            whr.Add(Builders(Of oEm).Filter.Or(wxc))
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                Dim fxx As FilterDefinition(Of oEm) = Builders(Of oEm).Filter.Or(Builders(Of oEm).Filter.Regex("firma", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oEm).Filter.Regex("expe", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oEm).Filter.Regex("dest", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oEm).Filter.Eq("tip", kvr.txt), Builders(Of oEm).Filter.Regex("stare_text", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                If Not kvr.eq Then fxx = Builders(Of oEm).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oEm).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oEm) = Nothing
                                If kvr.val = "" Then
                                    fxx = Builders(Of oEm).Filter.Eq(kvr.key, "")
                                Else
                                    fxx = Builders(Of oEm).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                End If
                                If Not kvr.eq Then fxx = Builders(Of oEm).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oEm).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oEm).Filter.In("cui", pr.myFilterCui))
                    myFiltersEm = Builders(Of oEm).Filter.And(whr)
                Case "lg"
                    Dim whr As New List(Of FilterDefinition(Of oLg))

                    If wcui.Count + dtiv.Count + wtxt.Count + wfld.Count = 0 And Not pers_f And Not pers_j Then
                        whr.Add(Builders(Of oLg).Filter.Empty)
                    Else
                        Dim wxc As New List(Of FilterDefinition(Of oLg))
                        If pers_f Then whr.Add(Builders(Of oLg).Filter.Or(Builders(Of oLg).Filter.Gte("cui", 1000000000000)))
                        If pers_j Then whr.Add(Builders(Of oLg).Filter.Or(Builders(Of oLg).Filter.Lt("cui", 1000000000000)))
                        If wcui.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wcui : wxc.Add(Builders(Of oLg).Filter.Eq("cui", kvr)) : Next
                            whr.Add(Builders(Of oLg).Filter.Or(wxc))
                        End If
                        If dtiv.Count > 0 Then
                            For Each kvr In dtiv
                                wxc.Clear()
                                For Each dt In kvr.Value
                                    Dim fxx As FilterDefinition(Of oLg) = Builders(Of oLg).Filter.And(Builders(Of oLg).Filter.Gte(kvr.Key, dt.vstart), Builders(Of oLg).Filter.Lt(kvr.Key, dt.vstop))
                                    If Not dt.eq Then fxx = Builders(Of oLg).Filter.Not(fxx)
                                    wxc.Add(fxx)
                                Next
                                whr.Add(Builders(Of oLg).Filter.And(wxc))
                            Next
                        End If
                        If wtxt.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wtxt
                                ' Log entries are searched only in cat and des.
                                Dim fxx As FilterDefinition(Of oLg) = Builders(Of oLg).Filter.Or(Builders(Of oLg).Filter.Regex("cat", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")), Builders(Of oLg).Filter.Regex("des", New BsonRegularExpression(Regex.Escape(kvr.txt), "i")))
                                If Not kvr.eq Then fxx = Builders(Of oLg).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oLg).Filter.And(wxc))
                        End If
                        If wfld.Count > 0 Then
                            wxc.Clear()
                            For Each kvr In wfld
                                Dim fxx As FilterDefinition(Of oLg) = Nothing
                                If kvr.val = "" Then
                                    fxx = Builders(Of oLg).Filter.Eq(kvr.key, "")
                                Else
                                    fxx = Builders(Of oLg).Filter.Regex(kvr.key, New BsonRegularExpression(Regex.Escape(kvr.val), "i"))
                                End If
                                If Not kvr.eq Then fxx = Builders(Of oLg).Filter.Not(fxx)
                                wxc.Add(fxx)
                            Next
                            whr.Add(Builders(Of oLg).Filter.And(wxc))
                        End If
                    End If
                    If pr.myFilterCui.Count > 0 Then whr.Add(Builders(Of oLg).Filter.In("cui", pr.myFilterCui))
                    myFiltersLg = Builders(Of oLg).Filter.And(whr)
            End Select
            ' Turning the timer off and on with a 500 ms interval restarts its countdown, so a
            ' burst of quick calls leads to a single tick 500 ms after the last one.
            ttm.Enabled = False
            ttm.Interval = 500
            ttm.Enabled = True
        End Sub
    End Class

End Class
