' Drives the certificate and OAuth status panel, certificate registration, company lookup,
' per-user access checks and deferred calls by name. selcert reads the "nn" status document and
' the myCerts and myTokens dictionaries to set Dialog1's icons and texts. oa_revoke and
' oa_refresh_share change a token, set upSet and then call selcert to redraw. c2fa queries
' get_tva, j2cf maps the first record found into an oCf, and gettrez finishes it by choosing a
' trez_id key. nextseq stores a method name and restarts tm, and tk later runs that method through
' CallByName.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports System.Net.Mail
Imports System.Security.Cryptography.X509Certificates
Imports MongoDB.Driver.GridFS
Imports System.IO
Imports MongoDB.Driver.Core.Events
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports MongoDB.Bson.Serialization.Attributes
Partial Public Class proces
    ''' <summary>
    ''' Used by gettrez on the diacritic-stripped address: group 1 is compared with each oTrz.jud,
    ''' and group 2 is cleaned and looked up in oTrz.locs.
    ''' </summary>
    Public reo_adres As Regex
    ''' <summary>
    ''' gettrez returns the first key that matches in enumeration order, so when several entries
    ''' qualify, insertion order decides the result.
    ''' </summary>
    Public trez_id As Dictionary(Of String, oTrz)
    ''' <summary>
    ''' j2cf only checks whether a key is present; a CAEN code that is not a key here is stored as
    ''' 0.
    ''' </summary>
    Public caen_cdb As Dictionary(Of String, String)

    ''' <summary>
    ''' A single timer is reused for every deferred call, so only one pending operation can exist at
    ''' a time.
    ''' </summary>
    Private tm As Timer
    ''' <summary>
    ''' Holds the name of a parameterless method on this instance; tk does nothing while it is
    ''' empty.
    ''' </summary>
    Public nextoperation As String

    ''' <summary>
    ''' In this code it is only displayed, as the denominator of the per-minute request count in
    ''' selcert.
    ''' </summary>
    Public limoauth As Integer
    ''' <summary>
    ''' Holds timestamps per token subject; selcert counts how many of them fall within the last
    ''' minute.
    ''' </summary>
    Private qrs As Dictionary(Of String, List(Of Date))

    ''' <summary>
    ''' The status document counts as current for this many minutes after its timestamp; after that,
    ''' selcert reports passive mode.
    ''' </summary>
    Public inPasivMin As Integer

    ''' <summary>
    ''' Every certificate with this serial refreshes the status-strip tooltip. The OAuth suffix is
    ''' assigned after the pin suffix, so it wins when both apply. The result is empty when there is
    ''' no token or neither condition holds.
    ''' </summary>
    Public Function pininfo(sn) As String
        Dim rez As String = ""
        For Each crt In myCerts
            If crt.Value.sn = sn Then
                If myTokens.ContainsKey(crt.Value.sn) Then
                    If myTokens(crt.Value.sn).pin <> "" Then rez = " (pin reținut)"
                    If crt.Value.ii = "OAuth" AndAlso myTokens(crt.Value.sn).oa_access_token <> "" Then rez = " (OAuth)"
                End If
                Form1.ToolTip1.AutoPopDelay = 15000
                Form1.ToolTip1.SetToolTip(Form1.StatusStrip1, crt.Key & rez)
            End If
        Next
        Return rez
    End Function
    ''' <summary>
    ''' Fills three rows in order: network mode, token, then OAuth. With ch true it also resets the
    ''' pin field and the button visibility for the newly selected certificate.
    ''' </summary>
    Public Sub selcert(Optional ch As Boolean = False)
        Dim sql As String, sn As String
        Dim fupd = db.GetCollection(Of oUp)("up").Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "nn")).FirstOrDefault
        sql = "Mod Pasiv"
        Dim imag As Bitmap = My.Resources.cross
        If Not IsNothing(fupd) Then
            Dim data = fupd.data.ToLocalTime
            ' With inPasivMin = 5 and a stamp at 10:00, a check at 10:04 shows the active state
            ' and a check at 10:06 keeps "Mod Pasiv". In both cases the user and time are still
            ' appended.
            If data.AddMinutes(inPasivMin) >= Date.Now Then
                ' A stare_tip other than 0 or 1 keeps the passive text and cross icon even when
                ' the stamp is current.
                Select Case fupd.stare_tip
                    Case 0 : imag = My.Resources.ok : sql = "Mod Activ"
                    Case 1 : imag = My.Resources.tick : sql = "Mod OAuth"
                End Select
            End If
            If fupd.stare_text = myUsername Then
                sql &= " la user actual (" & fupd.stare_text & ")"
            Else
                sql &= " la user " & fupd.stare_text
            End If
            sql &= " la " & fupd.data.ToLocalTime.ToString("HH:mm:ss")
        Else
            imag = My.Resources.at
            sql = "Stare rețea indisponibilă"
        End If
        Dialog1.stret.Image = imag
        Dialog1.rezret.Text = sql
        ' The token and OAuth rows stay as they were when the selected text is not a myCerts key
        ' or the serial has no token.
        If myCerts.ContainsKey(Dialog1.fcert.Text) Then
            sn = myCerts(Dialog1.fcert.Text).sn
            ' All optional controls are hidden first, and the lines below reveal only the ones
            ' that apply to this certificate type.
            If ch Then Dialog1.fpin.Text = "" : Dialog1.pweye.Visible = False : Dialog1.btnpin.Visible = False : Dialog1.btndel.Visible = False : Dialog1.fpin.Visible = False : Dialog1.Label1.Visible = False : Dialog1.btnoan.Visible = False : Dialog1.btnosh.Visible = False : Dialog1.btnors.Visible = False : Dialog1.Label5.Visible = False
            If myTokens.ContainsKey(sn) Then
                sql = "" : imag = My.Resources.cross
                ' Certificates of type OAuth use no pin, so their token row reads "absent".
                If myCerts(Dialog1.fcert.Text).ii <> "OAuth" Then
                    If ch Then Dialog1.fpin.Text = myTokens(sn).pin : Dialog1.fpin.Visible = True : Dialog1.pweye.Visible = True : Dialog1.btnpin.Visible = True : Dialog1.btndel.Visible = True : Dialog1.Label1.Visible = True
                    If myTokens(sn).pin <> "" Then imag = My.Resources.ok : sql = "prezent, pin reținut" Else imag = My.Resources.at : sql = "prezent, introducere manuală pin"
                Else
                    imag = My.Resources.er : sql = "absent"
                End If
                Dialog1.stpin.Image = imag : Dialog1.rezpin.Text = "Token " & sql
                sql = "" : imag = My.Resources.cross
                If ch AndAlso myTokens(sn).oa_share_key <> "" AndAlso myCerts(Dialog1.fcert.Text).ii = "OAuth" Then Dialog1.btnoan.Visible = True
                ' The order matters: "neautentificat" gets the warning icon, while any other error
                ' or an empty share key gets the error icon.
                If myTokens(sn).oa_err = "neautentificat" Then
                    imag = My.Resources.at : sql = myTokens(sn).oa_err
                ElseIf myTokens(sn).oa_err <> "" Or myTokens(sn).oa_share_key = "" Then
                    imag = My.Resources.er : sql = myTokens(sn).oa_err
                Else
                    imag = My.Resources.ok
                    ' Three dot-separated parts are labelled JWT, so "a.b.c" gives "JWT " and
                    ' anything else gives "OPAQUE ".
                    If myTokens(sn).oa_access_token.Split("."c).Length = 3 Then sql &= "JWT " Else sql &= "OPAQUE "
                    sql &= "activ până la " & myTokens(sn).oa_expira.ToString("dd.MM.yyyy HH:mm")
                    If qrs.ContainsKey(myTokens(sn).subiect) Then
                        ' Counts timestamps no older than one minute. Any exception raised during
                        ' enumeration is swallowed, and the count reached so far is shown.
                        Dim k = myTokens(sn).subiect, lim_min As Date = Date.Now.AddMinutes(-1), qk = 0
                        Try
                            For Each w In qrs.Item(k)
                                If w >= lim_min Then qk += 1
                            Next
                        Catch ex As Exception
                        End Try
                        ' For example, three recent entries with limoauth = 10 append ", limită
                        ' 3/10".
                        sql &= ", limită " & qk & "/" & limoauth
                    End If
                    If ch AndAlso myCerts(Dialog1.fcert.Text).ii <> "OAuth" Then Dialog1.btnosh.Visible = True : Dialog1.btnors.Visible = True : Dialog1.Label5.Visible = True
                End If
                ' The retry suffix appears only when an error is recorded and the retry time is
                ' still in the future. The minutes are rounded, so 2.6 shows as 3.
                If myTokens(sn).oa_err <> "" AndAlso Date.Compare(myTokens(sn).oa_retry, Date.Now) > 0 Then
                    sql &= ", reîncearcă în " & Math.Round((myTokens(sn).oa_retry - Date.Now).TotalMinutes) & " minute"
                End If
                Dialog1.stoauth.Image = imag : Dialog1.rezoauth.Text = "OAuth " & sql
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a date string in the Eastern European time zone and encrypts "date,serial" with
    ''' aesdc, passing the same date string as the second argument. The result is URL-encoded into
    ''' the query. A 6-character reply is shown as the code, any other reply goes to probleme, and a
    ''' failed request shows nothing.
    ''' </summary>
    Public Sub oa_newcode()
        Dim sn = myCerts(Dialog1.fcert.Text).sn
        Dim dt = TimeZoneInfo.ConvertTime(Date.Now, TimeZoneInfo.FindSystemTimeZoneById("E. Europe Standard Time")).ToString("dd.MM.yyyy")
        Dim keys As New aesdc
        Dim ac As New accesswebpage With {.metoda = "GET", .url = "https://updates.example/oauth?newcode=" & Web.HttpUtility.UrlEncode(keys.Encrypt(dt & "," & sn, dt))}
        If ac.go Then
            If ac.raspuns.Length = 6 Then
                Dialog1.codsh.Text = ac.raspuns
            Else
                probleme(ac.raspuns)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Whichever branch runs, upSet is raised. selcert is called without ch, so button visibility
    ''' is left unchanged.
    ''' </summary>
    Public Sub oa_revoke()
        Dim sn = myCerts(Dialog1.fcert.Text).sn
        If myCerts(Dialog1.fcert.Text).ii = "OAuth" Or myTokens(sn).oa_access_token = "" Then
            myTokens(sn).oa_access_token = ""
            myTokens(sn).oa_share_key = ""
            myTokens(sn).oa_err = ""
            myTokens(sn).oa_retry = Nothing
        End If
        upSet = True
        selcert()
    End Sub
    ''' <summary>
    ''' The request is sent only when modpasiv is 0, and only a 64-character reply replaces the
    ''' share key. upSet is raised and the panel redrawn even when nothing changed.
    ''' </summary>
    Public Sub oa_refresh_share()
        Dim sn = myCerts(Dialog1.fcert.Text).sn
        If modpasiv = 0 Then
            Dim dt = TimeZoneInfo.ConvertTime(Date.Now, TimeZoneInfo.FindSystemTimeZoneById("E. Europe Standard Time")).ToString("dd.MM.yyyy")
            Dim keys As New aesdc
            Dim ac As New accesswebpage With {.metoda = "Get", .url = "https://updates.example/oauth?refresh_share=" & Web.HttpUtility.UrlEncode(keys.Encrypt(dt & "," & sn, dt))}
            If ac.go AndAlso ac.raspuns.Length = 64 Then
                myTokens(sn).oa_share_key = ac.raspuns
                Dialog1.btnors.Image = My.Resources.tick
            End If
        End If
        upSet = True
        selcert()
    End Sub

    ''' <summary>
    ''' Builds a multipart/form-data body by hand. Each selected grid row is looked up by serial
    ''' number in the current user's personal store and added as a PEM file part, then an "m" field
    ''' closes the body. The server reply is appended to updateserver and opened in the browser.
    ''' </summary>
    Public Sub cumpcer()
        If Environment.Is64BitOperatingSystem Then
            Dim err As String = ""
            Dim rasp As String = ""
            Dim ms As New MemoryStream
            Dim ac As New accesswebpage With {.url = "https://updates.example/uppem"}
            ' The random suffix makes a collision with the PEM text unlikely. The header carries
            ' the bare boundary, and body lines use it with the "--" prefix added below.
            Dim bndr As String = "---------------------------" & New Random().Next().ToString()

            ac.contenttype = "multipart/form-data; boundary=" & bndr
            bndr = "--" & bndr
            For ii As Integer = 0 To Dialog3.DataGridView1.Rows.Count - 1
                If CBool(Dialog3.DataGridView1.Rows.Item(ii).Cells("sel").Value) Then
                    Dim ser = Dialog3.DataGridView1.Rows.Item(ii).Cells("ser").Value
                    Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                    store.Open(OpenFlags.OpenExistingOnly)

                    Dim coll As New X509Certificate2Collection
                    ' Passing False for validOnly also finds expired certificates; only the first
                    ' match is exported.
                    coll = store.Certificates.Find(X509FindType.FindBySerialNumber, ser, False)

                    store.Close()
                    If coll.Count > 0 Then
                        Dim sb As New Text.StringBuilder()
                        sb.AppendLine("-----BEGIN CERTIFICATE-----")
                        ' PEM form: DER bytes as line-wrapped Base64 between the BEGIN and END
                        ' markers.
                        sb.AppendLine(Convert.ToBase64String(coll.Item(0).Export(X509ContentType.Cert), Base64FormattingOptions.InsertLineBreaks))
                        sb.AppendLine("-----END CERTIFICATE-----")
                        Dim bout As Byte() = Text.Encoding.UTF8.GetBytes(sb.ToString())

                        Dim cds As New Text.StringBuilder()
                        cds.Append(vbCrLf) : cds.Append(bndr) : cds.Append(vbCrLf)
                        cds.Append("Content-Disposition: form-data; name=" & Chr(34) & "cfile[]" & Chr(34) & "; filename=" & Chr(34) & ser & ".crt" & Chr(34) & vbCrLf)
                        cds.Append("Content-Type: application/octet-stream" & vbCrLf)
                        cds.Append(vbCrLf)
                        Dim bouz As Byte() = Text.Encoding.UTF8.GetBytes(cds.ToString())

                        ms.Write(bouz, 0, bouz.Length)
                        ms.Write(bout, 0, bout.Length)
                    End If
                End If
            Next
            ' An empty stream means no row was selected or no selected serial was found in the
            ' store.
            If ms.Length > 0 Then
                Dim sb As New Text.StringBuilder()
                sb.Append(vbCrLf) : sb.Append(bndr) : sb.Append(vbCrLf)
                sb.Append("Content-Disposition: form-data; name=" & Chr(34) & "m" & Chr(34) & vbCrLf)
                sb.Append(vbCrLf)
                sb.Append("uppem")
                sb.Append(vbCrLf)
                ' The closing delimiter is the boundary followed by "--", which ends the multipart
                ' body.
                sb.Append(bndr & "--" & vbCrLf)
                Dim bout As Byte() = Text.Encoding.UTF8.GetBytes(sb.ToString())

                ms.Write(bout, 0, bout.Length)

                Dim fkl As String = Text.Encoding.UTF8.GetString(ms.ToArray())
                ac.bytearray = ms.ToArray()

                ' Only a reply starting with "formular" counts as success, because that text is
                ' later appended to updateserver and opened.
                If ac.go AndAlso ac.raspuns.StartsWith("formular") Then
                    rasp = ac.raspuns
                Else
                    err &= ac.raspuns & " " & ac.err
                End If
            Else
                err = "Niciun certificat selectat!"
            End If
            If err = "" Then
                Try
                    Process.Start(updateserver & rasp)
                    Dialog3.Close()
                Catch ex As Exception
                    probleme("Pornirea browser-ului implicit a eșuat. " & ex.Message)
                End Try
            Else
                probleme(err)
                Exit Sub
            End If
        Else
            probleme("Înregistrarea poate fi efectuată numai de pe un PC cu Windows 64-bit. Dacă nu dețineți cel puțin 1 PC cu sistem de operare pe 64 bit în rețeaua dvs, BelriLix nu va funcționa!")
        End If
    End Sub

    ''' <summary>
    ''' Reads the "date_generale" and "inregistrare_scop_Tva" sections of one lookup record and
    ''' normalizes the name, phone, address, postal code, size group and tiptva. gettrez runs last
    ''' because it needs grupa and adresa.
    ''' </summary>
    Public Function j2cf(j) As oCf
        Dim cf As New oCf
        Dim jx = j.Item("date_generale")

        cf._id = Long.Parse(jx.Item("cui").ToString)
        cf.firma = str_dia(jx.Item("denumire").ToString.Replace("S.R.L.", "SRL").Replace("S.A.", "SA").Replace("?", "").Replace("*", "").Replace("""", "").Replace("  ", " ").ToUpper)
        cf.adresa = jx.Item("adresa").ToString
        cf.regcom = jx.Item("nrRegCom").ToString
        cf.tel = Regex.Replace(jx.Item("telefon").ToString, "[^\d]", "")
        ' Phone numbers keep digits only, and a leading "40" loses its first digit: "+40 711 222
        ' 333" becomes "40711222333", then "0711222333". A number not starting with "07" is
        ' dropped.
        If cf.tel.StartsWith("40") Then cf.tel = cf.tel.Substring(1)
        If Not cf.tel.StartsWith("07") Then cf.tel = ""
        ' A failed parse leaves caen at 0.
        Integer.TryParse(jx.Item("cod_CAEN").ToString, cf.caen)
        If Not caen_cdb.ContainsKey(cf.caen) Then cf.caen = 0

        cf.adresa = cf.adresa.Replace("MUNICIPIUL ", "")
        cf.adresa = cf.adresa.Replace("JUD. ", "")
        cf.adresa = str_dia(cf.adresa)
        cf.adresa = StrConv(cf.adresa, VbStrConv.ProperCase)
        ' After proper-casing, tokens that mix digits and letters are uppercased by upp, so "Bl
        ' 12a" becomes "Bl 12A".
        cf.adresa = Regex.Replace(cf.adresa, "\d+[A-Za-z]+|[A-Za-z]+\d+", AddressOf upp)
        cf.cp = jx.Item("codPostal").ToString
        ' A postal code is kept only when it is exactly 6 characters long.
        If cf.cp.Length <> 6 Then cf.cp = ""
        cf.grupa = "mici"
        If jx.Item("organFiscalCompetent").ToString.Contains("Marilor") Then cf.grupa = "mari"

        ' This line runs after the "Marilor" check, so an organ matching both rules ends up as
        ' "mijlocii".
        If jx.Item("organFiscalCompetent").ToString = "Direcţia Generală a Finanţelor Publice Municipiul Bucureşti" Or jx.Item("organFiscalCompetent").ToString.Contains("Mijlocii") Then cf.grupa = "mijlocii"
        ' tiptva stays at its default unless scpTVA is true. Within that case, it is 2 only when
        ' the registration state lacks "PUBLICI" and both the legal form and regcom are empty.
        If j.Item("inregistrare_scop_Tva").Item("scpTVA") Then
            cf.tiptva = 1
            If Not jx.Item("stare_inregistrare").ToString.Contains("PUBLICI") Then
                If jx.Item("forma_juridica").ToString = "" AndAlso cf.regcom = "" Then
                    cf.tiptva = 2
                End If
            End If
        End If
        cf.trez = gettrez(cf)
        Return cf
    End Function
    ''' <summary>
    ''' Returns an empty oCf when the CUI has 13 or more characters, the reply does not look like a
    ''' JSON object, or "found" is empty. The CUI is written unquoted next to today's date.
    ''' </summary>
    Public Function c2fa(cui As String) As oCf
        Dim cf As New oCf
        If cui.Length < 13 Then
            Dim rsp = get_tva("{""cui"":" & cui & ",""data"":""" & Date.Today.ToString("yyyy-MM-dd") & """}", True, True)
            If rsp.StartsWith("{") And rsp.EndsWith("}") Then
                Dim jr = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(rsp)
                ' Only the first record in "found" is mapped.
                If jr.containskey("found") AndAlso DirectCast(jr.Item("found"), Collections.ICollection).Count > 0 Then
                    cf = j2cf(jr.Item("found")(0))
                End If
            End If
        End If
        Return cf
    End Function

    ''' <summary>
    ''' The "mari" group always gets "700" without reading the address, and an address that does not
    ''' match the regex gives "".
    ''' </summary>
    Public Function gettrez(cf As oCf) As String
        gettrez = ""
        If cf.grupa = "mari" Then
            gettrez = ("700")
            Exit Function
        End If
        Dim mh As Match = reo_adres.Match(str_dia(cf.adresa))
        If mh.Success Then
            Dim jud As String = mh.Groups(1).Value
            Dim loc As String = mh.Groups(2).Value
            ' In Bucuresti, a single-character locality is a sector number, so "3" becomes "Sector
            ' 3".
            If jud = "Bucuresti" AndAlso loc.Length = 1 Then loc = "Sector " & loc
            ' Drops the "Sat" word and the name after it: "Sat Alfa Com. Beta" becomes "Com.
            ' Beta", and the loop below reduces it to "Beta".
            If loc.StartsWith("Sat ") Then loc = loc.Substring(loc.IndexOf(" ", 5) + 1)
            For Each q As String In {"Mun. ", "Ors. ", "Com. ", " Loc. "}
                If loc.IndexOf(q) >= 0 Then loc = loc.Substring(loc.IndexOf(q) + q.Length)
            Next
            loc = loc.Replace(" De ", " de ")
            For Each trz In trez_id
                If trz.Value.jud = jud Then
                    ' The "mijlocii" group matches on county alone through gr = 1, while "mici"
                    ' needs the cleaned locality to appear in locs.
                    If (cf.grupa = "mijlocii" AndAlso trz.Value.gr = 1) Or (cf.grupa = "mici" AndAlso trz.Value.locs.Contains(loc)) Then
                        gettrez = trz.Key
                        Exit Function
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' An empty result grants access. The check runs only when mySet.pasvcui is set and the request
    ''' is for another user or is not active. It then goes through user existence, the CUI list, vup
    ''' and the per-type flag, and any unknown tip is denied.
    ''' </summary>
    Public Function u2access(user As String, cui As Long, tip As String, Optional activ As Boolean = True) As String
        u2access = ""
        Dim uxist As Boolean = False
        If mySet.pasvcui = True AndAlso (user <> myUsername Or activ = False) Then
            u2access = "User-ul (" & user & ") "
            For Each u In mySet.users
                If u.Key = user Then
                    uxist = True
                    If u.Value.cuis.Contains(cui) Then
                        If u.Value.vup Then
                            If (tip = "Declarații" AndAlso u.Value.vde) _
                                    Or (tip = "Facturi" AndAlso u.Value.vfa) _
                                    Or (tip = "Transporturi" AndAlso u.Value.vtr) _
                                    Or (tip = "SPV" AndAlso u.Value.vsp) _
                                    Or (tip = "Outbox" AndAlso u.Value.vet) Then
                                u2access = ""
                                Exit Function
                            Else
                                u2access = "nu are drept la " & tip & " pentru " & cui
                                Exit Function
                            End If
                        Else
                            u2access = "nu are drept de a încărca fișiere nou"
                            Exit Function
                        End If
                    Else
                        u2access = u2access & "nu are acces la " & cui
                        Exit Function
                    End If
                End If
            Next
            If uxist = False Then u2access = u2access & "nu este înregistrat"
        End If
    End Function

    ''' <summary>
    ''' Serves as the MatchEvaluator for the address regex in j2cf.
    ''' </summary>
    Public Function upp(m As Match) As String
        Return m.ToString.ToUpper()
    End Function
    ''' <summary>
    ''' Disabling first cancels any pending call and restarts the interval, so a second call before
    ''' the tick replaces the earlier name. The default delay is 100 ms.
    ''' </summary>
    Public Sub nextseq(nx As String, Optional tt As Integer = 100)
        tm.Enabled = False
        nextoperation = nx
        tm.Interval = tt
        tm.Enabled = True
    End Sub
    ''' <summary>
    ''' The timer is stopped first so each call runs once. The name must be a parameterless method
    ''' callable through CallByName. Any exception is shown with its inner message, and End then
    ''' terminates the application.
    ''' </summary>
    Private Sub tk(sender As Object, e As EventArgs)
        tm.Enabled = False
        If nextoperation <> "" Then
            Try
                CallByName(Me, nextoperation, CallType.Method)
            Catch ex As Exception
                Dim m = ex.Message
                If Not IsNothing(ex.InnerException) Then m &= " " & ex.InnerException.Message
                MessageBox.Show("Eroare internă: " & Environment.NewLine & m, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
    End Sub

End Class
