' Nested in proces, these are data classes for messages, texts, print jobs, attachments, payments,
' certificates, localities and obligations, plus three working classes. accesswebpage sends one
' HTTP request using the shared certificate and token state in myCerts, myCurrentCert and
' myTokens. It follows redirects itself, files cookies into per-certificate containers chosen by
' URL substring, and returns the body as text in raspuns or bytes in bytearray. amefsUsed queries
' the "rz" and "de" Mongo collections for one oCf's nui values over a month or a twelve-month
' window. obligsVector only fixes its database, oCf and month key here.
Imports Text = System.Text
Imports IO = System.IO
Imports System.Xml
Imports System.Web
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes
Imports SharpCompress
Imports MailKit
Imports MimeKit
Imports System.Threading
Imports WK.Libraries.BetterFolderBrowserNS
Imports MailKit.Net.Smtp
Imports MailKit.Net.Pop3
Imports DnsClient

Partial Public Class proces
    Partial Public Class oEt
        Public Property data As Date
        Public Property expe As String
        Public Property dest As String
        Public Property firma As String
        Public Property cui As Long
        Public Property tip As String
        Public Property mesaj As String
        Public Property attas As List(Of oAtt)
        Public Property stare_tip As Integer
        Public Property stare_text As String
        Public Property time_start As Date
        Public Property time_stop As Date
        Public Property usn As String
    End Class
    Public Class oTx
        <BsonId>
        Public Property _id As ObjectId
        Public Property tip As String
        Public Property text As String = ""
    End Class
    Public Class oPr
        <BsonId>
        Public Property _id As ObjectId
        Public Property file_PDF As ObjectId
        Public Property stare_text As String = ""
        Public Property [delete] As Boolean = False
        Public Property srv As Boolean = True
        Public Property usn As String = ""
    End Class
    Public Class oAtt
        Public Property _id As ObjectId
        Public Property file As String
        ''' <summary>
        ''' Each new oAtt gets its own four-element array filled with -1, because a VB property
        ''' initializer runs once per instance.
        ''' </summary>
        Public Property sign As Integer() = {-1, -1, -1, -1}
    End Class
    Public Class oPlata
        Public Property cui As Long = 0
        Public Property buget As String = ""
        Public Property oblig As String = ""
        Public Property val As Decimal = 0
    End Class
    Class oCert
        Public sn As String = "" 'serial number
        Public su As String = "" 'subject
        Public ex As Date = #1/1/2011# 'expiry date
        Public cert As X509Certificate2 = Nothing 'certificatul
        ''' <summary>
        ''' go picks one of these four containers by URL substring, so sessions for different hosts
        ''' and different certificates keep separate cookies.
        ''' </summary>
        Public cook_egov As New CookieContainer 'ANAF
        Public cook_spv As New CookieContainer 'ANAF
        Public cook_ws As New CookieContainer 'ANAF
        Public cook_wa As New CookieContainer 'ANAF
        Public va As Boolean = False 'valid
        Public pk As Boolean = False 'fisier cheie privata
        Public ca As Boolean = False 'eliberat de lista ANAF
        ''' <summary>
        ''' When this equals "OAuth", go does not attach the client certificate, and it fails early
        ''' when no access token is available.
        ''' </summary>
        Public ii As String = "" 'Issuer Name
    End Class
    Class oTrz
        Public nume As String 'numele localitatii
        Public jud As String 'judetul
        Public gr As Integer 'gradul de rezidentialitate
        Public locs As List(Of String)
        Public Sub New()
            locs = New List(Of String)
        End Sub
    End Class
    Class oObl
        Public cod As String 'codul obligatiei
        Public iban As String 'IBAN
        Public des As String 'descriere
    End Class
    Private Class oTts
        'Dictionary - varza timp trimitere
        Public tip As New Dictionary(Of String, List(Of Long))
        ''' <summary>
        ''' Appends the whole seconds elapsed since start, with start first converted to local time,
        ''' under key. The list is created on first use. The Double from TotalSeconds is rounded
        ''' when stored as Long, so 12.6 seconds becomes 13. Because start is ByRef, the caller's
        ''' variable is then reset to Nothing, which is Date.MinValue.
        ''' </summary>
        Public Sub Add(ByVal key As String, ByRef start As Date)
            If Not tip.ContainsKey(key) Then
                tip.Add(key, New List(Of Long))
            End If
            tip(key).Add((Date.Now - start.ToLocalTime).TotalSeconds)
            start = Nothing
        End Sub
        ''' <summary>
        ''' Appends -1 under key, creating the list if needed. This puts a -1 entry beside the
        ''' elapsed-second values that the other overload records.
        ''' </summary>
        Public Sub Add(ByVal key As String, ok As Boolean)
            'reprezinta eroare - masoara instantaneu
            If Not tip.ContainsKey(key) Then
                tip.Add(key, New List(Of Long))
            End If
            tip(key).Add(-1)
        End Sub
    End Class

    Private Class oAu
        Public silent As Boolean = True
        Public rez As Integer = 0
    End Class

    Private Class accesswebpage
        Public request As HttpWebRequest
        Public response As HttpWebResponse

        Public url As String
        Public metoda As String = "POST" 'GET / POST / PUT
        Public contenttype As String = "application/x-www-form-urlencoded"
        Public stringdata As String = ""
        Public bytearray() As Byte = {}

        Public raspuns As String = ""
        Public savecookies As Boolean = False

        ''' <summary>
        ''' When True, the body is read into bytearray even for text, XML or JSON content types.
        ''' </summary>
        Public asbytearray = False

        ''' <summary>
        ''' The timeout is in milliseconds, so 20 seconds, and it applies to each request made
        ''' inside the redirect loop.
        ''' </summary>
        Public timeout As Integer = 20000
        Public err As String = ""

        ''' <summary>
        ''' Returns True with raspuns or bytearray filled, or False with a message in err. Callers
        ''' set url, metoda and the body fields first. url is overwritten with the final address
        ''' after rewriting and redirects.
        ''' </summary>
        Function go() As Boolean 'accesspage
            Dim tur As String = ""
            Dim useCert As Boolean = True

            ' tur is the current certificate's serial number and serves as the key into myTokens.
            ' With no current certificate it stays "".
            If myCerts.ContainsKey(myCurrentCert) Then
                tur = myCerts(myCurrentCert).sn
                If myCerts(myCurrentCert).ii = "OAuth" Then
                    useCert = False
                End If
            End If

            ' For FCTEL or ETRANSPORT URLs that have a token entry, a non-empty access token moves
            ' both webservice hosts to the api host, which later receives the Bearer header. An
            ' empty token under an OAuth certificate fails at once with the token's error text. An
            ' empty token with a real certificate keeps the original host.
            If url.Contains("FCTEL") Or url.Contains("ETRANSPORT") Then
                If myTokens.ContainsKey(tur) Then
                    If myTokens(tur).oa_access_token <> "" Then
                        url = url.Replace("https://webserviceapl.anaf.ro/", "https://api.anaf.ro/").Replace("https://webservicesp.anaf.ro/", "https://api.anaf.ro/")
                    Else
                        If Not useCert Then
                            err = "OAuth indisponibil: " & myTokens(tur).oa_err
                            Return False
                        End If
                    End If
                End If
            End If

            err = ""
            Try
                Dim rStream As IO.Stream
                Do
                    ' A new HttpWebRequest is built on every pass because one request object can
                    ' be sent only once. AllowAutoRedirect is off, so each redirect hop passes
                    ' through the cookie-saving code below.
                    request = DirectCast(WebRequest.Create(webhost(url)), HttpWebRequest)
                    ' A proxy is used only for two specific vendor hosts, and only when myProxy is
                    ' non-empty.
                    If (url.Contains("vendor-app.example") Or url.Contains("vendor-partner.example")) AndAlso myProxy <> "" Then
                        'trebuie sa medieze prin proxy
                        request.Proxy = New WebProxy With {
                            .Address = New Uri("http://" & myProxy)
                        }
                    End If
                    request.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
                    request.Timeout = timeout
                    request.AllowAutoRedirect = False
                    request.KeepAlive = True
                    request.UserAgent = USAG
                    If url.Contains("anaf.ro") Then
                        request.UserAgent = USAG_AN
                    End If

                    request.Method = metoda

                    ' Headers and cookies are chosen only when a certificate is current. The first
                    ' matching substring wins, so the webserviced and webserviceapl containers are
                    ' checked before the generic "anaf" one. StareD112 URLs get no container, and
                    ' api.anaf URLs get the Bearer header instead.
                    If myCurrentCert <> "" Then
                        If url.Contains("api.anaf") Then
                            request.Headers.Add("Authorization", "Bearer " & myTokens(tur).oa_access_token)
                        ElseIf url.Contains("mfinante") Then
                            request.CookieContainer = myCerts(myCurrentCert).cook_egov
                        ElseIf url.Contains("webserviced") Then
                            request.CookieContainer = myCerts(myCurrentCert).cook_ws
                        ElseIf url.Contains("webserviceapl") Then
                            request.CookieContainer = myCerts(myCurrentCert).cook_wa
                        ElseIf url.Contains("StareD112") Then
                            'fara cook
                        ElseIf url.Contains("anaf") Then
                            request.CookieContainer = myCerts(myCurrentCert).cook_spv
                        ElseIf url.Contains("ONRC") Then
                            request.CookieContainer = onrcCooks
                        End If
                        ' The client certificate is attached only for https URLs, never for the
                        ' update server, and never for an OAuth entry.
                        If useCert AndAlso url.Contains("https:") AndAlso Not url.Contains(updateserver) Then
                            If myCerts.ContainsKey(myCurrentCert) Then
                                request.ClientCertificates.Add(myCerts(myCurrentCert).cert)
                            End If
                        End If
                    End If

                    ' The UTF-8 bytes of stringdata are used only while bytearray is empty. After
                    ' a redirect bytearray is no longer empty, so the next pass posts the same
                    ' bytes again. For example, "a=1" gives 3 bytes and ContentLength 3.
                    If metoda = "POST" Then
                        If bytearray.Length = 0 Then
                            bytearray = Text.Encoding.UTF8.GetBytes(stringdata)
                        End If
                        request.ContentType = contenttype
                        request.ContentLength = bytearray.Length
                        'Transmit
                        rStream = request.GetRequestStream()
                        rStream.Write(bytearray, 0, bytearray.Length)
                        rStream.Close()
                    End If

                    ' GetResponse throws WebException for error status codes, so those cases end
                    ' in the first Catch.
                    response = DirectCast(request.GetResponse(), HttpWebResponse)
                    Dim location As String = response.Headers.Get("Location")

                    ' Cookies go into the same container the request used, except that api.anaf
                    ' URLs also contain "anaf" and so land in cook_spv. Cookies named MRHSHint are
                    ' never stored.
                    If savecookies AndAlso myCurrentCert <> "" Then
                        'Cookie
                        Dim myCookies As CookieCollection = response.Cookies
                        For Each Cook As Cookie In myCookies
                            If Cook.Name <> "MRHSHint" Then
                                If url.Contains("mfinante") Then
                                    myCerts(myCurrentCert).cook_egov.Add(Cook)
                                ElseIf url.Contains("webserviced") Then
                                    myCerts(myCurrentCert).cook_ws.Add(Cook)
                                ElseIf url.Contains("webserviceapl") Then
                                    myCerts(myCurrentCert).cook_wa.Add(Cook)
                                ElseIf url.Contains("StareD112") Then
                                    'fara cook
                                ElseIf url.Contains("anaf") Then
                                    myCerts(myCurrentCert).cook_spv.Add(Cook)
                                ElseIf url.Contains("ONRC") Then
                                    onrcCooks.Add(Cook)
                                End If
                            End If
                        Next
                    End If

                    ' Location is resolved against the current url, so a relative value "c" under
                    ' the path /a/b gives /a/c. The loop runs again only for 302 and 301 status
                    ' codes.
                    If location <> "" Then
                        url = New Uri(New Uri(url), location).ToString()
                        response.Close()
                    End If
                Loop While response.StatusCode = HttpStatusCode.Found Or response.StatusCode = HttpStatusCode.MovedPermanently

                rStream = response.GetResponseStream()
                bytearray = {}
                raspuns = ""
                ' A body counts as text when its content type contains "text/", "xml" or
                ' "application/json", unless asbytearray is set. Any other body is collected as
                ' bytes, and raspuns stays "".
                If (response.ContentType.Contains("text/") Or _
                    response.ContentType.Contains("xml") Or _
                    response.ContentType.Contains("application/json")) And _
                    Not asbytearray Then
                    'textuale
                    Dim raspread As New IO.StreamReader(rStream)
                    raspuns = raspread.ReadToEnd
                    raspread.Close()
                Else
                    'workaround pentru bug .NET cky.chunked / incomplete chunked encoding
                    Dim buff(4096) As Byte
                    Dim rez As Integer
                    Dim ms As New IO.MemoryStream
                    Do
                        rez = rStream.Read(buff, 0, 4096)
                        If rez > 0 Then
                            ms.Write(buff, 0, rez)
                        End If
                    Loop While rez > 0
                    bytearray = ms.ToArray
                End If
                rStream.Close()
                response.Close()


                ' This check uses the final url after any redirects. A binary body also leaves
                ' raspuns empty, so it can trigger the maintenance error too.
                If (raspuns.Length = 0 AndAlso url.Contains("mentenanta")) Or url.Contains("hangup") Then
                    'are mentenanta
                    err = "Server indisponibil / mentenanță"
                    Return False
                End If

                ' Clearing the token means the next FCTEL or ETRANSPORT call either fails early
                ' under OAuth or keeps its original host.
                If url.Contains("api.anaf") Then
                    If raspuns.Contains("error_description") Then
                        myTokens(tur).oa_access_token = ""
                    End If
                End If

            Catch ex As WebException
                ' err takes the server's error body when there is one and falls back to the
                ' exception message. A Forbidden result on the api host also clears the token.
                If Not IsNothing(ex.Response) Then
                    Using reader As New IO.StreamReader(ex.Response.GetResponseStream)
                        err = reader.ReadToEnd()
                    End Using
                End If
                If err = "" Then
                    err = ex.Message
                End If
                If url.Contains("api.anaf") Then
                    If err.Contains("Forbidden") Then
                        myTokens(tur).oa_access_token = ""
                    End If
                End If
                Return False
            Catch ex As Exception
                err = ex.Message
                Return False
            Finally
                ' Finally also runs on the early Returns inside the Try, so the response is closed
                ' on every path.
                If Not IsNothing(response) Then
                    response.Close()
                End If
            End Try

            ' This check is reached only after the Try completes normally. A body containing the
            ' unauthorized-user text is discarded and reported as a failure.
            If raspuns.Contains("Utilizator neautorizat.") Then
                raspuns = ""
                err = "Utilizator neautorizat."
                Return False
            Else
                Return True
            End If
        End Function
    End Class

    Public Class oFormular
        ''' <summary>
        ''' The fields above the iesiri comment are inputs. msg, out and ok are filled in as
        ''' results.
        ''' </summary>
        Public copyDe As oDe = Nothing
        Public formId As oFo = Nothing
        Public cui As Long = 0
        Public luna As String = ""
        Public iban As String = ""
        'iesiri
        Public msg As String = ""
        Public out As String = ""
        Public ok As Boolean = False
    End Class

    Public Class amefsUsed
        Private mydb As IMongoDatabase
        Private myCf As oCf
        Private myanlu As Date
        Private myluan As String

        ''' <summary>
        ''' isrec stays 0 until getAmefsDeclaredUnused finds a matching declaration and sets it to
        ''' 1.
        ''' </summary>
        Public isrec As Integer
        Public Sub New(ByRef db As IMongoDatabase, cf As oCf, anlu As Date)
            mydb = db
            myCf = cf
            myanlu = anlu
            ' myluan uses the zero-padded "yyyy.MM" form, so string comparisons on luna values
            ' sort in the same order as the months.
            myluan = anlu.ToString("yyyy.MM")
        End Sub
        ''' <summary>
        ''' Returns the sorted distinct union of two sources. The first is the nui of rz documents
        ''' dated from 12 months before anlu up to, but not including, one month after it. The
        ''' second is the amef entries of F4109 declarations with stare_tip 20 or 19 and luna from
        ''' 12 months before anlu through myluan inclusive.
        ''' </summary>
        Public Function getAmefsIn12L() As List(Of Long)
            Dim rez As New List(Of Long)
            Dim col As IMongoCollection(Of oRz) = mydb.GetCollection(Of oRz)("rz")
            Dim cold As IMongoCollection(Of oDe) = mydb.GetCollection(Of oDe)("de")
            Dim fil = {
                    Builders(Of oRz).Filter.Eq("cui", myCf._id),
                    Builders(Of oRz).Filter.Gte("data", myanlu.AddMonths(-12)),
                    Builders(Of oRz).Filter.Lt("data", myanlu.AddMonths(1))
                }
            Dim ors = col.Find(Builders(Of oRz).Filter.And(fil)).ToList
            For Each mrz As oRz In ors
                If Not rez.Contains(mrz.nui) Then
                    rez.Add(mrz.nui)
                End If
            Next
            'declaratiile M390
            Dim dis = cold.Find(Builders(Of oDe).Filter.And({
                                Builders(Of oDe).Filter.Eq("cui", myCf._id),
                                Builders(Of oDe).Filter.Eq("tip", "F4109"),
                                Builders(Of oDe).Filter.Gte("luna", myanlu.AddMonths(-12).ToString("yyyy.MM")),
                                Builders(Of oDe).Filter.Lte("luna", myanlu.ToString("yyyy.MM")),
                                Builders(Of oDe).Filter.In("stare_tip", {20, 19})
                                })).ToList
            For Each mrz As oDe In dis
                For Each nui As String In mrz.amef.Split(",")
                    ' Only entries exactly 10 characters long are parsed, and the others are
                    ' skipped. Long.Parse throws if such an entry is not numeric.
                    If nui.Length = 10 Then
                        Dim lnui As Long = Long.Parse(nui)
                        If Not rez.Contains(lnui) Then
                            rez.Add(lnui)
                        End If
                    End If
                Next
            Next
            rez.Sort()
            Return rez
        End Function
        ''' <summary>
        ''' Starts from the obe of vector entries with cat 0 that are active in myluan: luna_start
        ''' is at or before it, and luna_stop is at or after it or empty. Every nui that has an rz
        ''' document dated within the month is then removed. The result is the active entries with
        ''' no record for that month.
        ''' </summary>
        Public Function getAmefsUnused() As List(Of Long)
            Dim rez As New List(Of Long)
            For Each mvc As oVect In myCf.vector
                If mvc.cat = 0 Then
                    If mvc.luna_start <= myluan AndAlso
                        (mvc.luna_stop >= myluan Or mvc.luna_stop = "") Then
                        If Not rez.Contains(mvc.obe) Then
                            rez.Add(mvc.obe)
                        End If
                    End If
                End If
            Next
            Dim col As IMongoCollection(Of oRz) = mydb.GetCollection(Of oRz)("rz")
            Dim fil = {
                    Builders(Of oRz).Filter.Eq("cui", myCf._id),
                    Builders(Of oRz).Filter.Gte("data", myanlu),
                    Builders(Of oRz).Filter.Lt("data", myanlu.AddMonths(1))
                }
            Dim ors = col.Find(Builders(Of oRz).Filter.And(fil)).ToList
            For Each mrz As oRz In ors
                Dim s As String = mrz.nui.ToString
                If rez.Contains(s) Then
                    rez.Remove(s)
                End If
            Next
            rez.Sort()
            Return rez
        End Function
        Public Function getAmefsDeclaredUnused() As List(Of Long)
            Dim rez As New List(Of Long)
            ' Takes the single F4109 declaration for exactly myluan with stare_tip 20 or 19, and
            ' the descending sort picks the one with the highest recip_id. When none exists, the
            ' method returns an empty list and isrec is left unchanged.
            Dim mde As oDe = mydb.GetCollection(Of oDe)("de").Find(
                Builders(Of oDe).Filter.And({
                                            Builders(Of oDe).Filter.Eq("cui", myCf._id),
                                            Builders(Of oDe).Filter.Eq("tip", "F4109"),
                                            Builders(Of oDe).Filter.Eq("luna", myluan),
                                            Builders(Of oDe).Filter.In("stare_tip", {20, 19})
                                            })).Sort(Builders(Of oDe).Sort.Descending("recip_id")).FirstOrDefault()
            If Not IsNothing(mde) Then
                isrec = 1
                For Each nui As String In mde.amef.Split(",")
                    If nui.Length = 10 Then
                        Dim lnui As Long = Long.Parse(nui)
                        If Not rez.Contains(lnui) Then
                            rez.Add(lnui)
                        End If
                    End If
                Next
            End If
            rez.Sort()
            Return rez
        End Function
    End Class
    Partial Public Class obligsVector
        Private mydb As IMongoDatabase
        Private myCf As oCf
        Private anlu As Date
        Public myluan As String

        ''' <summary>
        ''' These SortedDictionary fields keep their string keys in sorted order, and they start
        ''' empty.
        ''' </summary>
        Public obls As New SortedDictionary(Of String, Boolean)
        Public opls As New SortedDictionary(Of String, Boolean)
        Public des As New List(Of oDe)
        Public ids As New List(Of ObjectId)

        Public Sub New(ByRef db As IMongoDatabase, cf As oCf, Optional al As Date = Nothing)
            mydb = db
            myCf = cf
            ' Omitting al, or passing Date.MinValue, selects the first day of the current month.
            ' Any other date is kept as given, and myluan takes its year and month.
            If al = Nothing Then
                al = New Date(Date.Today.Year, Date.Today.Month, 1)
            End If
            anlu = al
            myluan = anlu.ToString("yyyy.MM")
        End Sub
    End Class
End Class
