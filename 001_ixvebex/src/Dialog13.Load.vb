' Sets up the report dialog for the report kind held in tip. It creates the BackgroundWorker bgw,
' attaches one DoWork handler chosen for that kind, shows or hides the filter controls (fper,
' fluna, finex, fdata, fnr, cldf) and sets the window title. Every kind except "COM" completes
' through vector_ready. "COM" completes through compensarePDF_ready and also starts a second
' worker, bgwe, at once. Afterwards fluna gets a month/year list for the listed kinds, chsels
' runs, and a 3-second timer begins calling stick. bgw itself is never started here; it only
' receives handlers.
Imports System.ComponentModel
Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    Private Sub Dialog13_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim c As String

        ' bgw is recreated on each Load, so every handler below belongs to this instance only; its
        ' progress, like bgwe's, goes to vector_ProgressChanged.
        bgw = New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        AddHandler bgw.ProgressChanged, AddressOf vector_ProgressChanged
        fltcf.Visible = True
        cldf.Visible = False
        Panel2.Visible = True
        Panel2.Enabled = False
        finex.Visible = False
        fnr.Visible = False
        fper.Visible = False
        fluna.Visible = False
        fdata.Visible = False
        btnPDF.Image = My.Resources.pdf
        btnPDF.Text = "         PDF"
        btnXLSX.Visible = True
        btnXML.Visible = False

        ' Default period choices; the "S", "EFA" and "ETR" cases clear and replace them.
        fper.Items.Clear()
        fper.Items.AddRange(New Object() {"termen în", "raportare la"})
        Text = "BelriLix - Raport "

        pgr.Value = 0
        sta.Text = "..."
        ' alist holds for the kinds that share raport_declaratii_bw and later get a blank first
        ' fluna entry with no whole-year entries; ETS, EMS and LGS use the same worker but are not
        ' in this set.
        alist = Array.IndexOf({"DEC", "SPV", "ACS", "EFA", "ETR"}, tip) >= 0
        c = ""
        ' A tip matching no Case leaves c empty, so the title becomes "BelriLix - " and bgw gets
        ' no DoWork handler.
        Select Case tip
            Case "V" : c = "Vector" : fper.Visible = True : finex.Visible = True : finex.Text = "Doar inexistente" : AddHandler bgw.DoWork, AddressOf vector_bw
            Case "S"
                c = "Sume"
                AddHandler bgw.DoWork, AddressOf sume_bw
                fper.Visible = True : fluna.Visible = True
                fper.Items.Clear()
                fper.Items.AddRange(New Object() {"", "AMEF", "≠AMEF", "CA/AIC", "Sponsor", "Salariați", "Avantaje", "CM", "Val.Facturi", "Nr.Facturi"})
                ' The fixed Sume categories are followed by every key of Form1.pr.trez_obl, in its
                ' enumeration order.
                For Each ob As KeyValuePair(Of String, proces.oObl) In Form1.pr.trez_obl
                    fper.Items.Add(ob.Key)
                Next
                ' Called directly so the controls that depend on fper match the freshly filled
                ' list without waiting for a user change.
                fper_SelectedIndexChanged(fper, EventArgs.Empty)
            Case "REC" : c = "Rectificative" : AddHandler bgw.DoWork, AddressOf rectificative_bw : fluna.Visible = True
            Case "R" : c = "Declarații" : AddHandler bgw.DoWork, AddressOf decr_bw : fluna.Visible = True
                ' Years run from next year down to 2018; for example, in 2025 the items are 2026
                ' to 2018, and index 1 selects 2025, the current year.
                Dim an As Date = Date.Today : Dim a0 As Integer = an.Year + 1, a1 As Integer = 2018
                fluna.Items.Clear() : While a0 >= a1 : fluna.Items.Add(a0) : a0 -= 1 : End While
                fluna.SelectedIndex = 1
            Case "A" : c = "AMEF" : fper.Visible = True : AddHandler bgw.DoWork, AddressOf amef_bw
            Case "D" : c = "Datorii/plăți" : fper.Visible = True : finex.Visible = True
                finex.Text = "Inclus dobânzi+penalități neinstituite" : fdata.Visible = True : fdata.Value = Today
                AddHandler bgw.DoWork, AddressOf datorii_bw
            Case "CR" : c = "Compensări" : AddHandler bgw.DoWork, AddressOf compensari_bw
            Case "COM" : c = "Compensare"
                ' COM reuses DataGridView1 and relabels its third and fourth columns, so the grid
                ' must have at least four columns.
                DataGridView1.Columns(2).HeaderText = "Obligație"
                DataGridView1.Columns(3).HeaderText = "Sumă"
                DataGridView1.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                fnr.Visible = True : fdata.Visible = True : fdata.Value = Today : resp.Visible = False : btnXLSX.Visible = False : pgr.Visible = True
                ' COM is the only kind with its own completion handler, which is why vector_ready
                ' is skipped for it further down.
                AddHandler bgw.DoWork, AddressOf compensarePDF_bw : AddHandler bgw.RunWorkerCompleted, AddressOf compensarePDF_ready
                ' crează bgwe 
                bgwe = New BackgroundWorker With {.WorkerReportsProgress = True}
                AddHandler bgwe.ProgressChanged, AddressOf vector_ProgressChanged
                AddHandler bgwe.DoWork, AddressOf compensare_bw
                AddHandler bgwe.RunWorkerCompleted, AddressOf compensare_ready
                ' Unlike bgw, bgwe starts during Load with a one-element proces array and does not
                ' support cancellation.
                bgwe.RunWorkerAsync(New proces() {Form1.pr})
            Case "BIL" : c = "Bilanțuri anuale" : AddHandler bgw.DoWork, AddressOf bilanturi_bw : fluna.Visible = True
                ' Same year list as "R" but ending at 2021; in 2025, index 1 again selects 2025.
                Dim an As Date = Date.Today : Dim a0 As Integer = an.Year + 1, a1 As Integer = 2021
                fluna.Items.Clear() : While a0 >= a1 : fluna.Items.Add(a0) : a0 -= 1 : End While
                fluna.SelectedIndex = 1
            Case "C" : c = "Activități firme" : finex.Visible = True : finex.Text = "Doar cele în lucru" : AddHandler bgw.DoWork, AddressOf activitati_bw
            Case "VSPV" : c = "Actualizare date firme" : AddHandler bgw.DoWork, AddressOf vectordinspv_bw
                cldf.Items.Clear()
                cldf.Items.AddRange(New Object() {"Nume", "Tip TVA", "Adresă", "Cod poștal", "Reg.Comerț", "Email declarații", "Telefon mobil", "Reprezentant", "Grupă", "Trezorerie", "IBAN", "CAEN", "AMEF", "Vector"})
                ' Every field starts checked.
                cldf.Visible = True : For i As Integer = 0 To cldf.Items.Count - 1 : cldf.SetItemChecked(i, True) : Next
            Case "TREZ" : c = "Extrase Trezorerie" : btnXML.Visible = True : AddHandler bgw.DoWork, AddressOf raport_extrastrez_bw
            Case "DEC" : c = "Declarații" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw
            Case "SPV" : c = "Mesaje SPV" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw
            Case "ACS" : c = "Activități" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw
            Case "EFA" : c = "Facturi" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw : fper.Visible = True
                fper.Items.Clear()
                fper.Items.AddRange(New Object() {"Dată fatură", "Dată ANAF"})
                fper.SelectedIndex = 0
            Case "ETR" : c = "Transporturi" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw : fper.Visible = True
                fper.Items.Clear()
                fper.Items.AddRange(New Object() {"Dată transport", "Dată ANAF"})
                fper.SelectedIndex = 0
            Case "ETS" : c = "Mesaje trimise" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw
            Case "EMS" : c = "Mesaje primite" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw
            Case "LGS" : c = "Jurnal procesare fișiere" : AddHandler bgw.DoWork, AddressOf raport_declaratii_bw
            Case "NEC" : c = "Neconcordanțe" : AddHandler bgw.DoWork, AddressOf raport_neconcordante_bw
            Case "STF" : c = "Stare firme" : AddHandler bgw.DoWork, AddressOf raport_stare_bw
            ' The XML generators hide Panel2, turn the PDF button into an XML button and drop XLSX
            ' export.
            Case "F4109" : c = "Generează F4109" : fper.Visible = True : Panel2.Visible = False
                btnPDF.Image = My.Resources.xml : btnPDF.Text = "        XML" : btnXLSX.Visible = False
                AddHandler bgw.DoWork, AddressOf generare_f4109_bw
            Case "D100" : c = "Generează D100/D101 pe 0" : fper.Visible = True : Panel2.Visible = False
                btnPDF.Image = My.Resources.xml : btnPDF.Text = "        XML" : btnXLSX.Visible = False
                AddHandler bgw.DoWork, AddressOf generare_d100_bw
            Case "D112" : c = "Generează D112 pe 0" : fper.Visible = True : Panel2.Visible = False
                btnPDF.Image = My.Resources.xml : btnPDF.Text = "        XML" : btnXLSX.Visible = False
                AddHandler bgw.DoWork, AddressOf generare_d112_bw
        End Select

        If tip <> "COM" Then AddHandler bgw.RunWorkerCompleted, AddressOf vector_ready
        Text = "BelriLix - " & c
        ' "R" and "BIL" are absent here, so their year-only lists built above survive; "REC" is
        ' included, so its list is rebuilt as months.
        If Array.IndexOf({"V", "A", "D", "C", "F4109", "D100", "D112", "S", "REC"}, tip) >= 0 Or alist Then
            fluna.Visible = True
            ' y1 walks backward one month at a time from January of next year to y0 inclusive. In
            ' 2025 a non-alist kind gets "2026.01", "2026", "2025.12", … ending with "2018.01",
            ' "2018".
            Dim y1 As Date = New Date(Date.Today.Year + 1, 1, 1), y0 As Date = New Date(2018, 1, 1)
            ' Only "D" reaches back to 2004, and it shares the blank first entry with the alist
            ' kinds.
            If tip = "D" Then y0 = New Date(2004, 1, 1)
            fluna.Items.Clear()
            If tip = "D" Or alist Then fluna.Items.Add("")
            While y1 >= y0
                fluna.Items.Add(y1.ToString("yyyy.MM"))
                If Not alist AndAlso y1.Month = 1 Then fluna.Items.Add(y1.ToString("yyyy"))
                y1 = y1.AddMonths(-1)
            End While
            ' "S" preselects the current year and alist kinds the blank entry. The others get
            ' "termen în" in fper, and the current month unless the kind is "D", whose period
            ' stays unselected.
            If tip = "S" Then
                fluna.Text = Date.Today.ToString("yyyy")
            ElseIf alist Then
                fluna.SelectedIndex = 0
            Else
                fper.Text = "termen în"
                If tip <> "D" Then fluna.Text = Date.Today.ToString("yyyy.MM")
            End If
        End If
        chsels()
        ' A handler is added on each Load; every tick of stim calls stick, every 3 seconds once
        ' Interval is set.
        AddHandler stim.Tick, Sub(a As Object, b As EventArgs)
                                  stick()
                              End Sub
        stim.Enabled = True
        stim.Interval = 3000
    End Sub

End Class
