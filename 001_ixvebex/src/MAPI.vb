''' <summary>
''' Stand-in for Windows Simple MAPI: the message is not sent here but handed to the system's mail
''' handler, which opens it in the user's mail client for review. On this machine that is
''' xdg-email (subject, body, attachments and recipients on its command line); when xdg-email
''' cannot be started, a mailto: link is opened instead, which carries no attachments.
''' </summary>
Public Class MAPI
    Private ReadOnly rto As New List(Of String)
    Private ReadOnly rbcc As New List(Of String)
    Private ReadOnly atts As New List(Of String)
    Private lastError As String = ""

    ''' <summary>
    ''' The address may hold several recipients separated by "," or ";".
    ''' </summary>
    Public Sub AddRecipientTo(email As String)
        adauga(rto, email)
    End Sub

    Public Sub AddRecipientBCC(email As String)
        adauga(rbcc, email)
    End Sub

    ''' <summary>
    ''' The program joins paths with "\" (MONO_IOMAP finds such files), but xdg-email looks the file
    ''' up itself, so the path is handed over with the system's separator.
    ''' </summary>
    Public Sub AddAttachment(path As String)
        atts.Add(path.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Opens the message in the mail client. Like the MAPI call it replaces, it returns True on
    ''' failure, and the reason is then in GetLastError.
    ''' </summary>
    Public Function SendMailPopup(subject As String, body As String) As Boolean
        lastError = ""
        Dim args As New List(Of String)
        args.Add("--utf8")
        args.Add("--subject") : args.Add(quote(subject))
        args.Add("--body") : args.Add(quote(body))
        For Each a In rbcc
            args.Add("--bcc") : args.Add(quote(a))
        Next
        For Each a In atts
            args.Add("--attach") : args.Add(quote(a))
        Next
        For Each a In rto
            args.Add(quote(a))
        Next
        Try
            Process.Start(New ProcessStartInfo("xdg-email", String.Join(" ", args)) With {.UseShellExecute = False})
            Return False
        Catch ex As Exception
            lastError = ex.Message
        End Try
        ' Without xdg-email the message goes out as a mailto: link, so attachments are lost.
        Try
            Dim url As String = "mailto:" & String.Join(",", rto) & "?subject=" & Uri.EscapeDataString(subject) & "&body=" & Uri.EscapeDataString(body)
            If rbcc.Count > 0 Then url &= "&bcc=" & Uri.EscapeDataString(String.Join(",", rbcc))
            Process.Start(url)
            lastError = ""
            Return False
        Catch ex As Exception
            lastError = "Nu s-a putut deschide clientul de email: " & ex.Message
            Return True
        End Try
    End Function

    Public Function GetLastError() As String
        Return lastError
    End Function

    Private Sub adauga(ls As List(Of String), email As String)
        If IsNothing(email) Then Exit Sub
        For Each a In email.Split({",", ";"}, StringSplitOptions.RemoveEmptyEntries)
            If a.Trim <> "" Then ls.Add(a.Trim)
        Next
    End Sub

    Private Function quote(s As String) As String
        ' Command-line quoting: backslashes before a quote are doubled and the quote escaped.
        If IsNothing(s) Then s = ""
        s = Text.RegularExpressions.Regex.Replace(s, "(\\*)""", "$1$1\""")
        Return """" & Text.RegularExpressions.Regex.Replace(s, "(\\+)$", "$1$1") & """"
    End Function
End Class
