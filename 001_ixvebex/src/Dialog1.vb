' A combo box is filled from the keys of Form1.pr.ces. It preselects the key whose value equals
' mySN, or else the first real key, or else the blank entry, so mySN must be set before the form
' loads. Buttons forward to Form1.pr methods. The PIN handler passes a non-empty result to
' probleme, then calls pinstatus and selcert(False). A timer started on load repeats
' selcert(False) and clears two button images, and it is disabled on closing.
Imports System.ComponentModel

Public Class Dialog1

    Public mySN As String = ""

    Private tt As Timer

    Private Sub Dialog1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim alec As String = ""
        fcert.Items.Clear()
        ' This blank first entry lets the user choose no key, and choosing it hides Panel1.
        fcert.Items.Add("")
        For Each ces As KeyValuePair(Of String, String) In Form1.pr.ces
            fcert.Items.Add(ces.Key)
            ' If several values equal mySN, the last matching key wins.
            If ces.Value = mySN Then alec = ces.Key
        Next
        If alec <> "" Then
            fcert.Text = alec
        ElseIf fcert.Items.Count >= 2 Then
            fcert.SelectedIndex = 1
        Else
            fcert.SelectedIndex = 0
        End If
        codsh.Text = ""
        tt = New Timer
        AddHandler tt.Tick, AddressOf tick
        tt.Enabled = True
        tt.Interval = 1000
    End Sub

    Private Sub Dialog1_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Without this the timer would keep calling tick after the dialog closes.
        tt.Enabled = False
    End Sub

    Public Sub tick()
        Form1.pr.selcert(False)
        btnosh.Image = Nothing
        btnors.Image = Nothing
    End Sub

    Private Sub btnpin_Click(sender As Object, e As EventArgs) Handles btnpin.Click
        Dim r As String = Form1.pr.tksetpin(fcert.Text, fpin.Text, False)
        If r <> "" Then
            Form1.pr.probleme("Introducerea pin-ului a eșuat:" & Environment.NewLine & r)
        End If
        Form1.pr.pinstatus()
        Form1.pr.selcert(False)
    End Sub

    Private Sub btndel_Click(sender As Object, e As EventArgs) Handles btndel.Click
        ' Clearing the field and reusing the PIN handler sends an empty PIN through tksetpin.
        fpin.Text = ""
        btnpin_Click(btnpin, EventArgs.Empty)
    End Sub

    Private Sub fcert_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fcert.SelectedIndexChanged
        If fcert.Text <> "" Then
            codsh.Text = ""
            Form1.pr.selcert(True)
            Panel1.Visible = True
        Else
            Panel1.Visible = False
        End If
    End Sub

    Private Sub pweye_Click(sender As Object, e As EventArgs) Handles pweye.Click
        fpin.UseSystemPasswordChar = Not fpin.UseSystemPasswordChar
        If fpin.UseSystemPasswordChar Then pweye.ForeColor = Color.DarkGray Else pweye.ForeColor = Color.Black
    End Sub

    Private Sub btnoan_Click(sender As Object, e As EventArgs) Handles btnoan.Click
        Form1.pr.oa_revoke()
    End Sub

    Private Sub btnors_Click(sender As Object, e As EventArgs) Handles btnors.Click
        If MessageBox.Show("Elimină accesul tuturor care se conectează folosind coduri de acces aferente acestui certificat?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            Form1.pr.oa_refresh_share()
            codsh.Text = ""
        End If
    End Sub

    Private Sub btnosh_Click(sender As Object, e As EventArgs) Handles btnosh.Click
        Form1.pr.oa_newcode()
    End Sub

    Private Sub btnreload_Click(sender As Object, e As EventArgs) Handles btnreload.Click
        Form1.pr.reload()
        Me.Close()
    End Sub

    Private Sub rezoauth_Click(sender As Object, e As EventArgs) Handles rezoauth.Click
        ' Only texts longer than 100 characters are passed on to probleme.
        If sender.Text.Length > 100 Then
            Form1.pr.probleme(sender.Text)
        End If
    End Sub
End Class
