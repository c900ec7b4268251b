''' <summary>
''' Clicking the email link starts a mailto: address built from its text; a right mouse-down copies
''' that text and confirms, ignoring clipboard errors.
''' </summary>
Public Class FormSuport
    Private Sub LinkEmail_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkEmail.LinkClicked
        Process.Start("mailto:" & sender.text)
    End Sub
    Private Sub LinkEmail_MouseDown(sender As Object, e As MouseEventArgs) Handles LinkEmail.MouseDown
        If e.Button = MouseButtons.Right Then
            Try
                Clipboard.SetText(sender.text)
                MessageBox.Show("Adresa de email a fost copiată", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
            End Try
        End If
    End Sub
End Class
