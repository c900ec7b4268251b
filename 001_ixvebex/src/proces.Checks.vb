' Shared helpers of the proces class: due-date calculation, error-text extraction, status-bar and
' grid styling on Form1, checksum validation of tax codes, Romanian IBANs and 10-digit NUI
' numbers, and getting form PDFs. Saving a form runs in two stages: formular picks a target path
' on the UI thread, then hands the oFormular to formular_bw on a BackgroundWorker, and
' formular_ready runs when it completes. formular_anaf scrapes a portal page for download links
' and records each attempt in the shared tts log under "df". swift_id and trez_id feed the
' bank-name lookup in iban2banca, while simulare, NNUsername and modpasiv drive the status text.
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.IO
Imports System.ComponentModel
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Driver
Imports MongoDB.Driver.Builders
Imports MongoDB.Driver.GridFS
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports SharpCompress
Imports OfficeOpenXml
Imports System.Security.Cryptography
Imports System.Linq
Imports MailKit.Net.Smtp
Imports System.Security.Cryptography.Pkcs
Imports System.Web
Imports System.Web.Script.Serialization
Imports MimeKit
Imports System.Net.Http

Partial Public Class proces
    ''' <summary>
    ''' When true, every status text gets a " (S)" suffix.
    ''' </summary>
    Public simulare As Boolean
    Public formulare As List(Of oFo)
    ''' <summary>
    ''' Keys whose first four characters are an IBAN bank code, mapped to a bank name; iban2banca
    ''' needs every key to be at least four characters long, or Substring throws.
    ''' </summary>
    Public swift_id As Dictionary(Of String, String)
    ''' <summary>
    ''' Compared with myUsername in updateprogress; a mismatch forces the idle status to Pasiv with
    ''' red styling.
    ''' </summary>
    Public NNUsername As String

    ''' <summary>
    ''' Timing log; formular_anaf adds the request start time under "df" on success, or False on
    ''' failure.
    ''' </summary>
    Private tts As oTts

    ''' <summary>
    ''' Returns the next filing day that is not yet past: day 20 for A4200 and F4109, day 25
    ''' otherwise, with weekends pushing the date forward.
    ''' </summary>
    Public Function ultimazi(ByVal dt As Date, ByVal tip As String) As Date
        Dim ua_ziua = 25
        If tip = "A4200" Or tip = "F4109" Then
            ua_ziua = 20
        End If
        Dim ua As New Date(dt.Year, dt.Month, ua_ziua)
        ' Only other types get the December exception: 25 minus 4 gives day 21, and a weekend
        ' moves it earlier, so a Saturday 21 becomes Friday 20.
        If tip <> "A4200" And tip <> "F4109" And ua.Month = 12 Then
            ua = ua.AddDays(-4)
            While ua.DayOfWeek = DayOfWeek.Saturday Or ua.DayOfWeek = DayOfWeek.Sunday
                ua = ua.AddDays(-1)
            End While
        Else
            While ua.DayOfWeek = DayOfWeek.Saturday Or ua.DayOfWeek = DayOfWeek.Sunday
                ua = ua.AddDays(1)
            End While
        End If
        ' A past deadline recurses on the next month, so the result is never before today. The new
        ' Date is built from year and month only, so a shifted day does not carry over, and
        ' December rolls into January.
        If Date.Today > ua Then
            ultimazi = ultimazi(ua.AddMonths(1), tip)
        Else
            ultimazi = ua
        End If
    End Function

    ''' <summary>
    ''' If the text looks like a JSON object, returns the value of the last key found among message,
    ''' eroare and error, so error wins over message. Any other text, or an object with none of
    ''' these keys, comes back unchanged.
    ''' </summary>
    Public Function errfromjson(msg As String) As String
        If msg.StartsWith("{") And msg.EndsWith("}") Then
            Dim jss As New JavaScriptSerializer
            Dim errd = jss.Deserialize(Of Object)(msg)
            For Each k In {"message", "eroare", "error"}
                If errd.containskey(k) Then
                    msg = errd(k).ToString
                End If
            Next
        End If
        Return msg
    End Function

    ''' <summary>
    ''' Turns Romanian month names into two-digit numbers. Full names are replaced before
    ''' abbreviations, so "ianuarie" becomes "01" and not "01uarie". Replace is case-sensitive, so
    ''' capitalised names are left as they are.
    ''' </summary>
    Private Function luna_dec(luna As String) As String
        luna = luna.Replace("ianuarie", "01")
        luna = luna.Replace("februarie", "02")
        luna = luna.Replace("martie", "03")
        luna = luna.Replace("aprilie", "04")
        luna = luna.Replace("mai", "05")
        luna = luna.Replace("iunie", "06")
        luna = luna.Replace("iulie", "07")
        luna = luna.Replace("august", "08")
        luna = luna.Replace("septembrie", "09")
        luna = luna.Replace("octombrie", "10")
        luna = luna.Replace("noiembrie", "11")
        luna = luna.Replace("decembrie", "12")
        luna = luna.Replace("ian", "01")
        luna = luna.Replace("feb", "02")
        luna = luna.Replace("mar", "03")
        luna = luna.Replace("apr", "04")
        luna = luna.Replace("mai", "05")
        luna = luna.Replace("iun", "06")
        luna = luna.Replace("iul", "07")
        luna = luna.Replace("aug", "08")
        luna = luna.Replace("sept", "09")
        luna = luna.Replace("oct", "10")
        luna = luna.Replace("nov", "11")
        luna = luna.Replace("dec", "12")
        Return luna
    End Function

    ''' <summary>
    ''' "Idle" is replaced with the current mode name. Any other text is shown as given and colored
    ''' by modpasiv.
    ''' </summary>
    Public Sub updateprogress(txt As String)
        Dim mod_old As Integer = modpasiv
        If txt = "Idle" Then
            ' A different NNUsername shows passive mode whatever modpasiv holds, and mod_old = 2
            ' gives it the red style.
            If modpasiv = 2 Or NNUsername <> myUsername Then
                txt = "Pasiv"
                mod_old = 2
            ElseIf modpasiv = 1 Then
                txt = "OAuth"
            Else
                txt = "Activ"
            End If
        End If
        ' Nonzero modes use white text on a colored bar. Mode 0 keeps the system colors, with
        ' statustel in dark red.
        If mod_old > 0 Then
            Form1.statuslabel.ForeColor = Color.White
            Form1.statustel.ForeColor = Color.White
            Form1.prico.ForeColor = Color.White
        Else
            Form1.statuslabel.ForeColor = SystemColors.ControlText
            Form1.statustel.ForeColor = Color.DarkRed
            Form1.prico.ForeColor = SystemColors.ControlText
        End If
        Select Case mod_old
            Case 0
                Form1.StatusStrip1.BackColor = SystemColors.Control
            Case 1
                Form1.StatusStrip1.BackColor = Color.DeepSkyBlue
            Case 2
                Form1.StatusStrip1.BackColor = Color.Red
        End Select
        If updbg Then txt &= " / actualizare în desfășurare"
        If simulare Then txt &= " (S)"
        Form1.statuslabel.Text = txt
        ' Refresh repaints at once, so the text appears even if the UI thread stays busy
        ' afterwards.
        Form1.StatusStrip1.Refresh()
    End Sub

    Public Sub probleme(txt As String)
        MessageBox.Show(txt, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Grids without column n are skipped instead of throwing.
    ''' </summary>
    Public Sub tbl_col(n As String, w As Integer, v As Boolean)
        For Each dgw As DataGridView In {
            Form1.DataGridView1, Form1.DataGridView2, Form1.DataGridView3,
            Form1.DataGridView4, Form1.DataGridView5, Form1.DataGridView6
        }
            If dgw.Columns.Contains(n) Then
                dgw.Columns(n).Width = w
                dgw.Columns(n).Visible = v
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only 24-character IBANs are looked up; characters 4–7 are the bank code, and for TREZ
    ''' characters 8–10 select a treasury office. Other lengths and unknown codes return "".
    ''' </summary>
    Public Function iban2banca(iban As String) As String
        Dim ib As String = ""
        If iban.Length = 24 Then
            Dim og_banca As String = iban.Substring(4, 4)
            If og_banca = "TREZ" Then
                Dim trz As String = iban.Substring(8, 3)
                If trez_id.ContainsKey(trz) Then ib = "Trezorerie " & trez_id(trz).nume
            End If
            ' An unknown treasury code falls through to the swift_id scan, where the first key
            ' with matching first four characters wins.
            If ib = "" Then
                For Each i In swift_id
                    If og_banca = i.Key.Substring(0, 4) Then
                        ib = i.Value
                        Exit For
                    End If
                Next
            End If
        End If
        Return ib
    End Function

    ''' <summary>
    ''' Strips non-digits, then picks a check by length. A leading 0, empty input, or 1, 11, 12 or
    ''' more than 13 digits returns False.
    ''' </summary>
    Public Function verif_cif(cif As String) As Boolean
        cif = Regex.Replace(cif, "[^\d]", "")
        If cif.StartsWith("0") Then
            verif_cif = False
        ElseIf cif.Length = 13 Then
            Dim arr = "279146358279", suma As Integer = 0, i As Integer
            For i = 0 To arr.Length - 1
                suma += CInt(cif.Substring(i, 1)) * CInt(arr.Substring(i, 1))
            Next
            suma = suma Mod 11
            If suma = 10 Then suma = 1
            verif_cif = suma = CInt(cif.Substring(12, 1))
        ElseIf cif.Length >= 9 AndAlso cif.Length <= 10 AndAlso cif.StartsWith("642") Then
            Dim arr = "123456789", suma As Integer = 0, i As Integer
            For i = 0 To cif.Length - 2
                suma += CInt(cif.Substring(i, 1)) * CInt(arr.Substring(cif.Length - i - 2, 1))
            Next
            suma = suma Mod 11
            If suma = 10 Then suma = 1
            verif_cif = suma = CInt(cif.Substring(cif.Length - 1, 1))
        ElseIf cif.Length >= 2 AndAlso cif.Length <= 10 Then
            Dim arr = "7532175321", suma As Long = 0, len As Integer = cif.Length, i As Integer
            arr = arr.Substring(10 - len)
            For i = 0 To len - 2
                suma += CInt(cif.Substring(i, 1)) * CInt(arr.Substring(i, 1))
            Next
            suma *= 10
            suma = suma Mod 11
            If suma = 10 Then suma = 0
            verif_cif = suma = CInt(cif.Substring(len - 1))
        Else
            verif_cif = False
        End If
    End Function

    Public Function verif_iban(iban As String) As Boolean
        Dim rx As New Regex("^RO\d{2}[A-Z0-9]{20}$"), nr As String = ""
        If Not rx.IsMatch(iban) Then
            verif_iban = False
        Else
            Dim ival As Integer
            ' ISO 13616 mod-97 check: the first four characters move to the end, and each letter
            ' becomes Asc − 55 (A=10, R=27, O=24).
            iban = iban.Substring(4, 20) & iban.Substring(0, 4)
            For Each i In iban
                Dim c
                If Char.IsLetter(i) Then
                    c = Asc(i) - 55
                Else
                    c = Integer.Parse(i.ToString)
                End If
                nr &= c.ToString
            Next
            iban = nr
            ival = Integer.Parse(iban.Substring(0, 1))
            ' Reducing mod 97 one digit at a time keeps ival below 970, so it fits an Integer even
            ' though the whole digit string is far too long for one. A valid IBAN leaves 1.
            For i = 1 To iban.Length - 1
                Dim interm As Integer = Integer.Parse(iban.Substring(i, 1))
                ival = ival * 10
                ival += interm
                ival = ival Mod 97
            Next
            verif_iban = ival = 1
        End If
    End Function

    Public Function verif_nui(nui As String) As Boolean
        If nui.Length <> 10 Or Regex.IsMatch(nui, "[^\d]") Then
            verif_nui = False
        Else
            Dim n As Long = Long.Parse(nui)
            Dim k = "786213459"
            Dim suma = 0, inter = 0, i As Integer
            ' Digits are read from the right: the 10th digit gets 7 and the 2nd gets 9, following
            ' 786213459, which leaves the first digit in n. It must equal 1 + sum mod 9, so a
            ' leading 0 never passes. For example, 8000000001 gives 7 and 7 mod 9 = 7, so the
            ' first digit must be 8.
            For i = 0 To k.Length - 1
                inter = n Mod 10
                n = Math.Floor(n / 10)
                suma += inter * k.Substring(i, 1)
            Next
            inter = suma Mod 9
            verif_nui = n = 1 + inter
        End If
    End Function

    Public Sub formular(vFormular As oFormular)
        If Not IsNothing(vFormular.copyDe) Then
            ' Copies are named after the source company, its cui and month, and company names are
            ' cut to 30 characters.
            Dim firma As String = str_firma(vFormular.copyDe.firma)
            If firma.Length > 30 Then firma = firma.Substring(0, 30)
            vFormular.out = firma & " " & vFormular.copyDe.cui & " " & vFormular.formId.tip & " " + vFormular.copyDe.luna + ".pdf"
        ElseIf vFormular.cui > 0 Then
            ' Otherwise the company is read from the cf collection with cui as _id, and an empty
            ' month defaults to the previous one as yyyy.MM.
            Dim cf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", vFormular.cui)).FirstOrDefault
            Dim firma As String = str_firma(cf.firma)
            If firma.Length > 30 Then firma = firma.Substring(0, 30)
            If vFormular.luna = "" Then vFormular.luna = Date.Today.AddMonths(-1).ToString("yyyy.MM")
            vFormular.out = firma & " " & cf._id & " " & vFormular.formId.tip & " " + vFormular.luna + ".pdf"
        Else
            vFormular.out = vFormular.formId.tip + " " + vFormular.luna + ".pdf"
        End If

        Dim sfd As New SaveFileDialog() With {
            .CheckPathExists = True,
            .OverwritePrompt = True,
            .FileName = vFormular.out,
            .Filter = "Fișier PDF|*.pdf",
            .Title = "Salvează formularul ca…"
        }
        ' Cancelling the dialog stops before any worker is created.
        If sfd.ShowDialog() <> DialogResult.OK Then Exit Sub
        vFormular.out = sfd.FileName
        ' formular_bw receives vFormular, whose out now holds the chosen full path, and
        ' formular_ready runs on completion.
        Dim wk As New BackgroundWorker
        AddHandler wk.DoWork, AddressOf formular_bw
        AddHandler wk.RunWorkerCompleted, AddressOf formular_ready
        If Not IsNothing(vFormular.formId) Then wk.RunWorkerAsync(vFormular)
    End Sub

    Private Function formular_anaf(fo As oFo) As String
        formular_anaf = ""
        Dim ts As Date = Date.Now
        Dim awp As New accesswebpage() With {.metoda = "GET", .url = fo.url}
        If awp.go Then
            ' ts is taken before the request, so the logged time is when the request started.
            tts.Add("df", ts)
            ' Stripping &nbsp; lets the link-text patterns match the plain text.
            Dim acc As String = awp.raspuns.Replace("&nbsp;", "")
            ' The default pattern is an href followed, before any tag, by Soft A or Soft_A. F1129
            ' is tested first, so it gets the OPME pattern even though it also starts with F11.
            Dim patt As String = "href=""([^""]+)""[^<]*?Soft(?:_|\s+?)A"
            If fo.tip = "F1129" Then
                patt = " href=""([^""]+?)""(?:[^>]*)>[^<]+?OPME"
            ElseIf fo.tip = "F950" Or fo.tip.StartsWith("F11") Then
                patt = " href=""([^""]+?)""(?:[^>]*)>[^<]*?" + fo.tip
            End If
            Dim rx As New Regex(patt, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim afisiere(-1) As String
            Dim mch As Match = rx.Match(acc)
            While mch.Success
                Array.Resize(afisiere, afisiere.Length + 1)
                Dim val As String = mch.Groups(1).Captures(0).Value
                ' Relative hrefs are prefixed with the scheme and host of fo.url.
                If Not val.StartsWith("http") Then val = (New Uri(fo.url)).GetLeftPart(UriPartial.Authority) + val
                afisiere(afisiere.Length - 1) = val
                mch = mch.NextMatch
            End While
            ' row counts from the end: with 5 links and row 2, index 3 (the second-to-last) is
            ' downloaded. Fewer links than row gives the version-count message.
            If afisiere.Length >= fo.row Then
                formular_anaf = dukupdate_doc(afisiere(afisiere.Length - fo.row), AppData & "formulare\", fo.file)
                ' A positive xf also fetches an XML file with the same base name into the same
                ' folder, and its result is not checked.
                If fo.xf > 0 Then
                    Dim XMLs As String = fo.file.Replace(".pdf", ".xml")
                    Dim XMLd As String = AppData & "formulare\" & XMLs
                    srvupdate_doc("formulare/" & XMLs, XMLd, fo.xf)
                End If
            Else
                formular_anaf = "Număr diferit de versiuni pe portal"
            End If
        Else
            tts.Add("df", False)
            ' On a failed request, the request's error text is returned.
            formular_anaf = awp.err
        End If
    End Function

End Class
