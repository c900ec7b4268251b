Imports System.IO
Imports WK.Libraries.BetterFolderBrowserNS
Imports MongoDB.Driver
Imports MongoDB.Driver.Core
Imports MongoDB.Bson.Serialization.Attributes
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web
Imports OfficeOpenXml
Imports OfficeOpenXml.Drawing.Chart
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table
Imports MongoDB.Bson

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the Z reports of the current firm and month to a semicolon-separated file, or deletes
    ''' that file when the argument is "DEL". Failures go back to export_ready through the
    ''' two-element Result.
    ''' </summary>
    Private Sub export_altele_bw(sender As Object, e As DoWorkEventArgs)
        ' An empty first element means success. export_ready treats "E" as an error and "I" as a
        ' message to show.
        e.Result = {"", ""}

        Dim myloc As String = Desktop

        ' The firm's own folder is used only when it is set and exists. Otherwise the Desktop path
        ' is used, and it is created if missing.
        If _currentFirm.Location <> "" AndAlso Directory.Exists(_currentFirm.Location) Then
            myloc = _currentFirm.Location
        Else
            If Not Directory.Exists(myloc) Then Directory.CreateDirectory(myloc)
        End If

        ' The folder and the file name are joined by plain concatenation, so myloc must end with a
        ' separator. For firm 12345 and myLuna "2024-03" the name is "12345_2024-03.csv".
        Dim myfile As String = myloc & _currentFirm.Id & "_" & myLuna & ".csv"

        Dim ct As Integer = 0

        ' Deleting a file that does not exist is not an error. Only a failed delete returns "E".
        If e.Argument = "DEL" Then
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Ștergere"})

            If File.Exists(myfile) Then
                Try
                    File.Delete(myfile)
                Catch ex As Exception
                    e.Result = {"E", ex.Message}
                    Exit Sub

                End Try
            End If

            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, "Gata"})

            Exit Sub
        End If

        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Export..."})

        ' The header has six fixed columns, then a TVA_/Total_ pair for each rate in afis_cotas,
        ' then one column per name in afis_incas.
        Dim myshet As String = "IdR;CUI;AMEF;Data;IdZ;NrB"
        For Each c In afis_cotas
            myshet &= ";TVA_" & c & ";Total_" & c
        Next

        For Each incn In afis_incas
            myshet &= ";" & incn
        Next
        myshet &= Environment.NewLine

        ' Selects the firm's receipts with nrB above myZzero and data from selLuna inclusive up to
        ' selendLuna exclusive. A receipt stamped exactly at the next month's UTC start therefore
        ' falls in the next month.
        Dim myrz As List(Of Receipt) = (Database.GetCollection(Of Receipt)("rz")).Find(Builders(Of Receipt).Filter.And(Builders(Of Receipt).Filter.Eq("cui", _currentFirm.Id),
                                                                                               Builders(Of Receipt).Filter.Gt("nrB", myZzero),
                                                                                               Builders(Of Receipt).Filter.Gte("data", selLuna),
                                                                                               Builders(Of Receipt).Filter.Lt("data", selendLuna))).ToList()

        For Each rz As Receipt In myrz
            ' One receipt from an unknown AMEF aborts the whole export. The file is written only
            ' after the loop, so nothing is written.
            If Not _currentFirm.amefs.ContainsKey(rz.Nui) Then
                e.Result = {"E", "AMEF " & rz.Nui & " nedefinit în BelriLix"}
                Exit Sub
            End If

            ' Receipts of deselected AMEFs are skipped and not counted in ct.
            If _currentFirm.amefs.Item(rz.Nui).IsSelected Then
                myshet &= rz.Id & ";" & rz.FirmId & ";" & rz.Nui & ";" & rz.data_RO.ToString("yyyy-MM-dd") & ";" & rz.ZNumber & ";" & rz.ReceiptCount

                For Each c In afis_cotas
                    myshet &= ";"
                    ' A rate is written only when its value, rounded to cents, exceeds myZzero.
                    ' Otherwise two empty fields keep the later columns aligned.
                    If rz.coteZ.ContainsKey(c.ToString) AndAlso Math.Round(rz.coteZ.Item(c.ToString).valOp, 2) > myZzero Then
                        ' _numberFormat gives "." decimals and no grouping, so 1234.5 becomes
                        ' "1234.50" and ";" stays the only delimiter.
                        myshet &= rz.coteZ.Item(c.ToString).Vat.ToString("F2", _numberFormat) & ";" & rz.coteZ.Item(c.ToString).valOp.ToString("F2", _numberFormat)
                    Else
                        myshet &= ";"
                    End If
                Next

                ' Payment types 1 to 9 each get a separator even when absent, so every row has the
                ' same number of fields.
                For ni As Integer = 1 To 9
                    myshet &= ";"
                    If rz.PaymentLines.ContainsKey(ni) Then
                        myshet &= rz.PaymentLines.Item(ni).ToString("F2", _numberFormat)
                    End If
                Next

                myshet &= Environment.NewLine
                ct += 1
            End If
        Next

        ' The whole text is built in memory and written in one step. An I/O failure returns "E"
        ' and leaves no partial report.
        Try
            Using fout As New StreamWriter(myloc & _currentFirm.Id & "_" & myLuna & ".csv")
                fout.Write(myshet)
            End Using
        Catch ex As Exception
            e.Result = {"E", ex.Message}
            Exit Sub
        End Try

        ' ct counts only the rows actually written.
        _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, ct & " Z-uri exportate"})

        Process.Start("explorer.exe", myloc)
    End Sub

    ''' <summary>
    ''' Does the same selection as the CSV export, but writes an EPPlus worksheet with a filtered
    ''' table and a totals row.
    ''' </summary>
    Private Sub export_excel_bw(sender As Object, e As DoWorkEventArgs)
        e.Result = {"", ""}

        Dim myloc As String = Desktop

        If _currentFirm.Location <> "" AndAlso Directory.Exists(_currentFirm.Location) Then
            myloc = _currentFirm.Location
        Else
            If Not Directory.Exists(myloc) Then Directory.CreateDirectory(myloc)
        End If

        Dim myfile As String = myloc & _currentFirm.Id & "_" & myLuna & ".xlsx"

        ' ct starts at 1 because row 1 holds the header. It ends as the last data row, so ct - 1
        ' is the number exported.
        Dim ct As Integer = 1

        If e.Argument = "DEL" Then
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Ștergere"})

            If File.Exists(myfile) Then
                Try
                    File.Delete(myfile)
                Catch ex As Exception
                    e.Result = {"E", ex.Message}
                    Exit Sub

                End Try
            End If

            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, "Gata"})

            Exit Sub
        End If

        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Export..."})

        Dim exfile As New System.IO.FileInfo(myfile)

        Using exobj As New ExcelPackage()
            Dim mSty As ExcelWorksheet

            mSty = exobj.Workbook.Worksheets.Add("Sheet1")

            Dim myshet As New List(Of String)
            Dim mylin As New List(Of Object)

            myshet.AddRange({"IdR", "CUI", "AMEF", "Data", "IdZ", "NrB"})
            mSty.Row(1).Height = 30

            For Each c In afis_cotas
                myshet.Add("TVA_" & c)
                myshet.Add("Total_" & c)
            Next

            For Each incn In afis_incas
                myshet.Add(incn)
            Next

            Dim iCol As Integer = 1

            For Each ish In myshet
                mSty.Cells(1, iCol).Value = ish
                ' Every column whose header contains "Data" takes the current culture's short date
                ' pattern, so data_RO shows as a date.
                If ish.Contains("Data") Then mSty.Column(iCol).Style.Numberformat.Format = DateTimeFormatInfo.CurrentInfo.ShortDatePattern

                iCol += 1
            Next

            Dim myrz As List(Of Receipt) = (Database.GetCollection(Of Receipt)("rz")).Find(Builders(Of Receipt).Filter.And(Builders(Of Receipt).Filter.Eq("cui", _currentFirm.Id),
                                                                                               Builders(Of Receipt).Filter.Gt("nrB", myZzero),
                                                                                               Builders(Of Receipt).Filter.Gte("data", selLuna),
                                                                                               Builders(Of Receipt).Filter.Lt("data", selendLuna))).ToList()

            For Each rz As Receipt In myrz
                If Not _currentFirm.amefs.ContainsKey(rz.Nui) Then
                    e.Result = {"E", "AMEF " & rz.Nui & " nedefinit în BelriLix"}
                    Exit Sub
                End If

                ' ct advances only for selected AMEFs, so each exported receipt gets the next
                ' worksheet row.
                If _currentFirm.amefs.Item(rz.Nui).IsSelected Then
                    ct += 1
                    mylin.Clear()
                    mylin.AddRange({rz.Id, rz.FirmId, rz.Nui, rz.data_RO, rz.ZNumber, rz.ReceiptCount})

                    For Each c In afis_cotas
                        If rz.coteZ.ContainsKey(c.ToString) AndAlso Math.Round(rz.coteZ.Item(c.ToString).valOp, 2) > myZzero Then
                            mylin.AddRange({rz.coteZ.Item(c.ToString).Vat, rz.coteZ.Item(c.ToString).valOp})
                        Else
                            ' Empty strings stand in for missing rates, so the later cells stay
                            ' under their headers.
                            mylin.AddRange({"", ""})
                        End If
                    Next

                    For ni As Integer = 1 To 9
                        If rz.PaymentLines.ContainsKey(ni) Then
                            mylin.Add(rz.PaymentLines.Item(ni))
                        Else
                            mylin.Add("")
                        End If
                    Next
                End If

                iCol = 1

                ' Cells are filled left to right in the order of mylin, starting at column 1 of
                ' row ct.
                For Each colable In mylin
                    mSty.Cells(ct, iCol).Value = colable
                    iCol += 1
                Next
            Next

            ' Math.Max(2, ...) makes the table span at least one row below the header even when no
            ' receipt was exported.
            Using exrng As ExcelRange = mSty.Cells(mSty.Dimension.Start.Row, mSty.Dimension.Start.Column, Math.Max(2, mSty.Dimension.End.Row), mSty.Dimension.End.Column)
                exrng.Style.VerticalAlignment = ExcelVerticalAlignment.Center

                Dim extbl As ExcelTable = mSty.Tables.Add(exrng, "tbla")
                extbl.TableStyle = TableStyles.Light14
                extbl.ShowFilter = True
                extbl.ShowTotal = True
                ' Table columns are zero-based and sheet columns one-based, hence ni + 1. Column 5
                ' (NrB) and every column from index 6 get a sum. With four rates that is 6 + 8 + 9
                ' = 23 columns, summed at indices 5 to 22.
                extbl.Columns(0).TotalsRowLabel = "Total"
                extbl.Columns(5).TotalsRowFunction = RowFunctions.Sum

                For ni As Integer = 6 To mSty.Dimension.End.Column - 1
                    mSty.Column(ni + 1).Style.Numberformat.Format = "#,##0.00"
                    extbl.Columns(ni).TotalsRowFunction = RowFunctions.Sum
                Next
            End Using

            ' Autofit runs after the number formats are set, so the widths fit the formatted text.
            mSty.Cells.AutoFitColumns()

            exobj.Workbook.Properties.Title = "Conturi"
            exobj.Workbook.Properties.Author = "IxveBex"

            ' A failure to save or to open the workbook with its associated program returns "E".
            Try
                exobj.SaveAs(exfile)
                Process.Start(exfile.FullName)
            Catch ex As Exception
                e.Result = {"E", ex.Message}
                Exit Sub
            End Try
        End Using

        _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, ct - 1 & " Z-uri exportate"})
    End Sub

    ''' <summary>
    ''' Runs on the UI thread when an export or delete finishes. An exception or a missing Result is
    ''' reported before the common reset.
    ''' </summary>
    Private Sub export_ready(sender As Object, e As RunWorkerCompletedEventArgs)

        If Not IsNothing(e.Error) OrElse IsNothing(e.Result) Then
            If IsNothing(e.Error) Then
                MessageBox.Show("Eroare necunoscută", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                probleme("Eroare: " & e.Error.Message)
            End If

            GoTo irSet
        End If

        Dim myres As String() = CType(e.Result, String())

        Select Case myres(0)
            Case "E"
                ' When the error names the missing VFPOLEDB provider, the setup package is
                ' downloaded into AppData's temp folder and run through msiexec in passive mode.
                ' The UI waits until msiexec exits.
                If myres(1).Contains("'VFPOLEDB.1' provider is not registered") Then
                    MessageBox.Show("Instalează componenta lipsă VFPOLEDB, apoi reluați procedura.", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                    Dim myhss = New Net.WebClient
                    myhss.DownloadFile("https://github.com/VFPX/VFP9SP2Hotfix3/raw/master/VFPOLEDBSetup.msi", AppData & "temp\Setup.msi")

                    Dim myinstall As New ProcessStartInfo("msiexec.exe")
                    myinstall.Arguments = "/i " & Chr(34) & AppData & "temp\Setup.msi" & Chr(34) & " /passive /norestart"

                    Dim procin As Process = Process.Start(myinstall)
                    procin.WaitForExit()
                Else
                    probleme(myres(1))
                End If

                StatusLabel2.Text = "Eșuat"
            Case "I"
                MessageBox.Show(myres(1), "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Select

' Every path ends here. Reloading _currentFirm from fm replaces the in-memory copy with the stored
' one, and the result is Nothing if the firm is gone.
irSet:
        ProgressIndicator.Style = ProgressBarStyle.Blocks

        Dim cfm As IMongoCollection(Of CompanyProfile) = Database.GetCollection(Of CompanyProfile)("fm")

        _currentFirm = cfm.Find(Builders(Of CompanyProfile).Filter.Eq("_id", _currentFirm.Id)).FirstOrDefault
    End Sub

    ''' <summary>
    ''' Document of the fm collection, with Id as _id, the firm's cui from the receipts. Properties
    ''' without BsonElement are stored under their own names, so renaming them changes the stored
    ''' field names.
    ''' </summary>
    Public Class CompanyProfile
        <BsonId>
        Public Property Id As Long = 0
        Public Property firma As String = ""
        <BsonElement("soft")>
        Public Property SoftwareName As String = ""
        <BsonElement("loc")>
        Public Property Location As String = ""
        <BsonElement("iesi")>
        Public Property IncludeOutgoing As Boolean = True
        <BsonElement("znui")>
        Public Property ZWithNui As Boolean = True
        ''' <summary>
        ''' amefs is keyed by AMEF number (Nui), and its sort order sets the grid's row order. lunas
        ''' is keyed by month in "yyyy-MM" form, as in myLuna.
        ''' </summary>
        Public Property amefs As New SortedDictionary(Of String, oAmef)
        Public Property lunas As New SortedDictionary(Of String, oLuna)
    End Class

    ''' <summary>
    ''' Settings for one cash register. IsUsed is recomputed on every load from the receipts, and
    ''' IsSelected defaults to True, so new registers are exported.
    ''' </summary>
    Public Class oAmef
        <BsonElement("util")>
        Public Property IsUsed As Boolean = False
        <BsonElement("sel")>
        Public Property IsSelected As Boolean = True
        Public Property client As String = ""
        <BsonElement("gest")>
        Public Property WarehouseCode As String = ""
        Public Property casalei As String = ""
        <BsonElement("acti")>
        Public Property Activity As String = ""
        ''' <summary>
        ''' Quotas is keyed by VAT rate and PaymentAccounts and CashLines by payment type, all
        ''' stored as strings. The integer indexes in the grid code are turned into keys such as
        ''' "19" or "3".
        ''' </summary>
        <BsonElement("cots")>
        Public Property Quotas As New SortedDictionary(Of String, String)
        <BsonElement("ctpl")>
        Public Property PaymentAccounts As New SortedDictionary(Of String, String)
        <BsonElement("casl")>
        Public Property CashLines As New SortedDictionary(Of String, String)
    End Class

    Public Class oLuna
        ''' <summary>
        ''' Warehouse keys store "·" in place of ".", the same replacement DataGridView2_CellEndEdit
        ''' applies before each lookup.
        ''' </summary>
        Public Property gests As New SortedDictionary(Of String, oGest)
    End Class

    Public Class oGest
        ''' <summary>
        ''' Maps an account to its balance. Zero balances are removed rather than stored, and
        ''' load_bw drops a month once no warehouse holds an account.
        ''' </summary>
        Public Property conts As New Dictionary(Of String, Decimal)
    End Class

    ''' <summary>
    ''' Groups one AMEF's Saga warehouse, client and activity codes with its Z reports, keyed by
    ''' string in zets.
    ''' </summary>
    Public Class oAmef_saga
        Public gest_cod As String = ""
        Public gest_denumire As String = ""
        Public client_cod As String = ""
        Public client_analitic As String = ""
        Public client_denumire As String = ""
        Public acti As String = ""
        Public zets As New SortedDictionary(Of String, oZet_saga)
    End Class

    ''' <summary>
    ''' One Z report, with totals plus outgoing lines and payments, each keyed by string.
    ''' </summary>
    Public Class oZet_saga
        Public data As String = ""
        Public ReceiptCount As Integer = 0
        Public total As Decimal = 0
        Public Vat As Decimal = 0
        Public iesiri As New SortedDictionary(Of String, oIes_saga)
        Public incasari As New SortedDictionary(Of String, oInc_saga)
    End Class

    Public Class oIes_saga
        Public cont As String = ""
        Public total As Decimal = 0
        Public Vat As Decimal = 0
    End Class

    Public Class oInc_saga
        Public cont As String = ""
        Public total As Decimal = 0
    End Class

    Public Class oAmef_wm
        Public gest As String = ""
        Public casl As New SortedDictionary(Of String, String)
        Public zets As New SortedDictionary(Of String, WmDailyReport)
    End Class

    ''' <summary>
    ''' One Z report for the Winmentor layout, with payment amounts in incas and a line per VAT rate
    ''' in cots.
    ''' </summary>
    Public Class WmDailyReport
        Public data As String = ""
        Public ReceiptCount As Integer = 0
        Public incas As New SortedDictionary(Of String, Decimal)
        Public cots As New SortedDictionary(Of String, WmQuotaLine)
    End Class

    Public Class WmQuotaLine
        Public item As String = ""
        Public err As String = ""
        Public Markup As Decimal = 0
        Public val As Decimal = 0
        Public Purchases As Decimal = 0
    End Class

    Public Class WmWeight
        Public Number As Integer = 0
        Public zile As Integer = 0
        Public Label As String = ""
    End Class

    ''' <summary>
    ''' Reuses oZet_saga for its Z reports and adds only a warehouse and a client code.
    ''' </summary>
    Public Class oAmef_ciel
        Public gest As String = ""
        Public client As String = ""
        Public zets As New SortedDictionary(Of String, oZet_saga)
    End Class

End Class
