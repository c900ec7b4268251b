' Lets the user choose a form type and a month, shows how that form can be signed or filed, and
' finds the form definition valid for that month. It can also take a company and one of its bank
' accounts, then passes the built form object to Form1.pr.formular. Load fills the type, month and
' company lists, the last from the "cf" collection. Changing the type or month re-runs the lookup
' that sets vFormular.formId and enables saving. Changing the company reloads its IBANs. vFormular
' is the shared state: it is recreated on each type or month change and completed with month, cui
' and iban on save.
Imports MongoDB.Driver

Public Class Dialog16

    Public myCf As proces.oCf = Nothing
    ''' <summary>
    ''' Replaced on every type or month change, so formId reflects only the last selection.
    ''' </summary>
    Dim vFormular As proces.oFormular

    ''' <summary>
    ''' Handles both combo boxes because validity depends on type and month together.
    ''' </summary>
    Private Sub formtip_SelectedIndexChanged(sender As Object, e As EventArgs) Handles formtip.SelectedIndexChanged, fluna.SelectedIndexChanged

        'retine formularul selectat
        vFormular = New proces.oFormular

        Dim fdeclar As String = formtip.Text

        'json
        detalii.Text = "-"
        ' Details are looked up by the displayed type name, before it is mapped to a code below.
        If Form1.pr.decl_cdb.ContainsKey(fdeclar) Then
            detalii.Text = Form1.pr.decl_cdb(fdeclar)
        End If

        ' Short display names become the codes used in the config file and jar names; other types
        ' pass unchanged.
        Select Case fdeclar
            Case "S-SC"
                fdeclar = "S1002"
            Case "S-ONG"
                fdeclar = "S1014"
            Case "S-SEM"
                fdeclar = "S1027"
            Case "S-TRIM"
                fdeclar = "S1120"
        End Select

        staduk.Text = ""
        ' A code ending in lowercase "h" marks a paper-only form.
        If fdeclar.EndsWith("h") Then 'hartie
            stasign.Text = "Se depune în format hârtie"
        Else
            stasign.Text = "Poate fi semnată doar manual în Adobe Reader"
            ' Types listed in dukex skip the config check and keep the manual-signing message.
            If Not Form1.pr.dukex.Contains(fdeclar) Then
                Dim cfile As String = Form1.pr.AppData & "dist/config/versiuniCurente.txt" 'calea si numele fisierului cu configurari
                Dim allcfgduk As String = ""
                If System.IO.File.Exists(cfile) Then
                    Using scrreader As System.IO.StreamReader = New System.IO.StreamReader(cfile)
                        allcfgduk = scrreader.ReadToEnd()
                        scrreader.Close()
                    End Using

                    ' The loop starts at index 1, so the first non-empty line is skipped.
                    ' Automatic signing needs a line whose first ";" field, after removing "#",
                    ' equals the code, plus the matching jar in dist\lib.
                    Dim dukcfg() As String = allcfgduk.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                    For ix As Integer = 1 To dukcfg.Length - 1
                        'Server;Set;Versiune;Release
                        Dim iduk() As String = dukcfg(ix).Replace("#", "").Split(";"c)
                        If iduk(0) = fdeclar Then
                            If System.IO.File.Exists(Form1.pr.AppData & "dist\lib\" & fdeclar & "Pdf.jar") Then
                                stasign.Text = "Poate fi semnată automat sau în Adobe Reader"
                            Else
                                staduk.Text = "Componenta DUKIntegrator " & fdeclar & " nu este instalată"
                            End If
                        End If
                    Next
                Else
                    staduk.Text = "DUKIntegrator nu este instalat"
                End If
            End If
        End If

        'gaseste formId - valabil
        For Each Fo In Form1.pr.formulare
            If Fo.tip = formtip.Text Then
                'gaseste in interval
                Dim pdatas As String = ""
                Dim pdataf As String = ""
                ' "A-B" gives both bounds, "A+" an open end and a single value both bounds.
                ' Four-character years are widened, so "2015-2017" becomes 2015.01 to 2017.12.
                If Fo.per.Contains("-") Then
                    pdatas = Fo.per.Split("-"c)(0)
                    pdataf = Fo.per.Split("-"c)(1)
                Else
                    If Fo.per.Contains("+") Then
                        pdatas = Fo.per.Replace("+", "")
                    Else
                        pdatas = Fo.per
                        pdataf = Fo.per
                    End If
                End If
                If pdatas.Length = 4 Then
                    pdatas = pdatas & ".01"
                End If
                If pdataf.Length = 4 Then
                    pdataf = pdataf & ".12"
                End If

                ' Zero-padded yyyy.MM strings compare correctly as text, and an empty bound is
                ' open. The first matching entry wins.
                If (fluna.Text >= pdatas Or pdatas = "") AndAlso
                  (fluna.Text <= pdataf Or pdataf = "") Then

                    'completati obligatoriu
                    If Fo.xf > 0 Then
                        formfi.Visible = True
                        formiban.Visible = True
                        Label6.Visible = True
                    Else
                        formfi.Visible = False
                        formiban.Visible = False
                        Label6.Visible = False
                    End If

                    vFormular.formId = Fo
                    Exit For
                End If
            End If
        Next

        ' With no matching entry, formId stays Nothing and saving is disabled.
        If IsNothing(vFormular.formId) Then
            stasign.Text = "Indisponibil pentru perioada selectată"
            formsave.Enabled = False
        Else
            formsave.Enabled = True
        End If
    End Sub


    Private Sub formfi_SelectedIndexChanged(sender As Object, e As EventArgs) Handles formfi.SelectedIndexChanged
        formiban.Items.Clear()
        ' Items read "firm · cui", and the last part is parsed, so "Alfa · 123" gives 123. The
        ' blank item has no separator and is skipped.
        Dim parts() As String = formfi.Text.Split(New String() {" · "}, StringSplitOptions.None)
        If parts.Length > 1 Then
            Dim tcui As Int64 = Int64.Parse(parts(parts.Length - 1))
            'gaseste banci
            Dim tCf = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq(Of Int64)("_id", tcui)).FirstOrDefault()
            If Not IsNothing(tCf) Then
                For Each bban In tCf.iban
                    formiban.Items.Add(bban & " · " & Form1.pr.iban2banca(bban))
                Next
                If formiban.Items.Count > 0 Then formiban.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub formsave_Click(sender As Object, e As EventArgs) Handles formsave.Click
        With vFormular
            .luna = fluna.Text
            'fi si banca 
            .cui = 0
            .iban = ""
            If formfi.Visible Then
                If formfi.Text <> "" Then
                    Dim tmps = formfi.Text.Split(New String() {" · "}, StringSplitOptions.None)
                    .cui = CLng(tmps(tmps.Length - 1))
                End If
            End If
            If formiban.Visible Then
                If formiban.Text <> "" Then
                    Dim tmps = formiban.Text.Split(New String() {" · "}, StringSplitOptions.None)
                    ' The IBAN is the part before the separator.
                    .iban = tmps(0)
                End If
            End If
        End With

        Form1.pr.formular(vFormular)

    End Sub

    Private Sub Dialog16_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        formsave.Enabled = False
        formtip.Items.Clear()

        ' With no forms, nothing is filled and saving stays disabled.
        If Form1.pr.formulare.Count > 0 Then
            Dim tmps As String = ""
            For Each fo In Form1.pr.formulare
                'adauga un nou formular, NOU
                If fo.tip <> tmps Then
                    formtip.Items.Add(fo.tip)
                End If
                tmps = fo.tip
            Next
            formtip.SelectedIndex = 0

            fluna.Items.Clear()
            fluna.Items.Add("")
            ' Months run from January of next year back to January 2011, newest first.
            Dim tsd1 As New Date(Date.Today.Year + 1, 1, 1)
            Dim tsd2 As New Date(2011, 1, 1)
            ' Clearing again drops the blank item just added, so the month list has no empty
            ' entry.
            fluna.Items.Clear()
            While tsd1 >= tsd2
                Me.fluna.Items.Add(tsd1.ToString("yyyy.MM"))
                tsd1 = tsd1.AddMonths(-1)
            End While
            ' Defaults to the previous month, so in January it is December of the previous year.
            fluna.Text = Date.Today.AddMonths(-1).ToString("yyyy.MM")

            formfi.Items.Clear()
            formiban.Items.Clear()

            'completeaza Cui and Iban
            Dim collection = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
            Dim flistc As New List(Of FilterDefinition(Of proces.oCf))
            ' Active companies other than _id -1, limited to myFilterCui when that list is
            ' non-empty. All conditions are combined with And.
            flistc.AddRange(New FilterDefinition(Of proces.oCf)() {Builders(Of proces.oCf).Filter.Ne(Of Int64)("_id", -1),
                                                                 Builders(Of proces.oCf).Filter.Eq(Of Boolean)("activa", True)})
            'daca am un filtru pentru detalii adaug si filtre adiacente
            If Form1.pr.myFilterCui.Count > 0 Then
                flistc.Add(Builders(Of proces.oCf).Filter.In(Of Int64)("_id", Form1.pr.myFilterCui))
            End If
            Dim fcf As List(Of proces.oCf) = collection.Find(Builders(Of proces.oCf).Filter.And(flistc)).ToList()
            Dim alcui As New List(Of String)
            For Each cf In fcf
                alcui.Add(cf.firma & " · " & cf._id.ToString())
            Next
            'ordoneazal lista alfabetica
            alcui.Sort()
            ' The leading blank item allows choosing no company.
            formfi.Items.Add("")
            For Each cui In alcui
                formfi.Items.Add(cui)
            Next
            ' A preset myCf is preselected, using the same text format as the items.
            If Not IsNothing(myCf) Then
                formfi.Text = myCf.firma & " · " & myCf._id.ToString
            End If

            ' vFormular is set only by the type/month handler, so saving is enabled only if that
            ' handler ran and found a form.
            formsave.Enabled = Not IsNothing(vFormular) AndAlso Not IsNothing(vFormular.formId)
        End If

    End Sub

End Class
