' Builds the lookup lists for the company-edit dialog, loads or creates the company record when
' the form opens, and validates each input field as it changes. On load the record is read from
' the "cf" collection (or created empty), the month lists and type bindings are filled, and then
' loadfirma runs. Field handlers route every edit through fld_TextChanged, which sets a marker
' picture named "v" plus the field name. On close the user is asked whether to save, and a failed
' savefirma keeps the form open.
Imports MongoDB.Driver
Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    Public Sub load_spvtips()
        ' Cleared first so calling this again does not duplicate the entries.
        spvtips.Clear()
        spvtips.AddRange({"ADEVERINTA VENIT",
                    "ADRESE",
                    "AJUTOR DE STAT",
                    "AMEF",
                    "CAZIER FISCAL",
                    "Certificat fiducie",
                    "CERTIFICAT FISCAL",
                    "Decizie anulare TVA",
                    "Decizie cerere registru entitati",
                    "Decizie dom. fiscal PJ",
                    "Decizie dom.fiscal PF",
                    "Decizie Grup Profit (174)",
                    "Decizie Grup Profit (175)",
                    "Decizie inregistrare din oficiu in scop de TVA",
                    "Decizie inregistrare TVA",
                    "Decizie modificare per. fisc. TVA",
                    "Decizie privind anularea din oficiu a inregistrarii in scopuri de TVA",
                    "Decizie radiere registrul entitati",
                    "Decizie reinregistrare TVA",
                    "Decizie respingere cerere înregistrare TVA",
                    "Decizie radiere TVAI",
                    "DECIZIE",
                    "Decizii de calcul accesorii",
                    "DECLARATIE",
                    "EXTRAS DE CONT",
                    "FACTURI ARHIVA",
                    "FACTURI SUMAR",
                    "FACTURI PRIMITE",
                    "FACTURI TRIMISE",
                    "FACTURI ERORI",
                    "Informatii registru fiducie",
                    "Instiintare radiere TVAI",
                    "M1SS",
                    "Notificare Contract Fiducie",
                    "Notificare Grup Profit",
                    "Notificare modificare per. fisc. TVA",
                    "Notificare privind inregistrarea in scop TVA",
                    "Notificarea solutionarii cererii de reinregistrare TVA",
                    "NOTIFICARE",
                    "PLATA",
                    "RAPOARTE ANALIZA DE RISC",
                    "Rapoarte Program Tezaur",
                    "RASPUNS SESIZARE FORMULAR UNIC DE CONTACT",
                    "RASPUNS SOLICITARE",
                    "Recipisa Program Tezaur",
                    "RECIPISA TREZORERIE",
                    "RECIPISA",
                    "SOMATII",
                    "TRANSPORTURI"})
    End Sub
    ''' <summary>
    ''' Each combo box is cleared before it is filled, so its contents depend only on today's date
    ''' when the form opens.
    ''' </summary>
    Private Sub Dialog7_Load(sender As Object, e As EventArgs) Handles Me.Load
        'select cf
        Dim cfcol = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
        ' A record already assigned before the form opens is kept. Otherwise the document with _id
        ' -1 is used as a template, or an empty oCf if that document is missing.
        If IsNothing(myCf) Then
            myCf = cfcol.Find(Builders(Of proces.oCf).Filter.Eq("_id", -1L)).FirstOrDefault
            If IsNothing(myCf) Then myCf = New proces.oCf
            ' Runs in both cases, so the template's values are kept but the record gets _id 0 and
            ' an empty company name, as a new company would.
            myCf._id = 0 : myCf.firma = ""
        End If

        Form1.pr.trez_items(ftrez)

        'fill periods
        With Date.Today
            ' The v lists run from December of the current year back to 2018.01, one entry per
            ' month. In 2024 that is 84 months plus the leading blank entry.
            Dim dnow = New Date(.Year, 12, 1)
            Dim dmin = New Date(2018, 01, 1)
            vstart.Items.Clear() : vstop.Items.Clear() : bstart.Items.Clear() : bstop.Items.Clear() : bult_luna.Items.Clear() : cult_luna.Items.Clear()
            ' The blank first entry lets a start or stop period be left unset. bult_luna and
            ' cult_luna get no blank entry.
            vstart.Items.Add("") : vstop.Items.Add("") : bstart.Items.Add("") : bstop.Items.Add("")
            While dnow >= dmin
                ' "yyyy.MM" text sorts the same way as the dates, which the vstart > vstop string
                ' comparison in fld_TextChanged relies on.
                vstart.Items.Add(dnow.ToString("yyyy.MM"))
                vstop.Items.Add(dnow.ToString("yyyy.MM"))
                dnow = dnow.AddMonths(-1)
            End While
            ' The b lists reach ten years ahead. In 2024 they run from 2034.12 to 2018.01, which
            ' is 204 months.
            dnow = New Date(Date.Today.Year, 12, 1).AddYears(10)
            While dnow >= dmin
                bstart.Items.Add(dnow.ToString("yyyy.MM"))
                bstop.Items.Add(dnow.ToString("yyyy.MM"))
                bult_luna.Items.Add(dnow.ToString("yyyy.MM"))
                cult_luna.Items.Add(dnow.ToString("yyyy.MM"))
                dnow = dnow.AddMonths(-1)
            End While
            ' Both "last month" boxes default to the month before the current one, for example
            ' 2024.05 when run in June 2024.
            bult_luna.Text = Now.AddMonths(-1).ToString("yyyy.MM") : cult_luna.Text = Now.AddMonths(-1).ToString("yyyy.MM")
        End With

        bmon.SelectedIndex = 0 : cmon.SelectedIndex = 0 : cum.SelectedIndex = 0 : bper.SelectedIndex = 0 : cper.SelectedIndex = 0

        'types for checking sold in opfv
        With tipopfv
            Dim tipuri As New Dictionary(Of String, String)
            tipuri.Add("FV", "Foaie de vărsământ")
            tipuri.Add("OP", "Ordin de plată")
            tipuri.Add("OPME", "Ordin de plată multiplu electronic")
            tipuri.Add("PDF", "Listă PDF")
            tipuri.Add("XLSX", "Listă XLSX")
            tipuri.Add("CSV", "Listă CSV")
            tipuri.Add("TEXT", "Text")
            'load
            .DataSource = New BindingSource(tipuri, Nothing)
            .DisplayMember = "Value" : .ValueMember = "Key"
        End With

        load_spvtips()

        ' Called last, after the lists, indexes and bindings it may select from are in place.
        loadfirma()
    End Sub

    Private Sub Dialog7_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        ' When this permission check fails, the warning is shown and the handler returns without
        ' cancelling. The form then closes without asking to save.
        If Form1.pr.mySet.pasvcui AndAlso Form1.pr.modpasiv > 0 AndAlso Not Form1.ActualizareDateFirme.Enabled Then
            MessageBox.Show("Nu aveți permisiunea de a modifica firme", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        'SAVE
        With MessageBox.Show("Salvează modificările?", "IxveBex", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If .Equals(Windows.Forms.DialogResult.Cancel) Then
                e.Cancel = True
            ElseIf .Equals(Windows.Forms.DialogResult.Yes) Then
                ' Choosing No lets the form close without saving. Choosing Yes closes only if
                ' savefirma reports success.
                If Not savefirma() Then e.Cancel = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shared handler for many fields; events ignore the return value. sender is read late-bound
    ''' through .Name and .Text. frep, frepfun and fres are checked only on LostFocus, and fcert and
    ''' bfurnizor on selection change.
    ''' </summary>
    Private Function fld_TextChanged(sender As Object, e As EventArgs) Handles fnume.TextChanged, fcui.TextChanged, fiban.TextChanged, femail.TextChanged, ftel.TextChanged, fcert.SelectedIndexChanged, fres.LostFocus, frep.LostFocus, frepfun.LostFocus, fregcom.TextChanged, vobe.TextChanged, fcaen.TextChanged, fadresa.TextChanged, vaid.TextChanged, bfurnizor.SelectedIndexChanged, bcontract.TextChanged, bnume.TextChanged, cnume.TextChanged, fnropfv.TextChanged, femaildecl.TextChanged, fali.TextChanged, femailfi.TextChanged, fcp.TextChanged
        Dim okbckfld As Boolean = True
        'get field's name
        Dim fbase As String = sender.Name
        Dim ftext As String = sender.Text
        Select Case fbase
            Case "fcui"
                ' Everything except digits and hyphens is removed, so "RO 123" becomes "123".
                ' Writing the cleaned text back raises TextChanged again.
                Dim textValid = System.Text.RegularExpressions.Regex.Replace(ftext, "[^\d\-]", "")
                If ftext <> textValid Then sender.Text = textValid
                ftext = textValid
                okbckfld = Form1.pr.verif_cif(ftext) Or ftext = "-1"
            Case "fnume"
                ' Or is not short-circuit, so both sides are always evaluated.
                okbckfld = ftext.Length >= 4 Or fcui.Text = "-1" 'only in this case accept name without cif
            Case "fali"
                okbckfld = ftext.Length <= 250
            Case "fadresa"
                'save state
                Dim i As Integer = fadresa.SelectionStart
                Dim l As Integer = fadresa.SelectionLength
                'add check and filling color of the address parts
                Dim adres = Form1.pr.reo_adres.Match(Form1.pr.str_dia(ftext))
                If adres.Success Then
                    ' Group 1 must equal one of these county names exactly, with the same spelling
                    ' and case. Otherwise the field is marked invalid, but its parts are still
                    ' coloured.
                    Select Case Array.IndexOf({"Alba", "Arges", "Arad", "Bucuresti", "Bacau", "Bihor", "Bistrita-Nasaud", "Braila", "Botosani", "Brasov", "Buzau", "Cluj",
                                     "Calarasi", "Caras-Severin", "Constanta", "Covasna", "Dambovita", "Dolj", "Gorj", "Galati", "Giurgiu", "Hunedoara",
                                     "Harghita", "Ilfov", "Ialomita", "Iasi", "Mehedinti", "Maramures", "Mures", "Neamt", "Olt", "Prahova", "Sibiu", "Salaj",
                                         "Satu Mare", "Suceava", "Tulcea", "Timis", "Teleorman", "Valcea", "Vrancea", "Vaslui"}, adres.Groups(1).Value)
                        Case -1
                            okbckfld = False
                    End Select
                    fadresa.SelectAll() : fadresa.SelectionColor = Color.Black
                    ' Groups 1 to 8 each get their own colour. An empty group is coloured black,
                    ' which covers zero characters.
                    For gc As Integer = 1 To 8
                        Dim cc As Color = Color.Black
                        If adres.Groups(gc).Value <> "" Then
                            Select Case gc
                                Case 1
                                    cc = Color.Magenta
                                Case 2
                                    cc = Color.RoyalBlue
                                Case 3
                                    cc = Color.SteelBlue
                                Case 4
                                    cc = Color.LimeGreen
                                Case 5
                                    cc = Color.Orange
                                Case 6
                                    cc = Color.DeepPink
                                Case 7
                                    cc = Color.Purple
                                Case 8
                                    cc = Color.Green
                            End Select
                        End If
                        ' Group positions come from the match on the str_dia result and are
                        ' applied to the box's own text.
                        fadresa.Select(adres.Groups(gc).Index, adres.Groups(gc).Length) : fadresa.SelectionColor = cc
                    Next
                Else
                    ' Text that does not match is invalid; an empty address is accepted.
                    If ftext <> "" Then okbckfld = False
                End If
                'reload state
                fadresa.DeselectAll() : fadresa.SelectionStart = i : fadresa.SelectionLength = l
            Case "frep"
                okbckfld = New Text.RegularExpressions.Regex("^[\w\- ]{6,128}$").IsMatch(ftext) Or ftext = ""
            Case "frepfun"
                okbckfld = New Text.RegularExpressions.Regex("^[\w\- ]{3,128}$").IsMatch(ftext) Or ftext = ""
            Case "fcp"
                okbckfld = New Text.RegularExpressions.Regex("^\d{6}$").IsMatch(ftext) Or ftext = ""
            Case "fres"
                ' {0,128} already accepts an empty value, so no separate empty check is needed
                ' here.
                okbckfld = New Text.RegularExpressions.Regex("^[\w\-_\\\. ]{0,128}$").IsMatch(ftext)
            Case "fregcom"
                ' The value must be C, J or F, then 1–2 digits, 1–6 digits and 4 digits separated
                ' by slashes, for example J40/1234/2019.
                okbckfld = New Text.RegularExpressions.Regex("^(C|J|F)\d{1,2}\/\d{1,6}\/\d{4}$").IsMatch(ftext) Or ftext = ""
            Case "fiban"
                If ftext = "" Then okbckfld = True : Exit Select
                ' One IBAN per line, with blank lines dropped. And (not AndAlso) runs verif_iban
                ' on every line even after one fails.
                Dim ibanls As String() = ftext.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                For Each ln As String In ibanls
                    okbckfld = okbckfld And Form1.pr.verif_iban(ln)
                Next
            Case "femail", "femailfi"
                If ftext = "" Then okbckfld = True : Exit Select
                Dim emailval As New Text.RegularExpressions.Regex("^([^\s\@]+)\@([a-z\d\-\.]+)\.([a-z\d\-]+)$")
                Dim ibanls As String() = ftext.Split({","}, StringSplitOptions.RemoveEmptyEntries)
                For Each ln As String In ibanls
                    okbckfld = okbckfld And emailval.IsMatch(ln)
                Next
            Case "femaildecl"
                okbckfld = New Text.RegularExpressions.Regex("^([^\s\@]+)\@([a-z\d\-\.]+)\.([a-z\d\-]+)$").IsMatch(ftext) Or ftext = ""
            Case "ftel"
                ' Each comma-separated number must be "07" followed by 8 digits, for 10 digits in
                ' total.
                Dim emailval As New Text.RegularExpressions.Regex("^07\d{8}$")
                If ftext = "" Then okbckfld = True : Exit Select
                Dim ibanls As String() = ftext.Split({","}, StringSplitOptions.RemoveEmptyEntries)
                For Each ln As String In ibanls
                    okbckfld = okbckfld And emailval.IsMatch(ln)
                Next
            Case "fcert"
                ' A certificate must be chosen only when fspv is checked.
                okbckfld = Not fspv.Checked Or ftext <> ""
            Case "fcaen"
                If ftext = "0000" Then
                    okbckfld = True
                Else
                    ' When caen_cdb is empty, any four digits pass. Otherwise the code must be a
                    ' key in it.
                    okbckfld = New Text.RegularExpressions.Regex("^\d{4}$").IsMatch(ftext) AndAlso (Form1.pr.caen_cdb.ContainsKey(ftext) Or Form1.pr.caen_cdb.Count = 0)
                End If
                ' "0000" passes validation but still shows "." unless the dictionary contains it.
                If okbckfld AndAlso Form1.pr.caen_cdb.ContainsKey(ftext) Then vcaen.Text = Form1.pr.caen_cdb.Item(ftext) Else vcaen.Text = "."
            Case "vobe"
                vexpl.Text = ""
                ' The rule depends on vtip. With any index other than 0, 1 or 2, okbckfld stays
                ' True. vvobe.Tag holds the hint text for the current rule.
                Select Case vtip.SelectedIndex
                    Case 0
                        okbckfld = Form1.pr.verif_nui(ftext)
                        vvobe.Tag = "NUI-ul casei de marcat (număr din 10 cifre)"

                    Case 1 'decl ANAF
                        ' This pattern accepts a letter from the set, 1–4 digits, then an optional
                        ' G or N and an optional R (for example D300), or one of the literal
                        ' codes.
                        okbckfld = New Text.RegularExpressions.Regex("^([ABCDFLNRSZ]{1}\d{1,4}[GN]?R?|AMEF|DAC6|S|SFI)$").IsMatch(ftext)
                        vvobe.Tag = "Tip declarație, caractere A-Z 0-9"
                        If Array.IndexOf(Form1.pr.opfv_tipuri, ftext) >= 0 Or Array.IndexOf({"D205", "D207", "D394"}, ftext) >= 0 Then
                            vvobe.Tag = "Pentru aceste declarații trebuie definite direct obligațiile de plată"
                            okbckfld = False
                        Else
                            If Form1.pr.decl_cdb.ContainsKey(ftext) Then
                                vexpl.Text = Form1.pr.decl_cdb.Item(ftext)
                            End If
                        End If
                    Case 2
                        ' In case 2 an unknown code leaves vvobe.Tag as it was before.
                        If Form1.pr.trez_obl.ContainsKey(vobe.Text) Then
                            vexpl.Text = Form1.pr.trez_obl.Item(vobe.Text).des
                            vvobe.Tag = "Tip obiligație din listă"
                        Else
                            okbckfld = False
                        End If
                End Select
                'per combobox
                vper_SelectedIndexChanged(vper, EventArgs.Empty)
            Case "vstart", "vstop"
                ' vstart and vstop share one marker, vvstart. An empty vstop never makes the pair
                ' invalid.
                fbase = "vstart"
                If vstart.Text > vstop.Text AndAlso vstop.Text <> "" Then okbckfld = False
            Case "vaid"
                Dim uppert As String = ftext.ToUpper
                If uppert <> ftext Then
                    Dim i = vaid.SelectionStart
                    ' Writing the text back moves the caret to the start, so the saved position is
                    ' restored. This assignment raises TextChanged again.
                    sender.Text = uppert
                    vaid.SelectionStart = i
                End If
                ' At least one letter is required, so an empty value is invalid.
                okbckfld = New Text.RegularExpressions.Regex("^[A-Z]+$").IsMatch(uppert)
            Case "bfurnizor"
                okbckfld = ftext.Length > 0
            Case "bcontract"
                ' 1–100 characters from word characters, "-", "_", "/", "(", ")" and ".", with no
                ' spaces.
                okbckfld = New Text.RegularExpressions.Regex("^[\w\-_/\(\)\.]{1,100}$").IsMatch(ftext)
            Case "bnume", "cnume"
                okbckfld = New Text.RegularExpressions.Regex("^.{3,200}$").IsMatch(ftext)
        End Select
        'validate field
        Dim cd = Me.Controls.Find("v" & fbase, True)
        If cd.Length = 1 Then CType(cd(0), PictureBox).Visible = Not okbckfld
        Return okbckfld
    End Function

End Class
