Imports IO = System.IO
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports System.Security.Cryptography
Imports System.IO
Imports System.Net.Mail
Imports itextsharp.text
Imports itextsharp.text.pdf
Imports itextsharp.text.html
Imports SharpCompress
Imports MongoDB.Driver.GridFS
Imports System.ComponentModel
Partial Public Class proces
    Public AppData As String
    ''' <summary>
    ''' Runs as a BackgroundWorker DoWork handler that downloads the installer, starts it silently
    ''' and returns any error text in e.Result, where an empty string means success.
    ''' </summary>
    Private Sub startinstall_bw(sender As Object, e As DoWorkEventArgs)
        Dim msg As String = ""
        ' AppData is joined directly to "temp\", so it must already end with a path separator.
        Dim setupfile As String = AppData & "temp\ixvebex_install.exe"
        Dim req As New proces.accesswebpage With {.metoda = "GET", .url = "https://downloads.example/dl/ixvebex_install.exe"}
        If req.go Then
            Try
                Dim myarray As Byte() = req.bytearray
                Using fs As New IO.FileStream(setupfile, IO.FileMode.Create, IO.FileAccess.Write)
                    Using bw As New IO.BinaryWriter(fs)
                        bw.Write(myarray)
                        bw.Close()
                    End Using
                    fs.Close()
                End Using
            Catch ex As Exception
                msg = ex.Message
            End Try

        Else
            ' When the download fails, its error becomes the result and the installer is never
            ' started.
            msg = req.err
        End If
        Dim ptyp As String = "local"
        ' The install type is "full" only when the myMongo string contains "localhost", otherwise
        ' "local".
        If myMongo.Contains("localhost") Then ptyp = "full"
        If msg = "" Then
            Try
                ' Process.Start does not wait for the installer to finish.
                Process.Start(setupfile, "/SILENT /TYPE=" & ptyp)
            Catch ex As Exception
                msg = ex.Message
            End Try
        End If
        e.Result = msg
    End Sub
    Private Sub startinstall_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' An empty result closes Form1. Any message is shown and the update button is enabled
        ' again.
        If e.Result <> "" Then
            probleme(e.Result)
            Dialog2.loading.Visible = False
            Dialog2.btn_update.Enabled = True
        Else
            Form1.Close()
        End If
    End Sub
End Class
