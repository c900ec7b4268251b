' Stand-in for the SMS gateways that bgt_emailtrimite sends through, chosen by the user's setting
' smsgw (Dialog5 fsmsgw): bulkgate.com, calisero.ro, seeme.ro, sendsms.ro, sendsmsgate.com,
' smslink.ro, smso.ro and whosms.ro. Each endpoint that the program builds checks that the
' account's credentials and the number are given, keeps the message in sms/GATEWAY.txt under the
' data folder (time, number, sender, text; tab-separated) and answers in that gateway's shape.
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Public Module Sms
    ''' <summary>The senders of the smso.ro account: id, name and price per message.</summary>
    Private ReadOnly expeditori As Object() = {
        New Dictionary(Of String, Object) From {{"id", 1}, {"name", "1897"}, {"pricePerMessage", 0.055}},
        New Dictionary(Of String, Object) From {{"id", 2}, {"name", "BelriLix"}, {"pricePerMessage", 0.045}}}

    ''' <summary>Keeps the message and gives its id (its line in the gateway's file).</summary>
    Private Function Pastreaza(gw As String, numar As String, exp As String, text As String) As Integer
        ' Unlike a real SMS gateway, nothing is delivered to a phone here: the message is only
        ' appended to this gateway's file, and the id returned is that file's line count, so a
        ' gateway's ids count up from 1 as messages are kept, and two gateways can return the same
        ' number.
        SyncLock Gate
            Dim d = Path.Combine(Data, "sms")
            Directory.CreateDirectory(d)
            Dim fn = Path.Combine(d, gw & ".txt")
            File.AppendAllText(fn, Date.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ") & vbTab & numar & vbTab & If(exp, "") & vbTab & If(text, "").Replace(vbCr, " ").Replace(vbLf, " ") & vbLf)
            Return File.ReadAllLines(fn).Length
        End SyncLock
    End Function

    ''' <summary>A Romanian mobile number, with the leading 4 ("407...") unless local ("07...").</summary>
    Private Function NumarBun(n As String, Optional local As Boolean = False) As Boolean
        Return Regex.IsMatch(If(n, ""), If(local, "^07\d{8}$", "^407\d{8}$"))
    End Function

    <Route("portal.bulkgate.com", "/api/1.0/simple/transactional")>
    Public Function Bulkgate(r As Req) As Resp
        Dim q = r.Query
        ' Here, and in each handler below, the credentials are only checked for being non-empty,
        ' so any value passes; a real gateway rejects credentials that do not belong to an
        ' account.
        If q("application_id") = "" OrElse q("application_token") = "" Then Return Json(New Dictionary(Of String, Object) From {{"type", "invalid_authentication"}, {"code", 401}, {"error", "Unknown identity / unauthorized / empty application_id"}}, 401)
        If Not NumarBun(q("number")) Then Return Json(New Dictionary(Of String, Object) From {{"type", "invalid_phone_number"}, {"code", 400}, {"error", "Invalid phone number"}}, 400)
        Dim id = Pastreaza("bulkgate.com", q("number"), q("sender_id_value"), q("text"))
        Return Json(New Dictionary(Of String, Object) From {{"data", New Dictionary(Of String, Object) From {{"status", "accepted"}, {"sms_id", "bg" & id}, {"number", q("number")}}}})
    End Function

    <Route("api.calisero.ro", "/v1/messages/send")>
    Public Function Calisero(r As Req) As Resp
        Dim q = r.Query
        If q("api_key") = "" OrElse q("api_secret") = "" Then Return Json(New Dictionary(Of String, Object) From {{"success", False}, {"message", "Invalid API credentials"}}, 401)
        If Not NumarBun(q("recipients")) Then Return Json(New Dictionary(Of String, Object) From {{"success", False}, {"message", "Invalid recipient"}}, 422)
        Dim id = Pastreaza("calisero.ro", q("recipients"), q("sender"), q("message"))
        Return Json(New Dictionary(Of String, Object) From {{"success", True}, {"data", New Dictionary(Of String, Object) From {{"id", id}, {"recipient", q("recipients")}}}})
    End Function

    <Route("seeme.ro", "/gateway")>
    Public Function Seeme(r As Req) As Resp
        Dim q = r.Query
        If q("key") = "" Then Return Json(New Dictionary(Of String, Object) From {{"result", "ERROR"}, {"code", 1}, {"message", "Invalid key"}})
        If Not NumarBun(q("number")) Then Return Json(New Dictionary(Of String, Object) From {{"result", "ERROR"}, {"code", 2}, {"message", "Invalid number"}})
        Dim id = Pastreaza("seeme.ro", q("number"), q("sender"), q("message"))
        Return Json(New Dictionary(Of String, Object) From {{"result", "OK"}, {"code", 0}, {"message", "Message sent"}, {"id", id}})
    End Function

    <Route("api.sendsms.ro", "/json")>
    Public Function Sendsms(r As Req) As Resp
        Dim q = r.Query
        If q("action") <> "message_send" Then Return Json(New Dictionary(Of String, Object) From {{"status", -1}, {"message", "Unknown action"}})
        If q("username") = "" OrElse q("password") = "" Then Return Json(New Dictionary(Of String, Object) From {{"status", -32}, {"message", "Authentication failed"}})
        If Not NumarBun(q("to")) Then Return Json(New Dictionary(Of String, Object) From {{"status", -4}, {"message", "Invalid phone number"}})
        Dim id = Pastreaza("sendsms.ro", q("to"), q("from"), q("text"))
        Return Json(New Dictionary(Of String, Object) From {{"status", 1}, {"message", "Sent to network"}, {"details", "ss" & id}})
    End Function

    <Route("cloud.sendsmsgate.com", "/sendsms.php")>
    Public Function Sendsmsgate(r As Req) As Resp
        Dim q = r.Query
        If q("user") = "" OrElse q("pwd") = "" Then Return Resp.Text("Error: wrong user or password")
        If Not NumarBun(q("dadr")) Then Return Resp.Text("Error: wrong destination address")
        Return Resp.Text(CStr(Pastreaza("sendsmsgate.com", q("dadr"), q("sadr"), q("text"))))
    End Function

    <Route("secure.smslink.ro", "/sms/gateway/communicate/index.php")>
    Public Function Smslink(r As Req) As Resp
        Dim q = r.Query
        If q("connection_id") = "" OrElse q("password") = "" Then Return Resp.Text("ERROR;2;Connection ID or password is invalid")
        If Not NumarBun(q("to"), True) Then Return Resp.Text("ERROR;5;Invalid phone number")
        Return Resp.Text("MESSAGE;1;Message sent;ID=" & Pastreaza("smslink.ro", q("to"), q("sender"), q("message")))
    End Function

    <Route("app.smso.ro", "/api/v1/senders")>
    Public Function SmsoExpeditori(r As Req) As Resp
        If r.Query("apiKey") = "" Then Return Json(New Dictionary(Of String, Object) From {{"status", 401}, {"message", "Unauthenticated"}}, 401)
        ' The sender list is fixed in this stub, whatever the key, while the real service answers
        ' with the senders set up on the calling account.
        Return Json(expeditori)
    End Function

    <Route("app.smso.ro", "/api/v1/send")>
    Public Function Smso(r As Req) As Resp
        Dim q = r.Query
        If q("apiKey") = "" Then Return Json(New Dictionary(Of String, Object) From {{"status", 401}, {"message", "Unauthenticated"}}, 401)
        If Not NumarBun(q("to")) Then Return Json(New Dictionary(Of String, Object) From {{"status", 422}, {"message", "Invalid phone number"}}, 422)
        ' The sender is one of the account's ids (the first if the parameter is repeated).
        Dim snd = If(q("sender"), "").Split(","c)(0)
        If Not expeditori.Any(Function(s) s("id").ToString = snd) Then Return Json(New Dictionary(Of String, Object) From {{"status", 422}, {"message", "Invalid sender"}}, 422)
        Dim id = Pastreaza("smso.ro", q("to"), snd, q("body"))
        Return Json(New Dictionary(Of String, Object) From {{"status", 200}, {"responseToken", "smso" & id}})
    End Function

    <Route("www.whosms.ro", "/send.php")>
    Public Function Whosms(r As Req) As Resp
        Dim q = r.Query
        If q("user") = "" OrElse q("pass") = "" Then Return Json(New Dictionary(Of String, Object) From {{"mesaj", "Autentificare eșuată"}})
        If Not NumarBun(q("catre")) Then Return Json(New Dictionary(Of String, Object) From {{"mesaj", "Număr invalid"}})
        Return Json(New Dictionary(Of String, Object) From {{"mesaj", "Trimis"}, {"id", Pastreaza("whosms.ro", q("catre"), q("dela"), q("mesaj"))}})
    End Function
End Module
