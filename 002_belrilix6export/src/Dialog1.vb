Imports WK.Libraries.BetterFolderBrowserNS

''' <summary>
''' The firm's location (Form1's LocationButton): the folder the export files go to (Saga: the
''' SAGA folder holding FIRME.DBF), or for Ciel the OLE DB connection string of its SQL Server
''' database. OK saves it to the firm; an empty text clears it.
''' </summary>
Public Class Dialog1
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents floc As New TextBox With {.Location = New Point(12, 32), .Width = 420}
    Friend WithEvents bbrowse As New Button With {.Location = New Point(438, 30), .Width = 30, .Text = "..."}
    Friend WithEvents OK_Button As New Button With {.Location = New Point(312, 64), .Text = "OK", .DialogResult = DialogResult.OK}
    Friend WithEvents Cancel_Button As New Button With {.Location = New Point(393, 64), .Text = "Renunță", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Locație"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(480, 99)
        Controls.AddRange({Label1, floc, bbrowse, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub

    Private Sub Dialog1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ciel As Boolean = Form1._currentFirm.SoftwareName = "Ciel"
        Label1.Text = If(ciel, "Conexiunea la baza de date Ciel (șir de conexiune OLE DB)", "Folderul " & If(Form1._currentFirm.SoftwareName = "Saga", "SAGA", "pentru export"))
        bbrowse.Visible = Not ciel
        floc.Text = Form1._currentFirm.Location
        If ciel AndAlso floc.Text = "" Then floc.Text = "Provider=SQLOLEDB;Data Source=(local)\CIEL;Initial Catalog=;Integrated Security=SSPI"
    End Sub

    Private Sub bbrowse_Click(sender As Object, e As EventArgs) Handles bbrowse.Click
        Dim fb As New BetterFolderBrowser With {.Title = Label1.Text, .RootFolder = floc.Text}
        If fb.ShowDialog(Me) = DialogResult.OK Then floc.Text = fb.SelectedFolder
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim loc As String = floc.Text.Trim
        ' Folders are joined to file names directly, so they keep a trailing separator.
        If loc <> "" AndAlso Form1._currentFirm.SoftwareName <> "Ciel" AndAlso Not loc.EndsWith("\") AndAlso Not loc.EndsWith("/") Then loc &= "\"
        Form1._currentFirm.Location = loc
        Form1.updatemyFm()
    End Sub

End Class
