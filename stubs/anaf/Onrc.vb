' Stand-in for the Trade Register's portal (portal.onrc.ro, ONRCPortalWeb) that bgt_onrc reads
' for each company's notices ("semnale"): the search page (login page without a session), the
' login (CheckGdpr), the search by CUI and the page of the company's notices. Accounts come from
' data/onrc/conturi.txt (user, password) and notices from data/onrc/semnale.txt (CUI, date, notice
' text), both tab-separated. Sessions are kept in memory (cookie JSESSIONID).
Imports System.Net

Public Module Onrc
    Private Const Web As String = "https://portal.onrc.ro/ONRCPortalWeb/appmanager/myONRC/wicket/"
    ''' <summary>Session id: the user logged in and the CUI of the last search.</summary>
    Private ReadOnly sesiuni As New Dictionary(Of String, String())

    Private Function Pagina(titlu As String, corp As String) As Resp
        Return Resp.Text("<!DOCTYPE html>" & vbLf & "<html><head><meta charset=""utf-8""><title>" & titlu & " - ONRC</title></head><body>" & vbLf & corp & vbLf & "</body></html>", "text/html; charset=utf-8")
    End Function

    Private Function Sesiune(r As Req) As String
        Dim c = If(r.Headers("Cookie"), "")
        Dim m = RegularExpressions.Regex.Match(c, "JSESSIONID=([0-9a-f]+)")
        SyncLock Gate
            If m.Success AndAlso sesiuni.ContainsKey(m.Groups(1).Value) Then Return m.Groups(1).Value
        End SyncLock
        Return Nothing
    End Function

    Private Function Autentificare(mesaj As String) As Resp
        Return Pagina("Autentificare", "<h1>Autentificare</h1>" & mesaj & vbLf &
            "<form method=""post"" action=""" & "https://portal.onrc.ro/ONRCPortalWeb/CheckGdpr" & """>" &
            "<input name=""j_username""><input type=""password"" name=""j_password""><input type=""submit"" value=""Intră în cont""></form>")
    End Function

    ''' <summary>Login: j_username and j_password against data/onrc/conturi.txt.</summary>
    <Route("portal.onrc.ro", "/ONRCPortalWeb/CheckGdpr")>
    Public Function Login(r As Req) As Resp
        Dim u = r.Query("j_username"), p = r.Query("j_password")
        If r.Method = "POST" Then u = r.Form()("j_username") : p = r.Form()("j_password")
        Dim ok = File.ReadAllLines(Shipped("onrc/conturi.txt")).Any(Function(l) l = u & vbTab & p)
        If Not ok OrElse u = "" Then Return Autentificare("<p class=""eroare"">Autentificare eșuată: utilizator sau parolă greșită.</p>")
        Dim sid = Guid.NewGuid().ToString("N")
        SyncLock Gate
            sesiuni(sid) = {u, ""}
        End SyncLock
        Dim res = Pagina("Contul meu", "<p>Sunteți autentificat ca " & WebUtility.HtmlEncode(u) & ".</p>")
        res.Headers("Set-Cookie") = "JSESSIONID=" & sid & "; Path=/"
        Return res
    End Function

    ''' <summary>
    ''' The search for notices: without a session the login page; the search form (GET with
    ''' wicket:bookmarkablePage); its POST (cui) gives the company with a link to its notices when
    ''' it has any; the link (GET with wicket:interface) lists them.
    ''' </summary>
    <Route("portal.onrc.ro", "/ONRCPortalWeb/appmanager/myONRC/wicket/")>
    Public Function Semnale(r As Req) As Resp
        Dim sid = Sesiune(r)
        If sid Is Nothing Then Return Autentificare("")
        Dim s As String()
        SyncLock Gate
            s = sesiuni(sid)
        End SyncLock
        Dim antet = "<div class=""cont"">Sunteți autentificat ca " & WebUtility.HtmlEncode(s(0)) & "</div>" & vbLf
        Dim intf = If(r.Query("wicket:interface"), "")
        If r.Method = "POST" Then
            Dim cui = r.Form()("cui")
            SyncLock Gate
                s(1) = cui
            End SyncLock
            Dim n = Notificari(cui).Count
            Dim rand As String
            If n > 0 Then
                rand = "<td>" & vbLf & "                                            <a href=""" & WebUtility.HtmlEncode(Web & "?wicket:interface=:2:rezultate:1:semnale%3A1::ILinkListener::") & """>" & n & If(n = 1, " semnal", " semnale") & "</a>" & vbLf & "</td>"
            Else
                rand = "<td>Nu există semnale</td>"
            End If
            Return Pagina("Căutare semnal", antet & "<table class=""rezultate""><tr><th>CUI</th><th>Semnale</th></tr>" & vbLf & "<tr><td>" & WebUtility.HtmlEncode(cui) & "</td>" & rand & "</tr></table>")
        End If
        If intf.Contains("ILinkListener") Then
            Dim t As New StringBuilder
            t.Append("<table class=""semnale""><tr><th>Nr.</th><th>Semnal</th><th>Data</th></tr>" & vbLf)
            Dim i = 0
            For Each x In Notificari(s(1))
                i += 1
                t.Append("<tr><td><div>" & i & "</div></td>" & vbLf & "<td><div>" & WebUtility.HtmlEncode(x(2)) & "</div></td><td><div>" & x(1) & "</div></td></tr>" & vbLf)
            Next
            t.Append("</table>")
            Return Pagina("Semnale", antet & t.ToString())
        End If
        Return Pagina("Căutare semnal", antet & "<form method=""post"" action=""" & WebUtility.HtmlEncode(Web & "?wicket:interface=:1:cautare::IFormSubmitListener::") & """>" & vbLf &
            "<label>Criteriu de căutare</label><input type=""hidden"" name=""cautare"" value=""x""><select name=""judet""></select><input name=""denumire""><input name=""cui"">" &
            "<select name=""tipJ""></select><input name=""numarInmatriculare""><input name=""anInmatriculare""><input type=""submit"" value=""Caută""></form>")
    End Function

    ''' <summary>The notices of a CUI in data/onrc/semnale.txt: {cui, date, text}.</summary>
    Private Function Notificari(cui As String) As List(Of String())
        Return File.ReadAllLines(Shipped("onrc/semnale.txt")).Select(Function(l) l.Split(vbTab)).Where(Function(p) p.Length >= 3 AndAlso p(0) = cui).ToList
    End Function
End Module
