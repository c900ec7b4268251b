''' <summary>
''' The user of a Windows session, shared by ixvebex and belrilix6export (linked into the second).
''' Windows would ask the terminal-services API for the session's user; this returns the user
''' running the program, so sessionId is not looked at.
''' </summary>
Public Class sysu
    ''' <summary>
    ''' With prependDomain the name comes as "DOMAIN\user", else as "user".
    ''' </summary>
    Public Shared Function GetUsername(sessionId As Integer, Optional prependDomain As Boolean = True) As String
        If prependDomain Then Return Environment.UserDomainName & "\" & Environment.UserName
        Return Environment.UserName
    End Function
End Class
