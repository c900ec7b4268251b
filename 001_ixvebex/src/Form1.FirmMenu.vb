' Drives the firm table's menus on the main form: it sets which DataGridView3 columns are shown,
' resets the layout, restores the default sort, and runs a tools menu whose items mostly open
' modal dialogs. Dialogs get either a type code string or myClickCf, the firm record the form
' holds as current. A few handlers work on the "cf" MongoDB collection directly: one creates a
' record with _id -1 on first use, and another raises a per-firm counter and builds a
' comma-separated payment URL. The nested tbfilters part turns a date range into a UTC interval
' with an exclusive end and stores it in dtiv under its field.
Imports MongoDB.Driver

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "meniu fi"

    ''' <summary>
    ''' All 24 column items share this handler. It does not flip only the clicked column; it copies
    ''' every item's Checked state to its DataGridView3 column, so the grid always matches the whole
    ''' menu. Each string must equal a column's Name, because the string indexer returns Nothing for
    ''' an unknown name and setting Visible on that throws.
    ''' </summary>
    Private Sub fiTbl_Click(sender As Object, e As EventArgs) Handles v_firegcom.Click, v_ficaen.Click, v_firep.Click, v_fiusn.Click, v_fiprts.Click, v_fiemls.Click, v_figrupa.Click, v_fiab.Click, v_fiac.Click, v_fiefa.Click, v_fietr.Click, v_fispv.Click, v_fiepl.Click, v_fistp.Click, v_fiali.Click, v_fi_id.Click, v_fiadresa.Click, v_ficert.Click, v_fiemail.Click, v_fiobs.Click, v_fires.Click, v_fitel.Click, v_fitrez.Click, v_fivector.Click

        DataGridView3.Columns("fiali").Visible = v_fiali.Checked
        DataGridView3.Columns("fi_id").Visible = v_fi_id.Checked
        DataGridView3.Columns("firegcom").Visible = v_firegcom.Checked
        DataGridView3.Columns("ficert").Visible = v_ficert.Checked
        DataGridView3.Columns("fiadresa").Visible = v_fiadresa.Checked
        DataGridView3.Columns("fiobs").Visible = v_fiobs.Checked
        DataGridView3.Columns("fires").Visible = v_fires.Checked
        DataGridView3.Columns("fivector").Visible = v_fivector.Checked
        DataGridView3.Columns("fitrez").Visible = v_fitrez.Checked
        DataGridView3.Columns("fiemail").Visible = v_fiemail.Checked
        DataGridView3.Columns("fitel").Visible = v_fitel.Checked
        DataGridView3.Columns("firep").Visible = v_firep.Checked
        DataGridView3.Columns("figrupa").Visible = v_figrupa.Checked
        DataGridView3.Columns("ficaen").Visible = v_ficaen.Checked
        DataGridView3.Columns("fiprts").Visible = v_fiprts.Checked
        DataGridView3.Columns("fiemls").Visible = v_fiemls.Checked
        DataGridView3.Columns("fiab").Visible = v_fiab.Checked
        DataGridView3.Columns("fiac").Visible = v_fiac.Checked
        DataGridView3.Columns("fispv").Visible = v_fispv.Checked
        DataGridView3.Columns("fiefa").Visible = v_fiefa.Checked
        DataGridView3.Columns("fietr").Visible = v_fietr.Checked
        DataGridView3.Columns("fiepl").Visible = v_fiepl.Checked
        DataGridView3.Columns("fistp").Visible = v_fistp.Checked
        DataGridView3.Columns("fiusn").Visible = v_fiusn.Checked

    End Sub

    ''' <summary>
    ''' Each call passes a column name, a number and a flag to pr.tbl_col. fifirma is included here
    ''' even though it has no visibility item above. The menu is closed only after all 25 calls have
    ''' run.
    ''' </summary>
    Private Sub fiReseteazaColoane_Click(sender As Object, e As EventArgs) Handles FiReseteazaColoane.Click

        pr.tbl_col("fifirma", 120, True)
        pr.tbl_col("fiali", 100, False)
        pr.tbl_col("fi_id", 56, False)
        pr.tbl_col("firegcom", 88, False)
        pr.tbl_col("ficert", 63, True)
        pr.tbl_col("fiadresa", 150, False)
        pr.tbl_col("fivector", 276, True)
        pr.tbl_col("fiobs", 50, False)
        pr.tbl_col("fires", 50, False)
        pr.tbl_col("fitrez", 33, False)
        pr.tbl_col("fiemail", 33, False)
        pr.tbl_col("fitel", 33, False)
        pr.tbl_col("firep", 50, False)
        pr.tbl_col("figrupa", 38, False)
        pr.tbl_col("ficaen", 38, False)
        pr.tbl_col("fiprts", 40, False)
        pr.tbl_col("fiemls", 40, False)
        pr.tbl_col("fiab", 40, False)
        pr.tbl_col("fiac", 40, False)
        pr.tbl_col("fispv", 33, True)
        pr.tbl_col("fiefa", 33, False)
        pr.tbl_col("fietr", 33, False)
        pr.tbl_col("fiepl", 33, True)
        pr.tbl_col("fistp", 33, True)
        pr.tbl_col("fiusn", 100, False)

        fiMenuTbl.Close()


    End Sub

    ''' <summary>
    ''' Clearing fifirma's search text in code does not raise LostFocus, so the handler is called
    ''' directly to make the search box react to the now-empty text.
    ''' </summary>
    Private Sub fiOrdonareImplicita_Click(sender As Object, e As EventArgs) Handles FiOrdonareImplicita.Click

        tbsort_Change("fifirma", SortOrder.Ascending)
        fiMenuTbl.Close()

        fifsearch.Text = ""
        fsearch_LostFocus(fifsearch, EventArgs.Empty)

    End Sub

    Private Sub fibtninstrumente_Click(sender As Object, e As EventArgs) Handles fibtninstrumente.Click

        ' The point is in the button's own coordinates, so (0, Height) opens the menu flush under
        ' the button's lower edge. For example, a 23-pixel-high button puts it at y = 23.
        fiMenuInstrumente.Show(fibtninstrumente, New Point(0, fibtninstrumente.Height))

    End Sub

    ''' <summary>
    ''' Eight items share this handler, and each is matched by its control Name to the code Dialog13
    ''' receives. sender is Object, so reading sender.Name is late-bound. A name missing from the
    ''' Select would leave tip as an empty string, but all eight handled items are listed.
    ''' </summary>
    Private Sub RaportVectorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RaportSume.Click, RaportActivitati.Click, RaportDeclaratii.Click, RaportRectificative.Click, RaportVector.Click, RaportAMEF.Click, RaportStare.Click, ActualizareDateFirme.Click

        Dim tip As String = ""

        Select Case sender.Name
            Case "RaportVector" : tip = "V"
            Case "RaportSume" : tip = "S"
            Case "RaportRectificative" : tip = "REC"
            Case "RaportDeclaratii" : tip = "R"
            Case "RaportAMEF" : tip = "A"
            Case "RaportActivitati" : tip = "C"
            Case "ActualizareDateFirme" : tip = "VSPV"
            Case "RaportStare" : tip = "STF"
        End Select

        Dim myDialog13 As New Dialog13 With {.tip = tip}
        myDialog13.ShowDialog()

    End Sub

    Private Sub AdaugaFirmaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AdaugaFirma.Click

        Dim d7 As New Dialog7
        d7.ShowDialog()

    End Sub

    Private Sub CopiazaCif_Click(sender As Object, e As EventArgs) Handles CopiazaCif.Click

        Try
            ' Any exception from the clipboard or from reading myClickCf is caught, and its
            ' message goes to pr.probleme.
            Clipboard.SetText(myClickCf._id)
        Catch ex As Exception
            pr.probleme(ex.Message)
        End Try

    End Sub

    Private Sub Export_Click(sender As Object, e As EventArgs) Handles FiExport.Click

        ' Export and import are called through the Dialog7 name without constructing a dialog,
        ' unlike the add and edit handlers, which create a new Dialog7.
        Dialog7.export()

    End Sub

    Private Sub Import_Click(sender As Object, e As EventArgs) Handles FiImport.Click

        Dialog7.import()

    End Sub

    Private Sub AdaugaSolicitariSPV_Click(sender As Object, e As EventArgs) Handles AdaugaSolicitariSPV.Click

        ' myCf is Nothing here, so Dialog11 opens without a specific firm. The per-firm handler
        ' further down passes myClickCf with the same filters flag.
        Dim myDialog11 As New Dialog11 With {.filters = True, .myCf = Nothing}
        myDialog11.ShowDialog()

    End Sub

    Private Sub ExportAMEFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportAMEFToolStripMenuItem.Click

        Try
            ' The executable is started by bare file name. If it cannot be found, the exception is
            ' reported instead of escaping.
            Process.Start("belrilix6export.exe")
        Catch ex As Exception
            pr.probleme(ex.Message)
        End Try

    End Sub

    Private Sub TransiteSumarFacturi_Click(sender As Object, e As EventArgs) Handles TransmiteSumarFacturi.Click

        Dim d31 As New Dialog30
        d31.ShowDialog()

    End Sub

    Private Sub TrimitePlatiVector_Click(sender As Object, e As EventArgs) Handles TrimitePlatiVector.Click

        Dim myDialog8 As New Dialog8 With {.tip = "V"}
        myDialog8.ShowDialog()

    End Sub

    Private Sub GenereazaD100XML_Click(sender As Object, e As EventArgs) Handles GenereazaD100XML.Click

        ' The Yes/No answer only sets selected; Dialog13 opens either way, with the "D100" code.
        ' The D112 and F4109 handlers below follow the same pattern.
        Dim selected As Boolean = (MessageBox.Show("Ați transmis toate declarațiile D100 și D101 la firmele cu impozite mai mari decât zero?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes)

        Dim myDialog13 As New Dialog13 With {.selected = selected, .tip = "D100"}

        myDialog13.ShowDialog()

    End Sub

    Private Sub GenereazaD112XML_Click(sender As Object, e As EventArgs) Handles GenereazaD112XML.Click

        Dim selected As Boolean = (MessageBox.Show("Ați transmis toate declarațiile D112 la firmele cu angajați?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes)

        Dim myDialog13 As New Dialog13 With {.selected = selected, .tip = "D112"}

        myDialog13.ShowDialog()

    End Sub

    Private Sub GenereazaF4109XML_Click(sender As Object, e As EventArgs) Handles GenereazaF4109XML.Click

        Dim selected As Boolean = (MessageBox.Show("Ați transmis toate declarațiile A4200?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes)

        Dim myDialog13 As New Dialog13 With {.selected = selected, .tip = "F4109"}

        myDialog13.ShowDialog()

    End Sub

    Private Sub GenereazaDocumenteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GenereazaDocumenteToolStripMenuItem.Click

        Dim d6 As New Dialog6
        d6.ShowDialog()

    End Sub

    Private Sub TransmiteEmailSMS_Click(sender As Object, e As EventArgs) Handles TransmiteEmailSMS.Click

        Dim d14 As New Dialog14
        d14.ShowDialog()

    End Sub

    Private Sub ModificaFirma_Click(sender As Object, e As EventArgs) Handles ModificaFirma.Click

        Dim myDialog7 As New Dialog7 With {.myCf = myClickCf}
        myDialog7.ShowDialog()

    End Sub

    Private Sub ModificaFirmaImplicit_Click(sender As Object, e As EventArgs) Handles ModificaFirmaImplicit.Click

        ' The record with _id -1 is inserted with firma "(IMPLICIT)" the first time it is missing.
        ' This way Dialog7 always edits a document that already exists in "cf".
        Dim tbl = pr.db.GetCollection(Of proces.oCf)("cf")

        Dim myCf = tbl.Find(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", -1)).FirstOrDefault

        If IsNothing(myCf) Then

            myCf = New proces.oCf With {._id = -1, .firma = "(IMPLICIT)"}
            tbl.InsertOne(myCf)

        End If

        Dim myDialog7 As New Dialog7 With {.myCf = myCf}
        myDialog7.ShowDialog()

    End Sub

    Private Sub StergeFirma_Click(sender As Object, e As EventArgs) Handles StergeFirma.Click

        ' Nothing changes on No. On Yes, pr.cf_sterge receives the current firm before
        ' showtabel(False) runs.
        If MessageBox.Show("Șterge firma?", "IxveBex", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            pr.cf_sterge(myClickCf)
            showtabel(False)
        End If

    End Sub

    Private Sub fiTransmiteEmail_Click(sender As Object, e As EventArgs) Handles fiTransmiteEmail.Click

        ' Dialog14 is given a list holding only the current firm's _id. The menu-wide email
        ' handler opens Dialog14 without setting cuis.
        Dim cuis As New List(Of Long)
        cuis.Add(myClickCf._id)
        Dim d14 As New Dialog14 With {.cuis = cuis}
        d14.ShowDialog()

    End Sub

    Private Sub AdaugaSolicitareSPVFirma_Click(sender As Object, e As EventArgs) Handles AdaugaSolicitareSPVFirma.Click

        Dim myDialog11 As New Dialog11 With {.filters = True, .myCf = myClickCf}
        myDialog11.ShowDialog()

    End Sub

    Private Sub AdaugaSolicitareActivitati_Click(sender As Object, e As EventArgs) Handles AdaugaSolicitareActivitati.Click

        Dim myDialog23 As New Dialog23 With {.cui = myClickCf._id}
        myDialog23.ShowDialog()

    End Sub

    Private Sub opfv_Click(sender As Object, e As EventArgs) Handles fiOP.Click

        Dim myDialog9 As New Dialog9 With {.myCf = myClickCf}
        myDialog9.ShowDialog()

    End Sub

    Private Sub opcp_Click(sender As Object, e As EventArgs) Handles fiOPCP.Click

        ' tipplata is the clicked item's Text, read late-bound from sender.
        Dim tipplata As String = sender.Text

        ' The current counter is used in the URL, then incremented and written back with a plain
        ' Set of the in-memory value. For example, nropfv 5 puts "5" in the URL and stores 6.
        Dim cotatva As String = myClickCf.nropfv.ToString
        myClickCf.nropfv += 1

        pr.db.GetCollection(Of proces.oCf)("cf").UpdateOne(Builders(Of proces.oCf).Filter.Eq(Of Long)("_id", myClickCf._id),
                                                               Builders(Of proces.oCf).Update.Set(Of Integer)("nropfv", myClickCf.nropfv)
                                                               )

        Dim factura As String = ""

        Dim den As String = myClickCf.firma
        ' The name is cut to 30 characters before escaping, so the cut can never split a %XX
        ' sequence.
        If den.Length > 30 Then den = den.Substring(0, 30)
        den = Uri.EscapeDataString(den)

        Dim cui As String = myClickCf._id.ToString

        ' Commas are removed first, because the URL fields are comma-separated. The text is then
        ' cut to 66 characters and escaped. An 80-character address keeps its first 66 characters.
        Dim adresa As String = myClickCf.adresa.Replace(",", "")
        If adresa.Length > 66 Then adresa = adresa.Substring(0, 66)
        adresa = Uri.EscapeDataString(adresa)

        ' The first IBAN containing "TREZ" (case-sensitive) is used. If none matches, the IBAN
        ' field stays blank.
        Dim iban As String = ""
        For Each item As String In myClickCf.iban
            If item.Contains("TREZ") = True Then
                iban = item
                Exit For
            End If
        Next

        ' The fragment after # holds 12 comma-separated fields: counter, empty invoice, name, id,
        ' address, IBAN, name and id again, payment type, an empty field, fixed pre-escaped text,
        ' and today's date. The escaped slashes in the format keep a literal "/" whatever the
        ' culture's date separator is.
        Dim url As String = "https://www.g7.ro/opfv/#" & cotatva & "," & factura & "," & den & "," & cui & "," & adresa & "," & iban & "," & den & "," & cui & "," & tipplata & "," & "" & "," & "Transfer%20intre%20conturile%20proprii" & "," & Date.Today.ToString("dd\/MM\/yyyy")

        ' Process.Start receives a URL rather than a file, so shell execution hands it to the
        ' default browser.
        Process.Start(url)

    End Sub

    Private Sub GenereazaF4109_Click(sender As Object, e As EventArgs) Handles GenereazaF4109.Click

        ' This calls pr.formular_a4109 directly with Date.MinValue and 0 instead of opening a
        ' dialog.
        pr.formular_a4109(myClickCf, Date.MinValue, 0)

    End Sub

    Private Sub FormularePDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FormularePDFToolStripMenuItem.Click

        Dim myDialog16 As New Dialog16 With {.myCf = myClickCf}
        myDialog16.ShowDialog()
    End Sub

#End Region

#Region "notifyicon"

        ''' <summary>
        ''' The defaults, an empty column and SortOrder.None, describe an unsorted state.
        ''' </summary>
        Public Class oFsort
            Public col As String = ""
            Public ord As SortOrder = SortOrder.None
        End Class

        Partial Public Class tbfilters

            Private tb As RichTextBox
            Private [field] As String
            Private vstart As Date, vstop As Date
            Private eq As Boolean

            ''' <summary>
            ''' Adds one date-range filter for [field]. Several ranges can build up under the same
            ''' field. Reversed bounds are swapped so start &lt;= stop. The end is then made
            ''' exclusive: if either bound has a time of day, one second is added, so 10:00:00 to
            ''' 10:30:00 ends at 10:30:01. If both are midnight, one day is added, so the last day
            ''' is fully included.
            ''' </summary>
            Private Sub dtivadd()

                If dtiv.ContainsKey([field]) = False Then dtiv.Add([field], New List(Of oDtiv))

                If vstart > vstop Then
                    Dim swap As Date = vstart
                    vstart = vstop
                    vstop = swap
                End If

                'daca data de start MAI MARE DECAT ZERO sau e data de sfarsit MAI MARA DECAT ZERO adaug SECUNDA
                If vstart.TimeOfDay.TotalSeconds > 0 Or vstop.TimeOfDay.TotalSeconds > 0 Then vstop = vstop.AddSeconds(1) Else vstop = vstop.AddDays(1)

                ' The bounds are read as times in pr.ROtime and converted to UTC after the end
                ' adjustment, so the added second or day is counted in local time.
                vstart = TimeZoneInfo.ConvertTime(vstart, Form1.pr.ROtime, TimeZoneInfo.Utc)
                vstop = TimeZoneInfo.ConvertTime(vstop, Form1.pr.ROtime, TimeZoneInfo.Utc)

                ' eq is stored with each range alongside the converted bounds.
                dtiv([field]).Add(New oDtiv With {.vstart = vstart, .vstop = vstop, .eq = eq})

            End Sub

        End Class

        Private Sub NotifyIcon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.Click

            ' Clicking the tray icon brings the main form to the front.
            Activate()

        End Sub

#End Region

#Region "ajutator"

    Private Sub statustel_Click(sender As Object, e As EventArgs) Handles statustel.Click

        ' FormSuport is shown modally through its default instance, so a new form is not created
        ' on each click.
        FormSuport.ShowDialog()

    End Sub

#End Region

End Class
