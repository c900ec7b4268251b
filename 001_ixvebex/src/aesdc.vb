Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES for the program's own secrets: the token PINs and OAuth share keys kept in the settings
''' (key: the certificate serial number) and the values sent to the OAuth relay (key: the day's
''' date). The AES key is the SHA-256 of the key text; each result is Base64 of a random IV
''' followed by the encrypted UTF-8 text.
''' </summary>
Public Class aesdc
    ''' <summary>
    ''' An empty text stays empty, since the settings use "" for a secret that is not stored.
    ''' </summary>
    Public Function Encrypt(ByVal s As String, ByVal key As String) As String
        If s = "" Then Return ""
        Using alg As Aes = Aes.Create()
            alg.Key = cheie(key)
            alg.GenerateIV()
            Using enc As ICryptoTransform = alg.CreateEncryptor()
                Dim b As Byte() = Encoding.UTF8.GetBytes(s)
                Return Convert.ToBase64String(alg.IV.Concat(enc.TransformFinalBlock(b, 0, b.Length)).ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A text that cannot be decrypted with this key (another key, or stored by another version)
    ''' gives "", the same as a secret that was never stored, so the user enters it again.
    ''' </summary>
    Public Function Decrypt(ByVal s As String, ByVal key As String) As String
        If s = "" Then Return ""
        Try
            Dim b As Byte() = Convert.FromBase64String(s)
            Using alg As Aes = Aes.Create()
                alg.Key = cheie(key)
                alg.IV = b.Take(16).ToArray()
                Using dec As ICryptoTransform = alg.CreateDecryptor()
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(b, 16, b.Length - 16))
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function cheie(ByVal key As String) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(key))
        End Using
    End Function
End Class
