''' <summary>
''' Splash form showing Form1.pr.versiune on load; SetProgress replaces the status label text.
''' </summary>
Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(sender As Object, e As EventArgs) Handles Me.Load
        ver.Text = Form1.pr.versiune.ToString
    End Sub

    Public Sub SetProgress(ByVal s As String)
        sta.Text = s
    End Sub

End Class
