Imports System.IO
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' The test certificate that stands in for the USB token: made once with openssl (Mono imports
''' only the old PKCS#12 encryption), with its private key. InStore also puts it into the user's
''' store (X509Store My/CurrentUser), where the program looks for certificates, with certmgr.
''' </summary>
Public Module TestCert
    Public Const Password As String = "test"
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "belrilix-testcert")
    Public ReadOnly Property Pfx As String = Path.Combine(dir, "test.pfx")
    Private made As X509Certificate2

    Private Sub Run(exe As String, args As String)
        Dim p = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .WorkingDirectory = dir, .RedirectStandardOutput = True, .RedirectStandardError = True})
        p.StandardOutput.ReadToEnd() : p.StandardError.ReadToEnd()
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception(exe & " " & args & " failed")
    End Sub

    ''' <summary>The certificate with its key (subject CN=Test Belrilix, E=test@belrilix.test, serialNumber 1590082).</summary>
    Public Function Cert() As X509Certificate2
        If made Is Nothing Then
            If Not File.Exists(Pfx) Then
                Directory.CreateDirectory(dir)
                Run("openssl", "req -x509 -newkey rsa:2048 -nodes -keyout key.pem -out cert.pem -days 3650 -subj ""/CN=Test Belrilix/emailAddress=test@belrilix.test/serialNumber=1590082/C=RO""")
                Run("openssl", "x509 -in cert.pem -outform der -out cert.cer")
                Run("openssl", "pkcs12 -export -in cert.pem -inkey key.pem -out test.pfx -passout pass:" & Password & " -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
            End If
            made = New X509Certificate2(Pfx, Password, X509KeyStorageFlags.Exportable Or X509KeyStorageFlags.PersistKeySet)
        End If
        Return made
    End Function

    ''' <summary>The certificate's name as initc lists it and myCerts keys it: "Nume (Email)".</summary>
    Public Function Su() As String
        Return "Test Belrilix (test@belrilix.test)"
    End Function

    ''' <summary>The certificate, also in X509Store My/CurrentUser with its private key.</summary>
    Public Function InStore() As X509Certificate2
        Dim c = Cert()
        Using s As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            s.Open(OpenFlags.ReadOnly)
            Dim found = s.Certificates.Find(X509FindType.FindByThumbprint, c.Thumbprint, False).Count > 0
            s.Close()
            If Not found Then
                Run("certmgr", "-add -c My cert.cer")
                Run("certmgr", "-importKey -c -p " & Password & " My " & Pfx)
            End If
        End Using
        Return c
    End Function
End Module
