' Exports every company record in the MongoDB "cf" collection to an Excel workbook chosen by the
' user, using EPPlus. Each record fills one row on the "Firme" sheet, and its nested lists and
' dictionaries spread into child rows on six other sheets, each keyed by the company's _id in the
' CUI column. A first query with Form1.myFiltersCf only marks which companies count as visible. A
' second, unfiltered query sorted by firma drives the rows, so the export covers all companies
' whatever the current filter. After filling, each sheet's used range becomes a filterable table,
' the package is saved, and the saved file is opened.
Imports IO = System.IO
Imports MongoDB.Driver
Imports MongoDB.Driver.Builders
Imports MongoDB.Driver.Linq
Imports MongoDB.Bson
Imports WK.Libraries.BetterFolderBrowserNS

Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table

Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates

Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole export on the UI thread. It returns without changes if the save dialog is
    ''' cancelled, and it opens the file only after a successful save.
    ''' </summary>
    Public Sub export()
        ' Called before anything else, because the Fisiere loop further down iterates Me.spvtips
        ' for every company.
        load_spvtips()

        Dim fDialog As FileDialog = New SaveFileDialog
        fDialog.CheckPathExists = True
        fDialog.Filter = "Fișier Excel|*.xlsx"
        fDialog.Title = "Exportă firme"
        fDialog.FileName = "firme.xlsx"

        ' Any result other than OK, such as Cancel, skips the whole export without a query or file
        ' write.
        If fDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            Dim fi As IO.FileInfo = New System.IO.FileInfo(fDialog.FileName)

            ' The package lives only in memory until SaveAs. The Using block disposes it whether
            ' the save succeeds or the catch returns early.
            Using ps As New ExcelPackage
                Dim sheet_nom As ExcelWorksheet = ps.Workbook.Worksheets.Add("Firme")
                Dim sheet_v As ExcelWorksheet = ps.Workbook.Worksheets.Add("Vector")
                Dim sheet_var As ExcelWorksheet = ps.Workbook.Worksheets.Add("Variabile")
                Dim sheet_ctr As ExcelWorksheet = ps.Workbook.Worksheets.Add("Contracte")
                Dim sheet_fi As ExcelWorksheet = ps.Workbook.Worksheets.Add("Fisiere")
                Dim sheet_ab As ExcelWorksheet = ps.Workbook.Worksheets.Add("Abonamente")
                Dim sheet_act As ExcelWorksheet = ps.Workbook.Worksheets.Add("Activitati")

                ' One title list and one value list are reused for every sheet and every row. They
                ' are cleared before each refill, so stale entries never leak into the next row.
                Dim titluri As New List(Of String)

                Dim val As New List(Of Object)
                ' Each sheet keeps its own row counter starting at 1, the header row. Every
                ' counter is incremented before a row is written, so the first data row is 2 and
                ' the counters advance independently of each other.
                Dim row_f As Integer = 1
                Dim row_v As Integer = 1
                Dim row_var As Integer = 1
                Dim row_ctr As Integer = 1
                Dim row_fi As Integer = 1
                Dim row_ab As Integer = 1
                Dim row_act As Integer = 1

                'populez capul de tabel
                Dim titlu As Integer = 1

                ' Holds the _id of each company matched by the user's current filter. It is filled
                ' once and read per company to set the Vizibil column.
                Dim cfs_intrate As New List(Of Long)

                ' Column order here must match the value order built for each company further
                ' down, position for position. Both have 31 entries, and adding a field means
                ' inserting it at the same index in both.
                titluri.AddRange({"Nume", "Alias", "CUI", "TipTVA", "Reg.Comert", "Adresa", "CodPostal", "Observatii", "Reprezentant", "Functie", "Grupa", "Responsabil", "OPFV_Nr", "OPFV_Insumare", "OPFV_Estimat", "OPFV_SingurPDF", "OPFV_Tip", "Trez_Cod", "IBAN", "Email", "Email_Declaratii", "Tel", "Certificat", "Activa", "SPV", "e-Factura", "e-Transport", "EPL", "STP", "CAEN", "Vizibil"})
                sheet_nom.Row(1).Height = 30

                ' titlu is a 1-based column index, as EPPlus cells are addressed (row, column)
                ' starting at 1.
                For Each titl In titluri
                    sheet_nom.Cells(1, titlu).Value = titl
                    titlu += 1
                Next

                titluri.Clear()
                titluri.AddRange({"CUI", "Categorie", "Obiect", "Nume", "Perioada", "Termen", "Termen_Sem", "Luna_start", "Luna_stop"})
                sheet_v.Row(1).Height = 30
                titlu = 1
                For Each titl In titluri
                    sheet_v.Cells(1, titlu).Value = titl
                    titlu += 1
                Next

                titluri.Clear()
                titluri.AddRange({"CUI", "Denumire", "Valoare"})
                sheet_var.Row(1).Height = 30
                titlu = 1
                For Each titl In titluri
                    sheet_var.Cells(1, titlu).Value = titl
                    titlu += 1
                Next

                titluri.Clear()
                titluri.AddRange({"CUI", "Tip", "CUI_Partener", "Contract", "Comandă", "Descriere", "Email"})
                sheet_ctr.Row(1).Height = 30
                titlu = 1
                For Each titl In titluri
                    sheet_ctr.Cells(1, titlu).Value = titl
                    titlu += 1
                Next

                titluri.Clear()
                titluri.AddRange({"CUI", "Tip", "Tipareste", "Tr.Email", "Email"})
                sheet_fi.Row(1).Height = 30
                titlu = 1
                For Each titl In titluri
                    sheet_fi.Cells(1, titlu).Value = titl
                    titlu += 1
                Next

                titluri.Clear()
                titluri.AddRange({"CUI", "CUI_Furnizor", "Contract", "Denumire", "Valoare", "Moneda", "Avans", "Perioada", "Zi", "Termen", "Luna_start", "Luna_stop", "Ultima_luna"})
                sheet_ab.Row(1).Height = 30
                titlu = 1
                For Each titl In titluri
                    sheet_ab.Cells(1, titlu).Value = titl
                    titlu += 1
                Next

                titluri.Clear()
                titluri.AddRange({"CUI", "Contract", "Denumire", "Valoare", "Moneda", "Um", "Perioada", "Zi", "Data", "Sarcina_client", "Notificare", "Ultima_luna"})
                sheet_act.Row(1).Height = 30
                titlu = 1
                For Each titl In titluri
                    sheet_act.Cells(1, titlu).Value = titl
                    ' Only the Data column is given the short date pattern of the current culture,
                    ' so the converted activity dates show as dates and not as serial numbers.
                    If titl = "Data" Then
                        sheet_act.Column(titlu).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                    End If

                    titlu += 1
                Next

                Dim collection = Form1.pr.db.GetCollection(Of proces.oCf)("cf")
                ' This filtered query is used only to collect ids. Its result list is replaced by
                ' the full query two lines below.
                Dim lCfs = collection.Find(Form1.myFiltersCf).ToList

                For Each myCf In lCfs
                    cfs_intrate.Add(myCf._id)
                Next

                ' The empty filter returns every company, sorted ascending by firma, so the Firme
                ' sheet is alphabetical regardless of the on-screen filter.
                lCfs = collection.Find(Builders(Of proces.oCf).Filter.Empty).Sort(Builders(Of proces.oCf).Sort.Ascending("firma")).ToList
                For Each myCf In lCfs
                    ' Boolean fields are written as 0/1 integers so the sheet holds numbers, not
                    ' True/False text. Each flag starts at 0 and becomes 1 only when its field is
                    ' True.
                    Dim suopfv As Integer = 0
                    Dim estopfv As Integer = 0
                    Dim tpdopfv As Integer = 0
                    Dim OPF_rap As Integer = 0
                    Dim spv As Integer = 0
                    Dim efact As Integer = 0
                    Dim etr As Integer = 0
                    Dim epl As Integer = 0
                    Dim stp As Integer = 0
                    Dim cui_intrat As Integer = 0

                    If myCf.suopfv Then suopfv = 1
                    If myCf.estopfv Then estopfv = 1
                    If myCf.tpdopfv Then tpdopfv = 1
                    If myCf.spv Then spv = 1
                    If myCf.efa Then efact = 1
                    If myCf.etr Then etr = 1
                    If myCf.epl Then epl = 1
                    If myCf.stp Then stp = 1
                    ' The Activa column is filled from myCf.activa through OPF_rap.
                    If myCf.activa Then OPF_rap = 1
                    ' List.Contains scans cfs_intrate linearly for each company. A company that
                    ' the filter hid gets 0, so with ids 10 and 20 matched, a company with id 30
                    ' is exported with Vizibil = 0.
                    If cfs_intrate.Contains(myCf._id) Then cui_intrat = 1

                    val.Clear()
                    ' IBANs are joined into one comma-separated cell, so a list holding "A" and
                    ' "B" becomes "A,B". An empty list gives an empty string.
                    val.AddRange({myCf.firma, myCf.ali, myCf._id, myCf.tiptva, myCf.regcom, myCf.adresa, myCf.cp, myCf.obs, myCf.rep, myCf.repfun, myCf.grupa, myCf.res, myCf.nropfv, suopfv, estopfv, tpdopfv, myCf.tipopfv, myCf.trez, String.Join(",", myCf.iban), myCf.email, myCf.emaildecl, myCf.tel, myCf.cert, OPF_rap, spv, efact, etr, epl, stp, myCf.caen, cui_intrat})
                    Dim i As Integer = 1

                    row_f += 1

                    For Each aCol In val
                        sheet_nom.Cells(row_f, i).Value = aCol
                        i += 1
                    Next

                    ' Each vector entry becomes one Vector row. The codes are translated to
                    ' letters, and any category or period code not listed leaves an empty string.
                    For Each oVect In myCf.vector
                        Dim cat As String = ""
                        Dim per As String = ""
                        Dim ter As Integer = 0
                        Dim tes As Integer = 0

                        Select Case oVect.cat
                            Case 0
                                cat = "A"
                            Case 1
                                cat = "D"
                            Case 2
                                cat = "O"
                        End Select

                        ' The deadlines are copied only for the periods that use them. Monthly (1)
                        ' keeps ter and tes at 0. Quarterly (3) copies ter only. Half-year (6) and
                        ' yearly (12) copy both, so per = 6, ter = 25, tes = 10 writes "S", 25,
                        ' 10. An unknown period writes "", 0, 0.
                        Select Case oVect.per
                            Case 1
                                per = "L"
                            Case 3
                                per = "T"
                                ter = oVect.ter
                            Case 6
                                per = "S"
                                ter = oVect.ter
                                tes = oVect.tes
                            Case 12
                                per = "A"
                                ter = oVect.ter
                                tes = oVect.tes
                        End Select

                        val.Clear()
                        val.AddRange({myCf._id, cat, oVect.obe, oVect.nue, per, ter, tes, oVect.luna_start, oVect.luna_stop})
                        i = 1

                        row_v += 1

                        For Each aCol In val
                            sheet_v.Cells(row_v, i).Value = aCol
                            i += 1
                        Next

                    Next

                    ' Each key/value pair of the company's vars dictionary becomes one Variabile
                    ' row.
                    For Each myVar In myCf.vars
                        val.Clear()
                        val.AddRange({myCf._id, myVar.Key, myVar.Value})
                        i = 1

                        row_var += 1

                        For Each aCol In val
                            sheet_var.Cells(row_var, i).Value = aCol
                            i += 1
                        Next

                    Next

                    For Each myCtr In myCf.ctrs
                        val.Clear()
                        ' pt stays an empty string unless the partner CUI is positive. The cell is
                        ' then blank instead of showing 0 for a missing partner.
                        Dim pt As Object = ""
                        Dim tip = ""

                        If myCtr.cui_p > 0 Then pt = myCtr.cui_p
                        ' Only the codes "P" and "T" are translated. Any other code leaves the Tip
                        ' cell empty.
                        Select Case myCtr.tip
                            Case "P"
                                tip = "Primit"
                            Case "T"
                                tip = "Trimis"
                        End Select

                        val.AddRange({myCf._id, tip, pt, myCtr.ctr, myCtr.ord, myCtr.des, myCtr.email})
                        i = 1

                        row_ctr += 1

                        For Each aCol In val
                            sheet_ctr.Cells(row_ctr, i).Value = aCol
                            i += 1
                        Next

                    Next

                    ' One Fisiere row is written for every entry of Me.spvtips for every company,
                    ' used or not. Five types and 100 companies give 500 rows, each with 0/1 flags
                    ' showing whether the type is in prts or emls.
                    For Each tip_spv In Me.spvtips
                        val.Clear()
                        Dim tipare = 0
                        Dim email = 0
                        Dim trmail = ""

                        If myCf.prts.Contains(tip_spv) Then tipare = 1
                        If myCf.emls.Contains(tip_spv) Then email = 1
                        ' The dictionary is checked with ContainsKey before indexing, so a type
                        ' without its own address writes an empty string and does not throw.
                        If myCf.emailfi.ContainsKey(tip_spv) Then
                            trmail = myCf.emailfi(tip_spv)
                        End If

                        val.AddRange({myCf._id, tip_spv, tipare, email, trmail})
                        i = 1

                        row_fi += 1

                        For Each aCol In val
                            sheet_fi.Cells(row_fi, i).Value = aCol
                            i += 1
                        Next
                    Next

                    ' abos is a dictionary keyed by contract. The key is written in the Contract
                    ' column and is reused on each child activity row to link it back to this
                    ' subscription.
                    For Each myAb In myCf.abos
                        Dim avns = 0
                        If myAb.Value.avans Then avns = 1

                        val.Clear()
                        val.AddRange({myCf._id, myAb.Value.furnizor, myAb.Key, myAb.Value.nume, myAb.Value.val, myAb.Value.mon, avns, myAb.Value.per, myAb.Value.zi, myAb.Value.ter, myAb.Value.luna_start, myAb.Value.luna_stop, myAb.Value.ult_luna})
                        i = 1

                        row_ab += 1

                        For Each aCol In val
                            sheet_ab.Cells(row_ab, i).Value = aCol
                            i += 1
                        Next

                        ' Activities are nested under their subscription, so the Activitati rows
                        ' for one subscription follow each other within each company's block.
                        For Each myAct In myAb.Value.acts
                            Dim prd = "-"
                            Dim sarcl As Integer = 0
                            Dim notif As Integer = 0

                            ' Here -1 maps to "D". Any period not listed keeps the default "-", so
                            ' unexpected codes stay visible rather than blank.
                            Select Case myAct.per
                                Case -1
                                    prd = "D"
                                Case 1
                                    prd = "L"
                                Case 3
                                    prd = "T"
                                Case 6
                                    prd = "S"
                                Case 12
                                    prd = "A"
                            End Select

                            If myAct.sarcl Then sarcl = 1
                            If myAct.notif Then notif = 1

                            val.Clear()
                            ' The date passes through DateExtensions.toRomanianTime before it is
                            ' written. Its cell lands in the Data column formatted as a short date
                            ' earlier.
                            val.AddRange({myCf._id, myAb.Key, myAct.nume, myAct.val, myAct.mon, myAct.um, prd, myAct.zi, DateExtensions.toRomanianTime(myAct.data), sarcl, notif, myAct.ult_luna})
                            i = 1

                            row_act += 1

                            For Each aCol In val
                                sheet_act.Cells(row_act, i).Value = aCol
                                i += 1
                            Next

                        Next

                    Next
                Next

                ' Every sheet has at least its header row, so Dimension is set. Math.Max(2, ...)
                ' stretches a header-only sheet to rows 1–2, giving the table one empty data row.
                ' The header cells become the table's column names.
                Using rangeData = sheet_nom.Cells(sheet_nom.Dimension.Start.Row, sheet_nom.Dimension.Start.Column, Math.Max(2, sheet_nom.Dimension.End.Row), sheet_nom.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    ' Table names must be unique within the workbook, which is why each sheet gets
                    ' a different name (tblf, tbla, tblv, tblc, tble, tblab, tblac).
                    Dim tblRange = sheet_nom.Tables.Add(rangeData, "tblf")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                ' Vector sheet: the same table setup as Firme, over rows 1 to the last vector row.
                Using rangeData = sheet_v.Cells(sheet_v.Dimension.Start.Row, sheet_v.Dimension.Start.Column, Math.Max(2, sheet_v.Dimension.End.Row), sheet_v.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_v.Tables.Add(rangeData, "tbla")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                ' Variabile sheet: the same table setup over its key/value rows.
                Using rangeData = sheet_var.Cells(sheet_var.Dimension.Start.Row, sheet_var.Dimension.Start.Column, Math.Max(2, sheet_var.Dimension.End.Row), sheet_var.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_var.Tables.Add(rangeData, "tblv")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                ' Contracte sheet: the same table setup over its contract rows.
                Using rangeData = sheet_ctr.Cells(sheet_ctr.Dimension.Start.Row, sheet_ctr.Dimension.Start.Column, Math.Max(2, sheet_ctr.Dimension.End.Row), sheet_ctr.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_ctr.Tables.Add(rangeData, "tblc")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                Using rangeData = sheet_fi.Cells(sheet_ctr.Dimension.Start.Row, sheet_fi.Dimension.Start.Column, Math.Max(2, sheet_fi.Dimension.End.Row), sheet_fi.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_fi.Tables.Add(rangeData, "tble")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                ' Abonamente sheet: the same table setup over its subscription rows.
                Using rangeData = sheet_ab.Cells(sheet_ab.Dimension.Start.Row, sheet_ab.Dimension.Start.Column, Math.Max(2, sheet_ab.Dimension.End.Row), sheet_ab.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_ab.Tables.Add(rangeData, "tblab")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                ' Activitati sheet: the table covers the date-formatted Data column along with the
                ' rest.
                Using rangeData = sheet_act.Cells(sheet_act.Dimension.Start.Row, sheet_act.Dimension.Start.Column, Math.Max(2, sheet_act.Dimension.End.Row), sheet_act.Dimension.End.Column) ' make sure you get at least 2 rows of cells
                    rangeData.Style.VerticalAlignment = ExcelVerticalAlignment.Center
                    Dim tblRange = sheet_act.Tables.Add(rangeData, "tblac")
                    tblRange.TableStyle = TableStyles.Light14
                    tblRange.ShowFilter = True
                End Using

                ' These set the workbook's document properties, not any sheet content.
                ps.Workbook.Properties.Title = "Firme"
                ps.Workbook.Properties.Author = "IxveBex"
                ' A failed save, for example when the target file is open in another program, is
                ' reported through Form1.pr.probleme. The Return then skips opening the file.
                Try
                    ps.SaveAs(fi)
                Catch ex As Exception
                    Form1.pr.probleme(ex.Message)
                    Return
                End Try

            End Using
            ' Runs only after SaveAs succeeded. The path is passed to the shell, so the workbook
            ' opens in whatever application is associated with .xlsx.
            Process.Start(fi.FullName)
        End If
    End Sub

End Class
