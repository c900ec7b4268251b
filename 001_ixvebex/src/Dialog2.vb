''' <summary>
''' Checks the program build date, the MongoDB server, the Adobe executable and the Java runtime
''' against the minimum versions held in Form1.pr, and shows a cross, ok or neutral icon with the
''' found version for each. ch fills the labels and sets two flags: supd for an outdated program and
''' sins for a missing or outdated dependency. The update button is shown only when a flag is set.
''' Its click starts installation first and falls back to update. Load hides the button before
''' calling autoupdate(True).
''' </summary>
Public Class Dialog2
    ''' <summary>
    ''' Set by ch only when the program date is older than ver_belrilix.
    ''' </summary>
    Dim supd As Boolean = False
    ''' <summary>
    ''' Set by ch for a missing or outdated dependency, and checked before supd in btn_update_Click.
    ''' </summary>
    Dim sins As Boolean = False

    Private Sub Dialog2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btn_update.Visible = False
        Form1.pr.autoupdate(True)
    End Sub
    Public Sub ch()
        modificari.Text = Form1.pr.myModificari
        ' Both flags are reset here, so each call reflects only the current checks.
        supd = False
        sins = False
        Dim version As String
        tver.Text = Form1.pr.versiune.ToString
        version = ""

        'versin belrilix
        va_belrilix.Text = Form1.pr.myExeDate.ToString("yyyy-MM-dd")
        ' Only a strictly earlier date counts as outdated, so an equal date shows ok.
        If Form1.pr.myExeDate < Form1.pr.ver_belrilix Then
            vp_belrilix.Image = My.Resources.cross
            supd = True
        Else
            vp_belrilix.Image = My.Resources.ok
        End If

        'versiune mongo
        vp_mongo.Image = My.Resources.at
        va_mongo.Text = "Necunoscută"
        Try
            ' Runs the buildInfo command and reads its version. Any failure, such as no
            ' connection, a missing element or an unparsable version, is swallowed and leaves the
            ' neutral icon and the "Necunoscută" text.
            version = Form1.pr.db.RunCommand(Of MongoDB.Bson.BsonDocument)(New MongoDB.Bson.BsonDocument().Add("buildInfo", 1)).GetElement("version").Value.ToString
            va_mongo.Text = version
            If New Version(version) < New Version(Form1.pr.ver_mongo) Then
                vp_mongo.Image = My.Resources.cross
                ' An old server sets sins only when the connection string contains localhost, so
                ' an old remote server changes the icon but not the button.
                If Form1.pr.myMongo.Contains("localhost") Then
                    sins = True
                End If
            Else
                vp_mongo.Image = My.Resources.ok
            End If
        Catch ex As Exception

        End Try

        'versiune adobe
        vp_adobe.Image = My.Resources.at
        va_adobe.Text = "Necunoscută"
        Dim p = Form1.pr.getAdobePath()
        ' An empty path from getAdobePath is treated as not installed.
        If p = "" Then
            vp_adobe.Image = My.Resources.cross
            va_adobe.Text = "Neinstalat"
            sins = True
        Else
            Try
                ' Version throws on a FileVersion it cannot parse, and the catch keeps the neutral
                ' state.
                version = FileVersionInfo.GetVersionInfo(p).FileVersion
                va_adobe.Text = version
                If New Version(version) < New Version(Form1.pr.ver_adobe) Then
                    vp_adobe.Image = My.Resources.cross
                    sins = True
                Else
                    vp_adobe.Image = My.Resources.ok
                End If
            Catch ex As Exception

            End Try
        End If

        'versiune java
        vp_java.Image = My.Resources.at
        va_java.Text = "Necunoscută"
        Dim t As String = "?"
        Dim p1 As Process = New Process
        p1.StartInfo = New ProcessStartInfo With
        {
            .FileName = "java",
            .Arguments = " -version",
            .CreateNoWindow = True,
            .UseShellExecute = False,
            .RedirectStandardError = True
        }
        Try
            p1.Start()
            ' java -version prints to standard error, which is why only that stream is redirected
            ' and read.
            If Not p1.StandardError.EndOfStream() Then
                t = p1.StandardError.ReadToEnd()
            End If
        Catch ex As Exception
            ' When java cannot start, the exception message replaces the output. Only the exact
            ' text checked below counts as not installed.
            t = ex.Message
        End Try
        If t.Contains("version """) Then
            version = Form1.pr.valueintre(t, "version """, """")
        ElseIf t = "The system cannot find the file specified" Then
            version = "Neinstalat"
        Else
            version = t
        End If
        If version = "Neinstalat" Then
            vp_java.Image = My.Resources.cross
            va_java.Text = "Neinstalat"
            sins = True
        ElseIf version = "?" Then

        ElseIf version.Contains("Er") Then
            'erroare citire
        Else
            va_java.Text = version
            Try
                If New Version((version).Replace("_", ".")) < New Version(Form1.pr.ver_java.Replace("_", ".")) Then
                    vp_java.Image = My.Resources.cross
                    sins = True
                Else
                    vp_java.Image = My.Resources.ok
                End If
            Catch ex As Exception

            End Try
        End If

        btn_update.Visible = supd Or sins
    End Sub
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("https://www.producator.example/")
        Me.Close()
    End Sub

    Private Sub btnclearduk_Click(sender As Object, e As EventArgs) Handles btnclearduk.Click
        Dim msgResult = MessageBox.Show("Descarcă din nou instalația DUKIntegrator (durează câteva minute)?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If msgResult = DialogResult.Yes Then
            ' Clears the dist folder under AppData, passing DateTime.MinValue, and sets upk to -1.
            Form1.pr.folder_clear(Form1.pr.AppData + "dist\", DateTime.MinValue)
            Form1.pr.upk = -1
        End If
    End Sub

    Private Sub btn_update_Click(sender As Object, e As EventArgs) Handles btn_update.Click
        btn_update.Enabled = False
        loading.Visible = True
        ' Installation wins when both flags are set.
        If sins Then
            Form1.pr.startinstall()
        ElseIf supd Then
            Form1.pr.startupdate()
        End If
    End Sub

End Class
