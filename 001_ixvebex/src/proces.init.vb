Imports System.Text.RegularExpressions
Imports System.Security.Cryptography.X509Certificates
Imports MongoDB.Driver

Partial Public Class proces
    ''' <summary>
    ''' The authorisation server. accesswebpage sends requests through myProxy (the proxy typed in
    ''' Dialog3) only for the vendor hosts, so the server is addressed by one of them.
    ''' </summary>
    Const authserver As String = "https://www.vendor-app.example/"

    ''' <summary>
    ''' SplashScreen1 reads versiune on its own thread, before Form1 loads and calls init, so the
    ''' version is set when Form1.pr is created.
    ''' </summary>
    Public Sub New()
        versiune = Reflection.Assembly.GetExecutingAssembly().GetName().Version
    End Sub

    ''' <summary>
    ''' Start-up, called from Form1_Load: sets the paths, the user, the empty lists and the
    ''' sequencer, reads myset.xml, connects to MongoDB, then queues the first certificate check,
    ''' which goes on through initr.
    ''' </summary>
    Public Sub init()
        AppPath = Application.StartupPath & "\"
        AppData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\IxveBex\"
        IO.Directory.CreateDirectory(AppData & "temp\")
        ' The same file gui_belrilix compares against; a different time there means a new build.
        myExeDate = New IO.FileInfo(AppPath & "ixvebex.exe").LastWriteTimeUtc
        ' Cleaned the same way as in belrilix6export, so both log in to MongoDB with one user.
        myUsername = Regex.Replace(sysu.GetUsername(Process.GetCurrentProcess.SessionId, True), "[^\w\-_\\ ]", "")

        ' A start with a parameter is unattended: Dialog3 is skipped when authorised, and initr
        ' keeps retrying an unreachable server instead of ending after 10 minutes.
        Dim args As String() = Environment.GetCommandLineArgs()
        myparamID = If(args.Length > 1, args(1), "")
        mySkip = myparamID <> ""
        ' initr counts ct down only while Dialog3 is shown; a skipped dialog must not hold the start.
        If mySkip Then Dialog3.ct = 0
        ' The start of the 10-minute retry window of initr.
        upx = Date.Now
        myIP = "N/A"
        myInfobox = ""
        myCurrentCert = ""

        ' Defaults for a missing myset.xml; set_load_user replaces them.
        myMongo = "mongodb://localhost/ixvebex"
        myMongoAut = ""
        myLimit = 300
        myPrint = ""
        mgpa = {"belrilix6adm", "YOUR_DB_ADMIN_PASSWORD_30CHARS"}

        ROtime = TimeZoneInfo.FindSystemTimeZoneById("E. Europe Standard Time")
        inPasivMin = 10
        stareroot = "https://www.anaf.ro/"
        html_strip = New Regex("<[^>]*>")
        ' Groups: 1 county, 2 locality (only the number for a Bucharest "Sector"), 3 street,
        ' 4 number, 5 block, 6 staircase, 7 floor, 8 apartment; e.g. "Cluj, Mun. Cluj-Napoca,
        ' Str. Memorandumului, Nr.28, Bl. A, Sc. 1, Et. 2, Ap. 5".
        reo_adres = New Regex("^\s*(?:Jud\.\s*)?([^,]+?)\s*,\s*(?:Sector )?([^,]+?)\s*" &
                              "(?:,\s*(?!\s|[Nn]r\.|[Bb]l\.|[Ss]c\.|[Ee]t\.|[Aa]p\.)([^,]*?)\s*)?" &
                              "(?:,\s*[Nn]r\.?\s*([^,]*?)\s*)?(?:,\s*[Bb]l\.?\s*([^,]*?)\s*)?" &
                              "(?:,\s*[Ss]c\.?\s*([^,]*?)\s*)?(?:,\s*[Ee]t\.?\s*([^,]*?)\s*)?" &
                              "(?:,\s*[Aa]p\.?\s*([^,]*?)\s*)?(?:,.*)?$")

        csCerts = New SortedDictionary(Of String, oCert)
        myCerts = New SortedDictionary(Of String, oCert)
        myTokens = New Dictionary(Of String, oTkn)
        ces = New SortedList(Of String, String)
        myFilterCui = New List(Of Long)
        qrs = New Dictionary(Of String, List(Of Date))
        tts = New oTts
        dukex = New List(Of String)
        formulare = New List(Of oFo)
        trez_id = New Dictionary(Of String, oTrz)
        caen_cdb = New Dictionary(Of String, String)
        swift_id = New Dictionary(Of String, String)
        onrc_cod = New Dictionary(Of String, String)
        cursvalutar = New Dictionary(Of String, Decimal)

        tm = New Timer
        AddHandler tm.Tick, AddressOf tk

        SSProgress("Setări")
        set_load_user()
        SSProgress("Baza de date")
        mongo_connect()
        ' The licence check runs from the sequencer, once Form1's message loop runs.
        nextseq("initc")
    End Sub

    ''' <summary>
    ''' Shows a step of the start on the splash screen, while it is still open.
    ''' </summary>
    Public Sub SSProgress(s As String)
        Dim ss As SplashScreen1 = My.Application.SplashScreen
        ' The splash runs on its own thread and may not have its window yet.
        If Not IsNothing(ss) AndAlso ss.IsHandleCreated Then ss.Invoke(New Action(Of String)(AddressOf ss.SetProgress), s)
    End Sub

    ''' <summary>
    ''' Collects the certificates of the user (and the OAuth entries kept in mySet.tokens), asks
    ''' the authorisation server which of them hold a BelriLix licence and hands the result to
    ''' initr: 0 no certificate, 2 server unreachable or refusing, 3 no licence, 4 licence only on
    ''' OAuth entries, 5 authorised.
    ''' </summary>
    Public Sub initc()
        SSProgress("Certificate")
        csCerts.Clear()
        ' ReadOnly without OpenExistingOnly also opens a store that was never created.
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        For Each c As X509Certificate2 In store.Certificates
            ' su is "Nume (Email)", as Dialog3's grid heads it and Dialog28 and Dialog7 cut it at "(".
            Dim oc As New oCert With {
                .sn = c.SerialNumber,
                .su = c.GetNameInfo(X509NameType.SimpleName, False) & " (" & c.GetNameInfo(X509NameType.EmailName, False) & ")",
                .ii = c.GetNameInfo(X509NameType.SimpleName, True),
                .ex = c.NotAfter,
                .cert = c,
                .pk = c.HasPrivateKey
            }
            csCerts(oc.su & " " & oc.sn) = oc
        Next
        store.Close()
        ' A serial with a share key and no certificate here is used through OAuth (code from
        ' Dialog3 or settings shared in the database). It has no key or issuer to check.
        For Each t In mySet.tokens
            If t.Value.oa_share_key <> "" AndAlso Not csCerts.Values.Any(Function(x) x.sn = t.Key) Then
                csCerts(t.Value.subiect & " " & t.Key) = New oCert With {.sn = t.Key, .su = t.Value.subiect, .ii = "OAuth", .ex = t.Value.expira, .pk = True, .ca = True}
            End If
        Next
        If csCerts.Count = 0 Then
            initr(0)
            Exit Sub
        End If

        myIP = iplocal()
        SSProgress("Autorizare")
        ' Request: the build date, the user and the serials with their issuers. Answer:
        ' <belrilix><cert sn="..." va="1" ca="1"/>...</belrilix>, va = licensed, ca = issuer
        ' accepted; a serial left out is not licensed.
        Dim sns As New List(Of String), iis As New List(Of String)
        For Each c In csCerts.Values
            sns.Add(c.sn)
            iis.Add(Web.HttpUtility.UrlEncode(c.ii))
        Next
        Dim ap As New accesswebpage With {
            .url = authserver & "auth6.php",
            .stringdata = "ver=" & Web.HttpUtility.UrlEncode(myExeDate.ToString("yyyy-MM-dd HH:mm")) & "&usr=" & Web.HttpUtility.UrlEncode(myUsername) &
                "&sns=" & String.Join(",", sns) & "&iis=" & String.Join(",", iis)
        }
        If Not ap.go Then
            myInfobox = ap.err
            initr(2)
            Exit Sub
        End If
        Dim xml As New System.Xml.XmlDocument
        Try
            xml.LoadXml(ap.raspuns)
        Catch ex As Exception
            myInfobox = ex.Message
            initr(2)
            Exit Sub
        End Try
        For Each el As System.Xml.XmlElement In xml.SelectNodes("/belrilix/cert")
            For Each c In csCerts.Values
                If c.sn = el.GetAttribute("sn") Then
                    ' Signing needs the private key, so a licence without it is not usable.
                    c.va = el.GetAttribute("va") = "1" AndAlso c.pk
                    If c.ii <> "OAuth" Then c.ca = el.GetAttribute("ca") = "1"
                End If
            Next
        Next
        Dim stare As Integer = 3
        For Each c In csCerts.Values
            If c.va Then
                If c.ii <> "OAuth" Then
                    stare = 5
                ElseIf stare = 3 Then
                    stare = 4
                End If
            End If
        Next
        initr(stare)
    End Sub

    ''' <summary>
    ''' The IPv4 address of this PC, shown by initr when the server cannot be reached; "N/A"
    ''' without a network.
    ''' </summary>
    Private Function iplocal() As String
        iplocal = "N/A"
        If Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then
            Try
                For Each a In Net.Dns.GetHostAddresses(Net.Dns.GetHostName())
                    If a.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(a) Then Return a.ToString
                Next
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' Uses the 6-digit access code typed in Dialog3 (made by oa_newcode on the PC that holds the
    ''' token): the relay answers {"sn":..,"subiect":..,"share_key":..}, which is stored in the
    ''' settings as an OAuth entry, and the certificates are checked again. Any other answer is a
    ''' refusal and is shown.
    ''' </summary>
    Public Sub oa_usecode(cod As String)
        Dim dt = TimeZoneInfo.ConvertTime(Date.Now, TimeZoneInfo.FindSystemTimeZoneById("E. Europe Standard Time")).ToString("dd.MM.yyyy")
        Dim keys As New aesdc
        Dim ac As New accesswebpage With {.metoda = "GET", .url = "https://updates.example/oauth?usecode=" & Web.HttpUtility.UrlEncode(keys.Encrypt(dt & "," & cod, dt))}
        If ac.go AndAlso ac.raspuns.StartsWith("{") AndAlso ac.raspuns.EndsWith("}") Then
            Dim json = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(ac.raspuns)
            If json.containskey("sn") AndAlso json.containskey("subiect") AndAlso json.containskey("share_key") Then
                Dim sn As String = json("sn")
                If Not mySet.tokens.ContainsKey(sn) Then mySet.tokens.Add(sn, New oTkn)
                mySet.tokens(sn).subiect = json("subiect")
                ' Stored encrypted with the serial number, as set_load_db does.
                mySet.tokens(sn).oa_share_key = keys.Encrypt(json("share_key"), sn)
                db.GetCollection(Of oSy)("sy").ReplaceOne(Builders(Of oSy).Filter.Eq("_id", 0), mySet)
                Dialog3.codsh.Text = ""
                nextseq("initc", 100)
                Exit Sub
            End If
        End If
        probleme("Codul de acces nu a fost acceptat: " & If(ac.raspuns <> "", ac.raspuns, ac.err))
    End Sub

    ''' <summary>
    ''' Starts the program again (new build on disk, other database). The workers are stopped
    ''' first and waited for; Form1 then saves myset.xml while closing.
    ''' </summary>
    Public Sub restart()
        If Not IsNothing(bgt) Then bgt.CancelAsync()
        If Not IsNothing(bgt_pr) Then bgt_pr.CancelAsync()
        If Not IsNothing(bgt) OrElse Not IsNothing(bgt_pr) Then
            nextseq("restart", 1000)
            Exit Sub
        End If
        Application.Restart()
    End Sub

    ''' <summary>
    ''' Reloads without restarting (new connection string, certificates changed): the workers
    ''' are stopped and waited for, MongoDB is connected again, and the start goes again through
    ''' the certificate check (or, in passive mode, straight to checkupdate), which ends in start2.
    ''' </summary>
    Public Sub reload()
        If Not IsNothing(bgt) Then bgt.CancelAsync()
        If Not IsNothing(bgt_pr) Then bgt_pr.CancelAsync()
        If Not IsNothing(bgt) OrElse Not IsNothing(bgt_pr) Then
            nextseq("reload", 1000)
            Exit Sub
        End If
        mongo_connect()
        If modpasiv = 2 Then
            modp(2)
        Else
            initc()
        End If
    End Sub
End Class
