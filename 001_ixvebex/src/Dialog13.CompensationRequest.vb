' Builds a tax-debt compensation request for the current taxpayer in two background-worker passes.
' compensare_bw loads the taxpayer record into cfs(0) and checks balances through rol_lines and
' rol_comps. compensare_ready then lists each sld entry in the grid, tomato for positive balances
' and green otherwise. compensarePDF_bw takes the entries whose positions are in sels, pairs
' overpayments with arrears and writes the request as a PDF, after which compensarePDF_ready
' resets the controls. Both workers return an empty string on success and Romanian problem text
' otherwise, and the completion handlers pass that text to Form1.pr.probleme.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Driver
Imports MongoDB.Bson

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the background worker; e.Argument(0) must be the proces whose db is queried.
    ''' </summary>
    Private Sub compensare_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        bgwe.ReportProgress(0, {ProgressBarStyle.Marquee, "Calcul fișă rol"})
        Dim srp As proces = CType(e.Argument(0), proces)
        Dim rdat As New oRdat
        Dim probl As String = ""
        ' Looks up the taxpayer by mySp.cui; when no record exists an empty one is used, so the
        ' PDF still renders with placeholders.
        Dim cf1 As proces.oCf = srp.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", mySp.cui)).FirstOrDefault

        If IsNothing(cf1) Then cf1 = New proces.oCf
        ' VB treats a Nothing string as equal to "", so both missing and empty fields get a dotted
        ' placeholder to be filled in by hand on the printed form.
        If cf1.adresa = "" Then cf1.adresa += "............................................"
        If cf1.rep = "" Then cf1.rep = "......................"
        If cf1.repfun = "" Then cf1.repfun += "......................"

        ' cfs(0) is the record the PDF worker later reads for the name, id, address and
        ' representative.
        cfs.Add(0, cf1)

        ' An empty string from rol_lines means success; any other text skips the balance check and
        ' becomes the result.
        probl = rol_lines(srp, rdat)

        If probl = "" Then
            Dim lrest As Long = 0
            Dim lexc As Long = 0
            ' Both totals are examined only after rol_comps returns; a zero in either adds its own
            ' message, so both messages can appear together.
            rol_comps(rdat, lrest, lexc)
            If lrest = 0 Then probl += "Nu există sume plătite în plus. "
            If lexc = 0 Then probl += "Nu există sume restante. "
        End If

        bgwe.ReportProgress(100, {0, "Pregătit"})
        e.Result = probl
    End Sub

    ''' <summary>
    ''' On an error or on problem text the dialog closes; otherwise the grid is filled.
    ''' </summary>
    Private Sub compensare_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
            Me.Close()
        ElseIf e.Result <> "" Then
            Form1.pr.probleme(e.Result)
            Me.Close()
        Else
            ' Rows are addressed by the counter i, which matches the new row only if the grid
            ' starts empty; i is also stored in the id column, the same position the PDF worker
            ' tests against sels.
            Dim i As Integer = 0
            For Each item In sld
                DataGridView1.Rows.Add()
                DataGridView1.Rows(i).Cells("id").Value = i
                DataGridView1.Rows(i).Cells("sel").Value = True
                DataGridView1.Rows(i).Cells("firma").Value = item.Key
                DataGridView1.Rows(i).Cells("res").Value = item.Value.ToString("N0")
                ' Positive balances, named as arrears in the PDF, show red; zero and negative
                ' balances show green.
                DataGridView1.Rows(i).DefaultCellStyle.BackColor = If(item.Value > 0, Color.Tomato, Color.PaleGreen)
                i += 1
            Next
            pgr.Visible = False
            headcb.Checked = True
            recalcul()
        End If
    End Sub

    Private Sub compensarePDF_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim srp As proces = CType(e.Argument(0), proces)
        Dim probl As String = ""
        Dim dt As New List(Of String())
        Dim sner As New Dictionary(Of String, Decimal)
        Dim minim As Double = 0
        Dim dif As Integer = 0
        Dim nr As Integer = 0

        ' nr follows the same sld enumeration order used to fill the grid, so a position in sels
        ' picks the matching entry.
        For Each item In sld
            If sels.Contains(nr) Then
                sner.Add(item.Key, item.Value)
            End If
            nr += 1
        Next

        ' Greedy pairing: take the first negative entry and the first positive one, and move the
        ' smaller absolute amount between them. With A=-300, B=200, C=150, the first pass moves
        ' 200 from B to A (A=-100, B=0), the second moves 100 from C to A (A=0, C=50), and the
        ' third finds no pair and ends with dif=300. Each pass zeroes at least one entry, so the
        ' loop ends.
        Do
            Dim de As String = ""
            Dim la As String = ""
            minim = 0
            For Each item In sner
                If item.Value < 0 Then
                    For Each item2 In sner
                        If item2.Value > 0 Then
                            minim = Math.Min(item2.Value, Math.Abs(sner(item.Key)))
                            de = item.Key : la = item2.Key
                            Exit For
                        End If
                    Next
                    If minim <> 0 Then Exit For
                End If
            Next

            ' sner is changed only after both For Each loops end, because changing a Dictionary
            ' while enumerating it throws.
            If minim <> 0 Then
                sner(de) += minim
                sner(la) -= minim
                dt.Add({minim.ToString("N0"), la, de})
                ' dif is an Integer, so each amount is rounded as it is added; it is the total
                ' quoted in the request text.
                dif += minim
            End If

        Loop While minim <> 0

        If dt.Count > 0 Then
            ' The name carries the taxpayer id, and FileMode.Create overwrites any earlier request
            ' for the same taxpayer.
            rf = Form1.pr.AppData + "temp\compensare_" & cfs(0)._id & ".pdf"
            ' Step 1: Creating the Document.
            Dim document As New Document(PageSize.A4, 50, 50, 30, 30)
            ' Step 2: Creating the Writer.
            Dim writer As PdfWriter
            ' If the file cannot be created, its message is returned and no document is written.
            Try
                writer = PdfWriter.GetInstance(document, New System.IO.FileStream(rf, System.IO.FileMode.Create))
            Catch ex As Exception
                probl += ex.Message
                e.Result = probl
                Exit Sub
            End Try

            writer.PdfVersion = PdfWriter.VERSION_1_7

            document.AddTitle("Compensare")
            document.AddCreator("IxveBex")
            ' Step 3: Open the Document.
            document.Open()

            ' Arial is taken from the Windows font folder with Identity-H encoding so the Romanian
            ' diacritics render.
            FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") + "\Fonts")
            Dim font6 As Font = FontFactory.GetFont("Arial", "Identity-H", 22)
            Dim font8 As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
            ' Step 4: Adding content.
            Dim ss As String = cfs(0).firma & Environment.NewLine
            ' Ids above 10^12, which have 13 or more digits, are labelled CNP and get the personal
            ' wording below; all others are labelled CIF with company wording.
            If cfs(0)._id > 10 ^ 12 Then ss += "CNP" Else ss += "CIF"
            ss += " " & cfs(0)._id & Environment.NewLine
            ss += "Nr. "
            ' The worker runs off the UI thread, so the number and date controls are read through
            ' Me.Invoke.
            Dim fnrText As String = CStr(Me.Invoke(New Func(Of String)(Function() fnr.Text)))
            Dim fdataValue As Date = CDate(Me.Invoke(New Func(Of Date)(Function() fdata.Value)))
            If fnrText <> "" Then
                ss += fnrText & " din " & fdataValue.ToString("dd.MM.yyyy")
            Else
                ss += ".............."
            End If
            Dim par As New Paragraph(ss, font8) : par.SpacingAfter = 25 : document.Add(par)
            par = New Paragraph("Către " & catre, font8) : par.SpacingAfter = 25 : document.Add(par)
            par = New Paragraph("CERERE" & Environment.NewLine & "privind compensarea obligațiilor fiscale/bugetare", font6) : par.Alignment = Element.ALIGN_CENTER : par.SpacingAfter = 25 : document.Add(par)
            ss = ""
            If cfs(0)._id > 10 ^ 12 Then ss += "Subsemnatul/a," Else ss += "Subscrisa"
            ss += ", " & cfs(0).firma & ", cu "
            If cfs(0)._id > 10 ^ 12 Then ss += "domiciliul" Else ss += "sediul"
            ss += " în " & cfs(0).adresa & ", având CIF " & cfs(0)._id & ", în conformitate cu Art. 167 din Legea nr. 207/2015 privind Codul de procedură fiscală, cu modificările și completările ulterioare, solicit compensarea sumei de rambursat / de restituit / de plată în cuantum de " & dif.ToString("N0") & " Lei, cu obligațiile fiscale certe, lichide și exigibile pe care le înregistrez în evidența fiscală, astfel:" & Environment.NewLine
            par = New Paragraph(ss, font8) : par.Alignment = Element.ALIGN_JUSTIFIED : document.Add(par)
            Dim litem As iTextSharp.text.ListItem
            Dim bullet As New iTextSharp.text.List(False, 10.0F)
            bullet.SetListSymbol("•")
            bullet.IndentationLeft = 15.0F

            For Each item In dt
                ' item(1) is the positive entry, named as the arrears, and item(2) is the negative
                ' one, named as the overpaid account.
                par = New Paragraph("Suma restantă de " & item(0) & " Lei reprezentând """ & item(1) & """ să fie compensată cu suma plătită în plus în contul """ & item(2) & """;", font8)
                litem = New iTextSharp.text.ListItem(par) : litem.Alignment = Element.ALIGN_JUSTIFIED
                bullet.Add(litem)
            Next
            document.Add(bullet)
            par = New Paragraph("Am luat cunoștință de faptul că în situația constatării compensării de către organul fiscal central stingerea obligațiilor fiscale neachitate existente în evidența fiscală la data compensării se va face potrivit dispozițiilor art. 167 din Legea nr. 207/2015 privind Codul de procedură fiscală, cu modificările și completările ulterioare.", font8) : par.Alignment = Element.ALIGN_JUSTIFIED : par.SpacingAfter = 15 : document.Add(par)
            par = New Paragraph("Contribuabilul," & Environment.NewLine & cfs(0).repfun & "," & Environment.NewLine & cfs(0).rep & Environment.NewLine & Environment.NewLine & Environment.NewLine & "__________", font8)
            par.SpacingBefore = 15 : document.Add(par)

            ' A signature field is added only when a request number was entered. It sits at the
            ' left margin, 120 wide, spanning 10 to 40 units above the current writing position
            ' over the signature block.
            If fnrText <> "" Then
                Dim yPosition = writer.GetVerticalPosition(True)
                Dim signature = PdfFormField.CreateSignature(writer)
                signature.SetWidget(New iTextSharp.text.Rectangle(document.LeftMargin, yPosition + 40, document.LeftMargin + 120, yPosition + 40 - 30), PdfAnnotation.HighlightOutline)
                signature.FieldName = "Signature1"
                signature.Flags = PdfAnnotation.FLAGS_PRINT
                signature.SetPage()
                writer.AddAnnotation(signature)
            End If

            ' Step 5: Close the Document.
            document.Close()
            ' Opens the finished PDF with the system's default handler.
            Process.Start(rf)
        Else
            ' Reached when the selection holds no negative and positive pair to match.
            probl += "Nu se pot efectua compensări. "
        End If
        e.Result = probl
    End Sub

    ''' <summary>
    ''' Errors leave the dialog open; Panel2 is re-enabled only on success, while btnPDF and the
    ''' progress bar are reset in every case.
    ''' </summary>
    Private Sub compensarePDF_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            Form1.pr.probleme(e.Error.Message)
        ElseIf e.Result <> "" Then
            Form1.pr.probleme(e.Result)
        Else
            Panel2.Enabled = True
        End If
        btnPDF.Enabled = True
        pgr.Visible = False
    End Sub

End Class
