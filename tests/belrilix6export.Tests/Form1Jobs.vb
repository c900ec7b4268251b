Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson.Serialization.Conventions
Imports MongoDB.Bson.Serialization.Options
Imports MongoDB.Bson.Serialization.Serializers
Imports MongoDB.Driver
Imports OfficeOpenXml
Imports Xunit
Imports belrilix6export
Imports belrilix6export.Form1

''' <summary>
''' Form1's jobs run through its own methods on a month of Z reports. Needs an X display (xvfb-run),
''' MONO_IOMAP=all and a MongoDB server at mongodb://localhost:27017 (or BELRILIX_TEST_MONGO); each
''' test uses a database of its own.
''' </summary>
Public Class Form1Jobs
    Implements IDisposable

    ''' <summary>
    ''' Id of the test firm: it keys the CompanyProfile, goes into each Receipt's Id and FirmId, and
    ''' starts every export file name checked below, e.g. "12345678_2026-10.csv".
    ''' </summary>
    Private Const Cui As Long = 12345678

    ''' <summary>
    ''' A Shared constructor runs once, before the first instance, so these registrations and
    ''' environment variables are in place before any Form1 is made or reads MongoDB.
    ''' </summary>
    Shared Sub New()
        ' What Form1_Load registers for the process before reading the database.
        ConventionRegistry.Register("IgnoreExtraElements", New ConventionPack From {New IgnoreExtraElementsConvention(True)}, Function(t) True)
        ' Decimals are stored as BSON doubles; RepresentationConverter(True, True) allows overflow
        ' and truncation, so a value such as 1000.5 converts instead of throwing.
        BsonSerializer.RegisterSerializer(GetType(Decimal), New DecimalSerializer(BsonType.Double, New RepresentationConverter(True, True)))
        ' Explorer stand-in on PATH; "GTB Standard Time" found as Europe/Bucharest (see ../../run).
        Dim linux As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "002_belrilix6export", "linux"))
        ' Prepending puts the linux folder ahead of every other PATH entry, so a program started
        ' by name is looked up there first.
        Environment.SetEnvironmentVariable("PATH", linux & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        ' A TZDIR already set is left as it is; only when it is unset is a private zone folder
        ' used.
        If Environment.GetEnvironmentVariable("TZDIR") Is Nothing Then
            Dim tz As String = Path.Combine(Path.GetTempPath(), "belrilix6export-tz")
            ' The zone file is copied only when it is not already there, so later runs reuse the
            ' temp folder; it is stored under the Windows zone id so that name resolves to the
            ' Bucharest rules.
            If Not File.Exists(Path.Combine(tz, "GTB Standard Time")) Then
                Directory.CreateDirectory(tz)
                File.Copy("/usr/share/zoneinfo/Europe/Bucharest", Path.Combine(tz, "GTB Standard Time"), True)
            End If
            Environment.SetEnvironmentVariable("TZDIR", tz)
        End If
    End Sub

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so each test gets its own folder; the "N"
    ''' format gives 32 hex digits without dashes.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "b6x_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The database name is "b6x_" plus the first 12 hex digits of another Guid, appended to the
    ''' server URL, so tests running at once never share data.
    ''' </summary>
    Private ReadOnly url As String = If(Environment.GetEnvironmentVariable("BELRILIX_TEST_MONGO"), "mongodb://localhost:27017") & "/b6x_" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Private ReadOnly f As Form1

    Public Sub New()
        ' The folder exists before XDG_CONFIG_HOME points at it and before Form1 is made, so the
        ' form's settings path is valid from the start.
        Directory.CreateDirectory(dir)
        ' Form1 takes %AppData% (here XDG_CONFIG_HOME) when it is made.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        ' myMongo is set before mongo_connect so the form connects to this test's database.
        f = New Form1 With {.myMongo = url}
        ' An empty string from mongo_connect means it connected; any other text fails the test at
        ' once and shows that text.
        Assert.Equal("", f.mongo_connect())
    End Sub

    ''' <summary>
    ''' The database is dropped while url still names it, then the form is disposed and the folder
    ''' deleted recursively, with every file the jobs wrote.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim u As New MongoUrl(url)
        Call New MongoClient(u).DropDatabase(u.DatabaseName)
        f.Dispose()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' October 2026 for firm Cui: AMEF 1111 has Z 1 (19%: 119 with VAT 19, 9%: 109 with VAT 9; card
    ''' 100, cash 128) and Z 2 (19%: 238 with VAT 38; cash 238). Left out: a Z of November, and one
    ''' of AMEF 2222, which the firm does not select.
    ''' </summary>
    Private Sub AddReceipts()
        ' Four Z reports go in, one for each case the summary names; only the first two should
        ' reach the October exports.
        f.Database.GetCollection(Of Receipt)("rz").InsertMany({
            Z(1111, 1, New Date(2026, 10, 5, 10, 0, 0, DateTimeKind.Utc), 10, {"19", 119D, 19D, "9", 109D, 9D}, {"1", 100D, "3", 128D}),
            Z(1111, 2, New Date(2026, 10, 6, 10, 0, 0, DateTimeKind.Utc), 5, {"19", 238D, 38D}, {"3", 238D}),
            Z(1111, 3, New Date(2026, 11, 2, 10, 0, 0, DateTimeKind.Utc), 7, {"19", 500D, 80D}, {"3", 500D}),
            Z(2222, 1, New Date(2026, 10, 7, 10, 0, 0, DateTimeKind.Utc), 4, {"19", 50D, 8D}, {"3", 50D})})
    End Sub

    ''' <summary>
    ''' cote is read in triples (rate key, value, VAT) and pl in pairs (payment key, amount);
    ''' {"19",119D,19D,"9",109D,9D} gives two coteZ entries. A length that is not a multiple of 3
    ''' (or 2) ends in an index error.
    ''' </summary>
    Private Function Z(nui As Long, zet As Integer, data As Date, nrB As Integer, cote As Object(), pl As Object()) As Receipt
        ' Id joins Cui, nui and zet with underscores, e.g. "12345678_1111_1", so it is unique per
        ' AMEF and Z number.
        Dim r As New Receipt With {.Id = Cui & "_" & nui & "_" & zet, .FirmId = Cui, .Nui = nui, .ZNumber = zet, .[Date] = data, .ReceiptCount = nrB}
        For i = 0 To cote.Length - 1 Step 3
            r.coteZ.Add(cote(i), New ReceiptLine With {.valOp = cote(i + 1), .Vat = cote(i + 2)})
        Next
        For i = 0 To pl.Length - 1 Step 2
            r.PaymentLines.Add(pl(i), pl(i + 1))
        Next
        Return r
    End Function

    Private Function Firm(soft As String) As CompanyProfile
        ' Location is the test folder with a trailing slash; every file the tests read is taken
        ' from that folder.
        Dim c As New CompanyProfile With {.Id = Cui, .firma = "Test SRL", .SoftwareName = soft, .Location = dir & "/"}
        c.amefs.Add("1111", New oAmef With {.WarehouseCode = "G.1", .casalei = "5311"})
        c.amefs("1111").Quotas.Add("19", "ART19")
        c.amefs("1111").Quotas.Add("9", "ART9")
        ' AMEF 2222 is not selected, so the exports are expected to skip its Z report.
        c.amefs.Add("2222", New oAmef With {.IsSelected = False})
        Return c
    End Function

    Private Function Member(name As String) As Object
        ' A property is tried first, then a field, public or not; if neither exists GetField
        ' returns Nothing and GetValue throws a NullReferenceException.
        Dim p = GetType(Form1).GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        If p IsNot Nothing Then Return p.GetValue(f)
        Return GetType(Form1).GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(f)
    End Function

    Private Sub Invoke(name As String, ParamArray args As Object())
        ' Only non-public instance methods are found; an exception raised inside the method comes
        ' back wrapped in a TargetInvocationException.
        GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, args)
    End Sub

    ''' <summary>The user picks the month; the working month is the one before it.</summary>
    Private Sub PickMonth(text As String)
        Dim fl As ComboBox = Member("fluna")
        ' Items are appended, so after repeated calls the latest pick is the one selected; setting
        ' SelectedIndex raises SelectedIndexChanged as a user's pick does.
        fl.Items.Add(text)
        fl.SelectedIndex = fl.Items.Count - 1
    End Sub

    ''' <summary>Runs an export job as the export button's worker would, and gives its Result.</summary>
    Private Function RunJob(name As String, Optional argument As String = "") As String()
        ' A fresh worker with progress enabled replaces the form's, so ReportProgress inside the
        ' job does not throw; the job itself runs synchronously on the test thread.
        GetType(Form1).GetField("_backgroundWorker", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, New BackgroundWorker With {.WorkerReportsProgress = True})
        ' argument becomes e.Argument: empty for an export, "DEL" for a delete.
        Dim e As New DoWorkEventArgs(argument)
        Invoke(name, Nothing, e)
        ' e.Result is converted to String() by late binding; the tests compare it with {"", ""}.
        Return e.Result
    End Function

    Private Shared Function Dec(s As Object) As Decimal
        ' A blank or missing cell counts as zero; other values parse with the invariant culture,
        ' so "357.00" reads as 357 on any machine.
        If s Is Nothing OrElse s.ToString() = "" Then Return 0D
        Return Decimal.Parse(s.ToString(), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Sums a column of Sheet1 over the data rows (the table's totals row is skipped).</summary>
    Private Shared Function SheetSum(file As String, column As String) As Decimal
        Using p As New ExcelPackage(New FileInfo(file))
            Dim ws = p.Workbook.Worksheets("Sheet1")
            ' The column is found by its header text in row 1; First throws when no header
            ' matches, failing the test.
            Dim c = Enumerable.Range(1, ws.Dimension.End.Column).First(Function(i) CStr(ws.Cells(1, i).Value) = column)
            Dim sum As Decimal = 0
            For r = 2 To ws.Dimension.End.Row
                ' Rows run from 2 to the last used row; a row whose first cell reads "Total" is
                ' skipped so totals are not counted twice.
                If CStr(ws.Cells(r, 1).Value) <> "Total" Then sum += Dec(ws.Cells(r, c).Value)
            Next
            Return sum
        End Using
    End Function

    <Fact>
    Public Sub Altele_writes_the_month_to_csv()
        f._currentFirm = Firm("Altele")
        AddReceipts()
        ' Picking "2026.11" makes October the working month: the file is _2026-10, and November's
        ' Z 3 is left out.
        PickMonth("2026.11")

        ' Both result strings empty is what each job returns on success here.
        Assert.Equal({"", ""}, RunJob("export_altele_bw"))

        Dim lines = File.ReadAllLines(Path.Combine(dir, Cui & "_2026-10.csv"))
        Dim hdr = lines(0).Split(";"c)
        Dim rows = lines.Skip(1).Select(Function(l) l.Split(";"c)).ToList()
        Dim total = Function(col As String) rows.Sum(Function(x) Dec(x(Array.IndexOf(hdr, col))))
        ' One row for each October Z of AMEF 1111. Sums: 119+238=357, VAT 19+38=57, cash
        ' 128+238=366, receipts 10+5=15.
        Assert.Equal(2, rows.Count)
        Assert.Equal(357D, total("Total_19"))
        Assert.Equal(57D, total("TVA_19"))
        Assert.Equal(109D, total("Total_9"))
        Assert.Equal(100D, total("Card"))
        Assert.Equal(366D, total("Numerar"))
        Assert.Equal(15D, total("NrB"))
    End Sub

    <Fact>
    Public Sub Excel_writes_the_month_to_xlsx()
        f._currentFirm = Firm("Excel")
        AddReceipts()
        PickMonth("2026.11")

        ' The job then opens the workbook; where no program opens it (Mono here) that is its
        ' result, the workbook being saved before.
        RunJob("export_excel_bw")

        Dim xlsx = Path.Combine(dir, Cui & "_2026-10.xlsx")
        ' The workbook must hold the same sums as the CSV: 357, 57, 109 and 366.
        Assert.Equal(357D, SheetSum(xlsx, "Total_19"))
        Assert.Equal(57D, SheetSum(xlsx, "TVA_19"))
        Assert.Equal(109D, SheetSum(xlsx, "Total_9"))
        Assert.Equal(366D, SheetSum(xlsx, "Numerar"))
    End Sub

    <Fact>
    Public Sub Winmentor_writes_a_txt_per_amef_and_the_xlsx()
        Dim c = Firm("Winmentor")
        ' Balances of October for warehouse G.1 at 19%: markup 250 / 1000 = 25%.
        c.lunas.Add("2026-10", New oLuna)
        ' The balances sit under "G·1", with a middle dot, while the AMEF's warehouse is "G.1";
        ' the purchase values asserted below come out only if the job finds these balances for
        ' G.1.
        c.lunas("2026-10").gests.Add("G·1", New oGest)
        c.lunas("2026-10").gests("G·1").conts.Add("371_19", 1000D)
        c.lunas("2026-10").gests("G·1").conts.Add("378_19", 250D)
        f._currentFirm = c
        AddReceipts()
        PickMonth("2026.11")

        Assert.Equal({"", ""}, RunJob("export_winmentor_bw"))

        ' One txt is written for each selected AMEF, named with its number.
        Dim txt = File.ReadAllText(Path.Combine(dir, Cui & "_2026-10_1111.txt"))
        Assert.Contains("AnLucru=2026" & vbCrLf & "LunaLucru=10" & vbCrLf & "TipDocument=MONETAR" & vbCrLf & "TotalMonetare=2", txt)
        ' Z 1: 19% sold 119, bought (119 - 19) * 0.75 = 75; 9% has no balances, so no purchase.
        Assert.Contains("NrDoc=1" & vbCrLf & "SimbolCarnet=1111", txt)
        Assert.Contains("CARD=100.00", txt)
        Assert.Contains("Item_1=ART19;BUC;1;119.00;G.1;119.00;75.00" & vbCrLf & "Item_2=ART9;BUC;1;109.00;G.1;0.00;0.00", txt)
        ' Z 2: (238 - 38) * 0.75 = 150.
        Assert.Contains("Item_1=ART19;BUC;1;238.00;G.1;238.00;150.00", txt)
        Assert.False(File.Exists(Path.Combine(dir, Cui & "_2026-10_2222.txt")))

        Dim xlsx = Path.Combine(dir, Cui & "_2026-10.xlsx")
        ' Sales with VAT 119+109+238=466; purchases without VAT 75+0+150=225.
        Assert.Equal(466D, SheetSum(xlsx, "Vanzare_cu_TVA"))
        Assert.Equal(225D, SheetSum(xlsx, "Achizitie_fara_TVA"))
    End Sub

    <Fact>
    Public Sub Wme_takes_a_numerar_account_as_cash()
        Dim c = Firm("WME")
        ' Payment key "3" is mapped to NUMERAR, and cash lines give 5125 for key 1 and 5311 for
        ' key 3.
        c.amefs("1111").PaymentAccounts.Add("3", "NUMERAR")
        c.amefs("1111").CashLines.Add("1", "5125")
        c.amefs("1111").CashLines.Add("3", "5311")
        f._currentFirm = c
        AddReceipts()
        PickMonth("2026.11")

        Assert.Equal({"", ""}, RunJob("export_winmentor_bw"))

        Dim txt = File.ReadAllText(Path.Combine(dir, Cui & "_2026-10_1111.txt"))
        ' The assertion also fixes the order: CARD, then CasaCARD, then CasaCash.
        Assert.Contains("CARD=100.00" & vbCrLf & "CasaCARD=5125" & vbCrLf & "CasaCash=5311" & vbCrLf, txt)
    End Sub

    <Fact>
    Public Sub Winmentor_delete_removes_the_month_s_files()
        f._currentFirm = Firm("Winmentor")
        AddReceipts()
        PickMonth("2026.11")
        Assert.Equal({"", ""}, RunJob("export_winmentor_bw"))
        Dim xlsx = Path.Combine(dir, Cui & "_2026-10.xlsx")
        Assert.True(File.Exists(xlsx))

        ' The same job with "DEL" removes the month's xlsx and the AMEF's txt instead of writing
        ' them.
        Assert.Equal({"", ""}, RunJob("export_winmentor_bw", "DEL"))

        Assert.False(File.Exists(xlsx))
        Assert.False(File.Exists(Path.Combine(dir, Cui & "_2026-10_1111.txt")))
    End Sub

    <Fact>
    Public Sub Conturi_xlsx_round_trips_through_the_database()
        ' Two firms as Form1's load keeps them: named in cf, with Z reports in rz for each AMEF.
        Dim a = Firm("Winmentor")
        a.amefs("1111").IsUsed = True
        a.amefs("1111").PaymentAccounts.Add("1", "CARD")
        a.amefs("1111").CashLines.Add("3", "5311.1")
        a.amefs("2222").IsUsed = True
        a.lunas.Add("2026-10", New oLuna)
        a.lunas("2026-10").gests.Add("G·1", New oGest)
        ' A balance with a fraction checks that decimals survive the trip through the workbook.
        a.lunas("2026-10").gests("G·1").conts.Add("371_19", 1000.5D)
        Dim b As New CompanyProfile With {.Id = 87654321, .firma = "Beta SA", .SoftwareName = "Saga", .IncludeOutgoing = False, .ZWithNui = False}
        b.amefs.Add("3333", New oAmef With {.IsUsed = True, .client = "4111.1", .Activity = "A1"})
        b.amefs("3333").Quotas.Add("0", "707")
        b.amefs("3333").PaymentAccounts.Add("3", "5311")
        Dim fm = f.Database.GetCollection(Of CompanyProfile)("fm")
        fm.InsertMany({a, b})
        ' cf gets only _id and firma for each firm, the two fields the load needs to list them.
        f.Database.GetCollection(Of BsonDocument)("cf").InsertMany({New BsonDocument From {{"_id", a.Id}, {"firma", a.firma}}, New BsonDocument From {{"_id", b.Id}, {"firma", b.firma}}})
        AddReceipts()
        Dim z3 = Z(3333, 1, New Date(2026, 10, 5, 10, 0, 0, DateTimeKind.Utc), 1, {"0", 10D, 0D}, {"3", 10D})
        z3.FirmId = b.Id
        f.Database.GetCollection(Of Receipt)("rz").InsertOne(z3)
        ' The snapshot is sorted by Id and turned into JSON, so the comparison ignores insertion
        ' order but sees every stored field.
        Dim before = fm.Find(FilterDefinition(Of CompanyProfile).Empty).SortBy(Function(x) x.Id).ToList().Select(Function(x) x.ToJson()).ToList()
        ' The settings file part 001 writes, read by the load that follows the import.
        Directory.CreateDirectory(Path.Combine(dir, "IxveBex"))
        ' The settings file points at this test's database, so the load after the import reads the
        ' same data.
        File.WriteAllText(Path.Combine(dir, "IxveBex", "myset.xml"), "<belrilix><mongo>" & url & "</mongo></belrilix>")
        Dim xlsx = Path.Combine(dir, "conturi.xlsx")

        ' The driver types the xlsx path into the save dialog the export opens and dismisses any
        ' message box.
        Using New DialogDriver(xlsx, f)
            Invoke("bsalvare_Click", Nothing, EventArgs.Empty)
        End Using
        ' fm is emptied so whatever is there afterwards can only come from the import.
        fm.DeleteMany(FilterDefinition(Of CompanyProfile).Empty)
        Using New DialogDriver(xlsx, f)
            Invoke("bpreluare_Click", Nothing, EventArgs.Empty)
            ' The import ends by loading again (load_start); wait until the firm list is filled.
            Dim ffirma As ComboBox = Member("ffirma")
            ' The loop waits at most 30 seconds; DoEvents lets the form's queued work and the
            ' driver's timer run while waiting.
            Dim until = Date.Now.AddSeconds(30)
            While ffirma.Items.Count = 0 AndAlso Date.Now < until
                Application.DoEvents()
                Thread.Sleep(20)
            End While
        End Using

        Dim after = fm.Find(FilterDefinition(Of CompanyProfile).Empty).SortBy(Function(x) x.Id).ToList().Select(Function(x) x.ToJson()).ToList()
        ' Each firm's JSON after the import must equal the one before, item by item.
        Assert.Equal(before, after)
    End Sub

End Class

''' <summary>
''' Answers the program's modal dialogs while it waits on them: a file dialog gets the file name
''' and its Save/Open button; any other window (a message box) is closed.
''' </summary>
Friend Class DialogDriver
    Implements IDisposable

    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, so it fires only while a modal dialog or DoEvents
    ''' is pumping messages; 300 ms between ticks.
    ''' </summary>
    Private ReadOnly t As New System.Windows.Forms.Timer With {.Interval = 300}
    Private ReadOnly file As String
    Private ReadOnly main As Form

    Public Sub New(file As String, main As Form)
        Me.file = file
        Me.main = main
        AddHandler t.Tick, AddressOf Tick
        t.Start()
    End Sub

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        ' Walks every nested control depth first, so controls inside panels are found too.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    Private Sub Tick(sender As Object, e As EventArgs)
        ' ToList copies OpenForms first, because closing a form changes the collection while it is
        ' being walked.
        For Each frm In Application.OpenForms.Cast(Of Form)().ToList()
            If frm Is main OrElse Not frm.Visible Then Continue For
            ' A file dialog is recognized by an editable combo (the file name) together with a
            ' Save or Open button; "&" is removed so mnemonic text still matches.
            Dim name = All(frm).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
            Dim go = All(frm).OfType(Of Button)().FirstOrDefault(Function(b) {"Save", "Open"}.Contains(b.Text.Replace("&", "")))
            If name IsNot Nothing AndAlso go IsNot Nothing Then
                name.Text = file
                go.PerformClick()
            Else
                frm.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops the ticks; dialogs opened after the Using block are no longer
        ' answered.
        t.Dispose()
    End Sub

End Class
