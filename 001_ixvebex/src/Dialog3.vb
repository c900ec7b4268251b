' Shows a dialog with a grid of certificates from the current user's personal store. A left click
' on column 1 toggles a row's check box, and a click on any other cell shows details of the
' certificate whose serial number is in that row's "ser" cell. A one-second timer updates a clock
' label and keeps the window on top until the form closes. The result the caller receives is held
' in dr, which FormClosing copies into DialogResult, so every close returns Cancel unless
' btnmodpasiv has set OK first.
Imports System.Math
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Public Class Dialog3
    Public dr = DialogResult.Cancel
    Public ct As Integer = 10

    Private Sub Dialog3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        System.Media.SystemSounds.Exclamation.Play()
        ' A Windows Forms timer runs Tick on the UI thread, so tick can touch controls directly;
        ' dt keeps its designer text until the first tick, about a second after load.
        tt = New Timer()
        AddHandler tt.Tick, AddressOf tick
        tt.Enabled = True
        tt.Interval = 1000
    End Sub

    Sub tick()
        ' The time is converted to the "E. Europe Standard Time" zone whatever the machine's own
        ' zone is; FindSystemTimeZoneById throws if that id is absent.
        dt.Text = TimeZoneInfo.ConvertTime(Date.Now, TimeZoneInfo.FindSystemTimeZoneById("E. Europe Standard Time")).ToString("yyyy-MM-dd HH:mm:ss")

        ' This runs on every tick, so the window takes back the top position and focus each second
        ' while it is open.
        Me.BringToFront()
        TopMost = True
        Me.Focus()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    Private Sub Dialog3_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Stopping the timer here keeps tick from running against a closing form.
        tt.Enabled = False
        ct = 0
        DialogResult = dr
    End Sub

    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        ' HitTest returns RowIndex -1 for headers and empty space, which the Type = Cell check
        ' below filters out before rows are indexed.
        Dim qq2 = DataGridView1.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Left Then
            If qq2.Type = DataGridViewHitTestType.Cell Then
                If qq2.ColumnIndex = 1 Then
                    ' A box can be checked only on rows whose state is "Fără licență BelriLix". On any
                    ' other row a click always leaves it unchecked, and a second click unchecks a
                    ' checked row.
                    DataGridView1.Rows(qq2.RowIndex).Cells("sel").Value = Not DataGridView1.Rows(qq2.RowIndex).Cells("sel").Value AndAlso DataGridView1.Rows(qq2.RowIndex).Cells("stare").Value = "Fără licență BelriLix"
                Else
                    Dim qq = DataGridView1.Rows(qq2.RowIndex).Cells("ser").Value
                    Dim storo As New X509Store(StoreName.My, StoreLocation.CurrentUser)
                    storo.Open(OpenFlags.OpenExistingOnly)
                    Dim cl As New X509Certificate2Collection
                    ' With validOnly False, expired or untrusted certificates still match the
                    ' serial number.
                    cl = storo.Certificates.Find(X509FindType.FindBySerialNumber, qq, False)
                    storo.Close()
                    ' Only the first match is shown, and nothing at all if no certificate has that
                    ' serial number.
                    If cl.Count > 0 Then
                        Dim cert = cl(0)
                        Dim msg = "● Nr: " + cert.SerialNumber + Environment.NewLine + "● Subiect: " + cert.SubjectName.Name + Environment.NewLine + "● Emitent: " + cert.Issuer + Environment.NewLine
                        ' Each key probe has its own Try, so a missing key, a key of another type
                        ' or a failed cast only drops that line from the message.
                        Try
                            Dim pk1 As RSACng = cert.GetRSAPrivateKey()
                            If pk1.KeySize > 0 Then msg += "● RSACng / " & pk1.KeySize & " / " & pk1.Key.Provider.Provider & Environment.NewLine
                        Catch ex As Exception
                        End Try
                        Try
                            Dim pk2 As RSACryptoServiceProvider = cert.PrivateKey
                            If pk2.KeySize > 0 Then msg += "● RSACryptoServiceProvider / " & pk2.KeySize & " / " & pk2.CspKeyContainerInfo.ProviderName & Environment.NewLine
                        Catch ex As Exception
                        End Try
                        msg += "● HasPrivateKey: " + If(cert.HasPrivateKey, "Yes", "No") + Environment.NewLine
                        msg += "● Email: " + cert.GetNameInfo(X509NameType.EmailName, False) + Environment.NewLine
                        msg += "● Valabil: " + cert.NotBefore.ToString("yyyy-MM-dd HH:mm:ss") + " - " + cert.NotAfter.ToString("yyyy-MM-dd HH:mm:ss") + Environment.NewLine
                        MessageBox.Show(msg, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Holds (row, column) of the cell last handled, with row in X and column in Y; (-1, -1) is the
    ''' top-left header cell.
    ''' </summary>
    Private lastcell = New Point(-1, -1)


    Private Sub DataGridView1_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseMove
        Dim asn = ""
        Dim hh = New Point(e.RowIndex, e.ColumnIndex)
        ' The tooltip is reset only when the pointer enters a different cell, not on every mouse
        ' move.
        If hh <> CType(lastcell, Point) Then
            If e.RowIndex >= 0 Then
                Dim si As String = DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString
                asn = Form1.dgvtext(si)
            End If
            ' Header rows, and cells for which Form1.dgvtext returns an empty string, clear all
            ' tooltips.
            If asn = "" Then
                ToolTip1.RemoveAll()
            Else
                ToolTip1.AutoPopDelay = 15000
                ' The tooltip belongs to the whole grid, so its text is replaced as the pointer
                ' crosses cells.
                ToolTip1.SetToolTip(sender, asn)
            End If
            lastcell = hh
        End If
    End Sub

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Clearing on every change means rows never appear highlighted; marking a row is done only
        ' through the "sel" column.
        DataGridView1.ClearSelection()
    End Sub
    Dim lastsh = ""

    Private Sub btnmodpasiv_Click(sender As Object, e As EventArgs) Handles btnmodpasiv.Click
        Form1.pr.modp(2)
        dr = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btncumpara_Click(sender As Object, e As EventArgs) Handles btncumpara.Click
        Form1.pr.cumpcer()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("mmc.exe", "c:\windows\system32\certmgr.msc")
    End Sub
    Dim tt As System.Windows.Forms.Timer

    Private Sub codsh_TextChanged(sender As Object, e As EventArgs) Handles codsh.TextChanged
        Dim s = sender.Text.Trim()
        ' Only text that is exactly six digits after trimming is passed on, and this runs on every
        ' text change.
        If New Text.RegularExpressions.Regex("^\d{6}$").IsMatch(s) Then
            Form1.pr.oa_usecode(s)
        End If
    End Sub

    Private Sub btnsuport_Click(sender As Object, e As EventArgs) Handles btnsuport.Click
        FormSuport.ShowDialog(Me)
    End Sub

    Private Sub btnkill_Click(sender As Object, e As EventArgs) Handles btnkill.Click
        Try
            Dim cp = Process.GetCurrentProcess
            ' Processes are matched by name and this process's own Id is skipped. An exception
            ' stops the loop, leaving any later processes untouched, and its message goes to
            ' Form1.pr.probleme.
            For Each p As Process In Process.GetProcessesByName("ixvebex")
                If p.Id = cp.Id Then Continue For
                p.Kill()
            Next
        Catch ex As Exception
            Form1.pr.probleme(ex.Message)
        End Try
    End Sub

End Class
