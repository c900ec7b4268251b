' Maps a row's numeric state and hidden flag to grid colors, refreshes a status icon when tabs
' switch, and builds the context menu for a clicked grid cell. tabelrowcolor and tabelrowfore pick
' the background and text colors. The tab handler reads two status documents from the "up" MongoDB
' collection through pr.db and sets stico's image, tag and visibility. The cell-click handler
' loads the row's document from the "de" collection into myClickDe and mycell, then enables, hides
' and relabels MenuDecl items from its file fields and stare_tip before showing the menu. A header
' click near mspt resets sorting through tbsort_Change and redraws through showtabel.
Imports System.Xml.XPath


Imports Microsoft.Win32

Imports System.Security.Authentication

Imports MongoDB.Driver
Imports MongoDB.Bson

Imports MimeKit
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Net.Pop3
Imports MailKit.Net.Smtp

Imports SharpCompress
Imports SharpCompress.Common
Imports SharpCompress.Readers
Imports SharpCompress.Archives

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports System
Imports System.Net.Mail
Imports System.Security
Imports System.Security.Cryptography.X509Certificates


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Picks a row background from stare by range. The ranges do not overlap, so at most one base
    ''' color applies before hiding. States outside them, such as 23 to 29 or 40 and up, keep the
    ''' starting New Color(). Example: stare 15 falls in 10 to 18 and gives Tomato, while 19 gives
    ''' GreenYellow.
    ''' </summary>
    Public Function tabelrowcolor(stare As Integer, hide As Boolean, nou As Boolean) As Color
        tabelrowcolor = New Color()

        If stare = -1 Then tabelrowcolor = Color.Orange
        If stare >= 0 AndAlso stare <= 9 Then tabelrowcolor = Color.LightGray
        If stare >= 10 AndAlso stare < 19 Then tabelrowcolor = Color.Tomato
        If stare = 19 Then tabelrowcolor = Color.GreenYellow
        ' The Else belongs to the inner If, so state 20 gives Aquamarine when nou is set and
        ' PaleGreen otherwise; every other state ignores nou.
        If stare = 20 Then If nou Then tabelrowcolor = Color.Aquamarine Else tabelrowcolor = Color.PaleGreen
        If stare = 21 Then tabelrowcolor = Color.Yellow
        If stare = 22 Then tabelrowcolor = Color.OrangeRed
        If stare >= 30 AndAlso stare <= 39 Then tabelrowcolor = Color.Fuchsia

        ' Lightening runs after the state color is chosen, so a hidden row keeps its state hue,
        ' only paler.
        If hide Then tabelrowcolor = ControlPaint.Light(tabelrowcolor, 0.9)
    End Function
    ''' <summary>
    ''' Hidden rows get dim gray text to go with the lightened background; visible rows keep the
    ''' form default.
    ''' </summary>
    Public Function tabelrowfore(ByVal hide As Boolean)

        Dim myColor As Color = DefaultForeColor
        If hide Then myColor = Color.DimGray

        Return myColor
    End Function

    ''' <summary>
    ''' Nothing happens when pr.db is Nothing. done records whether an icon was set, and stico stays
    ''' visible only when it was.
    ''' </summary>
    Private Sub DotNetBarTabcontrol1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DotNetBarTabcontrol1.SelectedIndexChanged

        If Not IsNothing(pr.db) Then
            Dim done As Boolean = False
            Dim col = pr.db.GetCollection(Of proces.oUp)("up")
            ' Document "nn" is checked first. If its stare_tip is 2, or its time plus
            ' pr.inPasivMin minutes has already passed, the cross icon wins and "st" is not read.
            Dim s_up = col.Find(Builders(Of proces.oUp).Filter.Eq("_id", "nn")).FirstOrDefault

            If Not IsNothing(s_up) Then
                Dim esteCurat As Boolean = s_up.stare_tip = 2  'false daca e proces actua
                If esteCurat Or s_up.data.ToLocalTime.AddMinutes(pr.inPasivMin) < Date.Now Then
                    stico.Tag = "x"
                    stico.Image = My.Resources.cross
                    done = True
                End If
            End If

            If Not done Then
                s_up = col.Find(Builders(Of proces.oUp).Filter.Eq("_id", "st")).FirstOrDefault
                If Not IsNothing(s_up) Then
                    ' Only a "st" document written within the last 1200 seconds (20 minutes) is
                    ' used. An older one leaves done false, which hides the icon.
                    If (Date.Now - s_up.data.ToLocalTime).TotalSeconds < 1200 Then
                        ' stare_text holds comma-separated key=value pairs; keys d, f, t and s
                        ' belong to tab indexes 0 to 3, and a "?" value is skipped. Example:
                        ' "d=30,f=E,t=?" shows the error icon on tab 1 and nothing on tab 2. The
                        ' loop does not stop on a match, so a later pair for the same tab
                        ' overrides an earlier one.
                        Dim se() As String = s_up.stare_text.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                        For Each st In se
                            Dim sepereche() As String = st.Split("="c)
                            If ((sepereche(0) = "d" AndAlso DotNetBarTabcontrol1.SelectedIndex = 0) _
                                        Or (sepereche(0) = "f" AndAlso DotNetBarTabcontrol1.SelectedIndex = 1) _
                                        Or (sepereche(0) = "t" AndAlso DotNetBarTabcontrol1.SelectedIndex = 2) _
                                        Or (sepereche(0) = "s" AndAlso DotNetBarTabcontrol1.SelectedIndex = 3)) _
                                         AndAlso sepereche(1) <> "?" Then
                                If sepereche(1) = "E" Then 'EROARE
                                    stico.Image = My.Resources.er
                                Else
                                    Dim x As Integer = 0
                                    ' A value that does not parse stays 0 and shows the ok icon.
                                    ' Only values above 600 show the at icon, so "601" gets it and
                                    ' "600" does not.
                                    Integer.TryParse(sepereche(1), x)

                                    stico.Image = If(x > 600, My.Resources.at, My.Resources.ok)
                                End If
                                ' The empty Tag marks this case apart from the "x" set together
                                ' with the cross icon.
                                stico.Tag = ""
                                done = True
                            End If
                        Next
                    End If
                End If
            End If
            stico.Visible = done
        End If
    End Sub
    Private Sub DataGridView1_MouseClick(sender As Object, e As MouseEventArgs) Handles DataGridView1.MouseClick
        Dim info As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If info.Type = DataGridViewHitTestType.Cell Then
                ' Stored as Point(row, column), so X holds the row index and Y the column index.
                mycell = New Point(info.RowIndex, info.ColumnIndex)

                Dim col = pr.db.GetCollection(Of proces.oDe)("de")

                ' Column 0 must hold the document's ObjectId as text. If no document matches, the
                ' handler exits without showing the menu.
                myClickDe = col.Find(Builders(Of proces.oDe).Filter.Eq("_id", New ObjectId(DataGridView1.Rows(info.RowIndex).Cells(0).Value.ToString))).FirstOrDefault
                If IsNothing(myClickDe) Then
                    Exit Sub
                Else
                    ' Each file field is compared with pr.Object0, and its open, print or copy
                    ' item is offered only when the field differs from it.
                    DeschideDeclaratia.Enabled = myClickDe.file_PDF <> pr.Object0
                    TiparesteDeclaratia.Enabled = myClickDe.file_PDF <> pr.Object0
                    DeschidePDFEditabil.Visible = myClickDe.file_edit <> pr.Object0
                    DeschideXml.Visible = myClickDe.file_XML <> pr.Object0
                    DeschideZip.Visible = myClickDe.file_ZIP <> pr.Object0
                    DeschideRecipisa.Enabled = myClickDe.file_recip <> pr.Object0
                    TiparesteRecipisa.Enabled = myClickDe.file_recip <> pr.Object0

                    ' Printing the pair requires both the PDF and the receipt fields to differ
                    ' from pr.Object0.
                    TiparestePerechea.Visible = myClickDe.file_PDF <> pr.Object0 AndAlso myClickDe.file_recip <> pr.Object0

                    CopiazaDatele.Enabled = (myClickDe.file_XFA <> pr.Object0)
                    VerificareTVA.Visible = DeschideDeclaratia.Enabled AndAlso (myClickDe.tip = "D394" Or myClickDe.tip = "D390")

                    IgnoraVerificarea.Visible = (myClickDe.stare_tip = 12 Or myClickDe.stare_tip = 2 Or myClickDe.stare_tip = 19)
                    ' Retry is offered for states 2, 4, 5, 10 to 14, 31 and 32, and for state 3
                    ' only while depp.Tag is not "pause".
                    IncearcaDinNou.Visible = (myClickDe.stare_tip = 3 AndAlso depp.Tag <> "pause") Or myClickDe.stare_tip = 2 Or myClickDe.stare_tip = 4 Or myClickDe.stare_tip = 5 _
                        Or myClickDe.stare_tip = 10 Or myClickDe.stare_tip = 11 Or myClickDe.stare_tip = 12 Or myClickDe.stare_tip = 13 Or myClickDe.stare_tip = 14 _
                    Or myClickDe.stare_tip = 31 Or myClickDe.stare_tip = 32
                    ' Take-over appears only for state 10 rows whose usn differs from
                    ' pr.myUsername.
                    DePreia.Visible = myClickDe.stare_tip = 10 AndAlso myClickDe.usn <> pr.myUsername

                    Reanalizeaza.Visible = myClickDe.stare_tip = 19 Or myClickDe.stare_tip = 21 Or myClickDe.stare_tip = 20 Or myClickDe.stare_tip = 22 Or myClickDe.stare_tip = 32
                    ModificaFirmaDe.Visible = myClickDe.cui > 0

                    ' When the receipt item is disabled but a receipt index exists, the item shows
                    ' that index instead of its usual label.
                    If Not DeschideRecipisa.Enabled AndAlso myClickDe.recip_id <> 0 Then
                        DeschideRecipisa.Text = "Index: " & myClickDe.recip_id
                    Else
                        DeschideRecipisa.Text = "Deschide recipisa"
                    End If

                    If myClickDe.hide Then
                        Vizibilitate.Image = My.Resources.eye
                        Vizibilitate.Text = "Arată în listă"
                    Else
                        Vizibilitate.Image = My.Resources.eyebar
                        Vizibilitate.Text = "Ascunde din listă"
                    End If

                    ' Deletion is blocked only when pr.modpasiv is nonzero, the state is 20 or 21,
                    ' and both the PDF and receipt fields differ from pr.Object0. If any one of
                    ' these fails, deletion is enabled.
                    StergeDecl.Enabled = pr.modpasiv = 0 Or (myClickDe.stare_tip <> 20 AndAlso myClickDe.stare_tip <> 21) Or myClickDe.file_PDF = pr.Object0 Or myClickDe.file_recip = pr.Object0
                    ' Both search items are reset on every click, so they appear only when a case
                    ' below sets them for the clicked column.
                    DeclCauta.Visible = False
                    DeclCautaLu.Visible = False
                    DeclCauta.ForeColor = DefaultForeColor
                    Dim x As String = DataGridView1.Rows(info.RowIndex).Cells(info.ColumnIndex).Value.ToString

                    ' Search items are offered only for single-line cell text under 80 characters.
                    If x.Length < 80 AndAlso x.IndexOf(Environment.NewLine) = -1 Then 'daca e scurt
                        Select Case DataGridView1.Columns(info.ColumnIndex).Name
                            Case "defirma", "decui", "deluna", "detip", "destare_text", "derecip_id", "deusn"
                                ' Example: "ABCDEFGHIJKL" becomes "Caută ABCDEFGHIJ…".
                                If x.Length > 10 Then x = x.Substring(0, 10) & "…"
                                DeclCauta.Text = "Caută " & x
                                DeclCauta.Visible = True
                            Case "derecip_data"
                                DeclCauta.Text = "Caută " & x

                                DeclCauta.Visible = True
                                If x.Length > 0 Then
                                    ' Reads the year from characters 0 to 3 and a two-digit month
                                    ' from characters 5 and 6, then passes the month number to
                                    ' numeluni for the label.
                                    DeclCautaLu.Text = "Caută " & numeluni(CInt(x.Substring(5, 2))) & " " & x.Substring(0, 4)
                                    DeclCautaLu.Visible = True
                                End If
                            Case "deamef"
                                If x.Length > 0 Then
                                    ' Searches on the first 10 characters of the cell.
                                    DeclCauta.Text = "Caută " & x.Substring(0, 10)
                                    DeclCauta.Visible = True
                                End If
                            Case "deemail_de_stare"
                                DeclCauta.ForeColor = Color.Magenta
                                DeclCauta.Text = "Caută"
                                DeclCauta.Visible = True
                                ' The "●" mark in the cell selects the sent-email wording. An
                                ' email_de_stare of 1 or 2 then adds an error or no-error suffix.
                                If x.Contains("●") Then
                                    DeclCauta.Text &= " trimis email"
                                Else
                                    DeclCauta.Text &= " fără email"
                                End If
                                If myClickDe.email_de_stare = 1 Then DeclCauta.Text &= " eroare"
                                If myClickDe.email_de_stare = 2 Then DeclCauta.Text &= " fără eroare"
                            Case "deplati"
                                ' An empty payment cell is searched as "inexistente". The email
                                ' and SMS payment states add their suffixes separately, so both
                                ' can append.
                                If x.Length = 0 Then x = "inexistente"
                                DeclCauta.ForeColor = Color.Magenta
                                DeclCauta.Text = "Caută plăți " & x
                                DeclCauta.Visible = True
                                If myClickDe.email_pl_stare = 1 Then DeclCauta.Text &= " eroare"
                                If myClickDe.email_pl_stare = 2 Then DeclCauta.Text &= " fără eroare"
                                If myClickDe.sms_pl_stare = 1 Then DeclCauta.Text &= " eroare"
                                If myClickDe.sms_pl_stare = 2 Then DeclCauta.Text &= " fără eroare"
                        End Select
                    End If
                End If

                ' This runs outside the short-text check, so the payments item and the menu appear
                ' for any found declaration, whatever the cell text.
                OP_tsmenu.Enabled = myClickDe.plati.Count > 0
                MenuDecl.Show(DataGridView1, New Point(e.X, e.Y))
            End If
        End If

        ' A header click resets sorting only for columns in programmatic sort mode, and only when
        ' mspt is not the default point.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If info.Type = DataGridViewHitTestType.ColumnHeader Then
                If DataGridView1.Columns(info.ColumnIndex).SortMode = DataGridViewColumnSortMode.Programmatic Then
                    If mspt <> New Point Then
                        ' Example: mspt (100,5) and a click at (101,6) are about 1.41 pixels
                        ' apart. That is under 2, so tbsort_Change gets the column name with
                        ' SortOrder.None and showtabel(False) redraws. A click at (102,5) is
                        ' exactly 2 away and does nothing.
                        Dim distt = Math.Sqrt((Math.Abs(mspt.X - e.X) ^ 2) + (Math.Abs(mspt.Y - e.Y) ^ 2))
                        If distt < 2 Then
                            tbsort_Change(DataGridView1.Columns(info.ColumnIndex).Name, SortOrder.None)
                            showtabel(False)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

End Class
