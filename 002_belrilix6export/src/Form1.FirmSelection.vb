' Loads firm data from MongoDB on a background thread and fills the firm-selection part of the
' form. The load path reads the connection string from myset.xml, connects through mongo_connect,
' and rebuilds the "fm" firm profiles from the "rz" receipts and the "cf" names before load_ready
' fills the firm and month lists. Picking a firm loads its profile into the grid and option
' controls. The option handlers write the whole profile back through updatemyFm. Most handlers
' finish with gest_change, which reads the shared _currentFirm and month fields set here.
Imports System.Globalization
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.VisualBasic.FileIO
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.Core.Bindings
Imports System.Web

Imports System.Security.Cryptography
Imports System.Text
Imports WK.Libraries.BetterFolderBrowserNS
Imports OfficeOpenXml
Imports System.IO
Imports System.Math
Imports System.Globalization.DateTimeFormatInfo
Imports System.Web.HttpServerUtility

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Mongo"

    ''' <summary>
    ''' Tries each candidate credential pair in order until one connects. It returns "" and sets
    ''' Database on success, or returns the last error message.
    ''' </summary>
    Public Function mongo_connect() As String
        Dim myRet As String = ""
        Dim myUri As String = ""
        Dim myu As New List(Of String())

        Dim murl As String = myMongo
        Dim myConnectionString As New MongoUrl(murl)
        Dim newurl As String = murl & If(murl.IndexOf("?") > 0, "&", "?") &
            "ServerSelectionTimeout=5s&MaxConnectionIdleTime=60s&SocketTimeout=60s&ConnectTimeout=60s"
        ' Extra credential pairs are tried only when the URL carries no user name. The first pair
        ' uses the user name with an uppercase hex SHA-256 of "t" plus that name, with its dashes
        ' removed.
        If IsNothing(myConnectionString.Username) Then
            Dim hasu As String = BitConverter.ToString(HashAlgorithm.Create("SHA256").ComputeHash(Encoding.UTF8.GetBytes("t" & myUsername))).Replace("-", "")
            myu.Add({myUsername, hasu})
            myu.Add({"<db-user>", "<db-password>"})
        End If

        ' The empty pair is always tried last and uses the URL without inserted credentials.
        myu.Add({"", ""})

        Dim mydb As IMongoDatabase
        Dim myc As Integer = 0
        myRet = "NoConn"
        While myc < myu.Count And myRet <> ""
            Try
                myUri = newurl
                ' Injects "user:password@" after the scheme. Only the user part is URL-encoded.
                If myu(myc)(0) <> "" Then myUri = myUri.Replace("://", "://" & HttpUtility.UrlEncode(myu(myc)(0)) & ":" & myu(myc)(1) & "@")

                Dim myClient As New MongoClient(myUri)
                mydb = myClient.GetDatabase(myConnectionString.DatabaseName)
                ' The client connects lazily, so a real read on "cf" forces the connection and
                ' authentication to happen inside this Try.
                Dim mycx As IMongoCollection(Of BsonDocument) = mydb.GetCollection(Of BsonDocument)("cf")
                Dim filter = Builders(Of BsonDocument).Filter.Empty
                Dim result = mycx.Find(filter).FirstOrDefault()
                myRet = ""
            Catch ex As Exception
                myRet = ex.Message
                ' An authentication or authorization error moves on to the next pair. Any other
                ' error sets the index past the list, so the loop ends with that message.
                If myRet.Contains("authenticat") Or myRet.Contains("authorized") Then
                    myc += 1
                Else
                    myc = 10
                End If
            End Try
        End While
        If myRet = "" Then Database = mydb
        Return myRet
    End Function

#End Region

#Region "Load"

    ''' <summary>
    ''' Number format is invariant-style with "." decimals and no grouping. The marquee bar runs
    ''' until load_ready switches it back to blocks.
    ''' </summary>
    Private Sub load_start()
        _numberFormat.NumberDecimalSeparator = "."
        _numberFormat.NumberGroupSeparator = ""

        ProgressIndicator.Value = 0
        ProgressIndicator.Style = ProgressBarStyle.Marquee
        StatusLabel2.Text = "Centralizare date"
        _backgroundWorker = New BackgroundWorker
        AddHandler _backgroundWorker.DoWork, AddressOf load_bw
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf load_ready
        _backgroundWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Any failure is returned as a message in e.Result instead of being
    ''' thrown, and an unset result means success.
    ''' </summary>
    Private Sub load_bw(sender As Object, e As DoWorkEventArgs)
        Dim myErr As String = ""
        Dim myXs As String = AppData & "myset.xml"
        If System.IO.File.Exists(myXs) Then
            Dim myXdoc As New XmlDocument
            ' External entity and DTD resolution is turned off while the settings file loads.
            myXdoc.XmlResolver = Nothing
            Try
                myXdoc.Load(myXs)
                Dim nMon = myXdoc.SelectSingleNode("/belrilix/mongo")
                ' If the mongo node is missing, myMongo keeps its previous value.
                If Not IsNothing(nMon) Then myMongo = nMon.InnerText
            Catch ex As Exception
                myErr = ex.Message
            End Try
        Else
            myErr = "myset.xml inexistent"
        End If
        If myErr <> "" Then
            e.Result = myErr
            Exit Sub
        End If
        myErr = mongo_connect()
        If myErr <> "" Then
            e.Result = "Conectarea la baza de date a eșuat. " & myErr
            Exit Sub
        End If

        Dim mycf As List(Of BsonDocument) = Database.GetCollection(Of BsonDocument)("cf").Find(Builders(Of BsonDocument).Filter.Empty).ToList
        ' Maps each "cf" id to its firm name so profiles can be renamed from it.
        Dim csDict As New Dictionary(Of Long, String)
        For Each cf As BsonDocument In mycf
            csDict.Add(cf.Item("_id"), cf.Item("firma"))
        Next

        Dim frmc As IMongoCollection(Of CompanyProfile) = Database.GetCollection(Of CompanyProfile)("fm")
        Dim myFr As List(Of CompanyProfile) = frmc.Find(Builders(Of CompanyProfile).Filter.Empty).ToList
        Dim frmDict As New Dictionary(Of Long, CompanyProfile)
        Dim frmJson As New Dictionary(Of Long, String)

        Dim frmDel As New List(Of Long)
        Dim frmAdd As New List(Of Long)
        For Each fm As CompanyProfile In myFr
            ' Snapshots each profile as JSON before any change, so only profiles that really
            ' changed are written back later.
            frmJson.Add(fm.Id, fm.ToJson)
            For Each amef As KeyValuePair(Of String, oAmef) In fm.amefs
                ' Every used flag is cleared first, so only AMEFs found in receipts end up
                ' flagged.
                amef.Value.IsUsed = False
            Next
            frmDict.Add(fm.Id, fm)
        Next

        ' Only receipts with a nonzero cui are read.
        Dim myR As List(Of Receipt) = Database.GetCollection(Of Receipt)("rz").Find(Builders(Of Receipt).Filter.Ne("cui", 0L)).ToList
        For Each rz As Receipt In myR
            ' frmDel ends up holding every firm id that appears in at least one receipt.
            If Not frmDel.Contains(rz.FirmId) Then frmDel.Add(rz.FirmId)
            ' A firm seen in receipts but without a profile gets a new empty one with just its id.
            If Not frmDict.ContainsKey(rz.FirmId) Then
                Dim myFm As New CompanyProfile With {.Id = rz.FirmId}
                frmDict.Add(rz.FirmId, myFm)
            End If
            If csDict.ContainsKey(rz.FirmId) Then
                frmDict(rz.FirmId).firma = csDict.Item(rz.FirmId)
            End If
            ' Each receipt's Nui becomes an AMEF key of its firm. It is created if new and flagged
            ' as used.
            If Not frmDict(rz.FirmId).amefs.ContainsKey(rz.Nui) Then
                Dim amef As New oAmef
                frmDict(rz.FirmId).amefs.Add(rz.Nui, amef)
            End If
            frmDict(rz.FirmId).amefs(rz.Nui).IsUsed = True
        Next

        For Each fm As KeyValuePair(Of Long, CompanyProfile) In frmDict
            ' Profiles with no receipts are collected for deletion and skip all further
            ' processing.
            If Not frmDel.Contains(fm.Key) Then
                frmAdd.Add(fm.Key)
                Continue For
            End If

            Dim del_luna As New List(Of String)
            For Each luna As KeyValuePair(Of String, oLuna) In fm.Value.lunas
                Dim tcn As Integer = 0
                For Each gest As KeyValuePair(Of String, oGest) In luna.Value.gests
                    tcn += gest.Value.conts.Count
                Next
                ' A month is dropped when none of its warehouses hold any account.
                If tcn = 0 Then del_luna.Add(luna.Key)
            Next
            For Each lk As String In del_luna
                fm.Value.lunas.Remove(lk)
            Next

            If frmJson.ContainsKey(fm.Key) Then                 'daca isi schimba nr.de amef-uri 
                If frmJson(fm.Key) = fm.Value.ToJson Then
                Else
                    ' Upserts only when the JSON differs from the snapshot. Renaming, new AMEFs,
                    ' used flags or dropped months all count as changes.
                    frmc.ReplaceOne(Builders(Of CompanyProfile).Filter.Eq("_id", fm.Value.Id), fm.Value, New ReplaceOptions With {.IsUpsert = True})
                End If
            Else                                                'daca este firma noua 
                frmc.ReplaceOne(Builders(Of CompanyProfile).Filter.Eq("_id", fm.Value.Id), fm.Value, New ReplaceOptions With {.IsUpsert = True})
            End If
        Next
        ' Removes from "fm" every profile whose firm had no receipts. For example, a stored firm 7
        ' with no rz rows is deleted here.
        If frmAdd.Count > 0 Then frmc.DeleteMany(Builders(Of CompanyProfile).Filter.In("_id", frmAdd))

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after load_bw. Any error or message shows probleme and then ends the
    ''' whole application.
    ''' </summary>
    Private Sub load_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            probleme(e.Error.Message)
            End
        End If
        If e.Result <> "" Then
            probleme(e.Result)
            End
        End If

        Dim myFm As List(Of CompanyProfile) = Database.GetCollection(Of CompanyProfile)("fm").Find(Builders(Of CompanyProfile).Filter.Empty).Sort(Builders(Of CompanyProfile).Sort.Ascending("firma")).ToList
        ffirma.Items.Clear()
        For Each fm As CompanyProfile In myFm
            ' Each item is "name · id". ffirma_SelectedIndexChanged relies on this separator to
            ' recover the id.
            ffirma.Items.Add(fm.firma & " " & ChrW(&HB7) & " " & fm.Id)
        Next
        If ffirma.Items.Count > 0 Then
            ffirma.SelectedIndex = 0

            ' Month items run backwards from January of next year down to the fixed earliest month
            ' in code, newest first. The current month is then preselected.
            Dim endlun As DateTime = New DateTime(DateTime.Today.Year + 1, 1, 1)
            Dim enllun As DateTime = New DateTime(2018, 8, 1)
            fluna.Items.Clear()
            While endlun >= enllun
                fluna.Items.Add(endlun.ToString("yyyy.MM"))
                endlun = endlun.AddMonths(-1)
            End While
            fluna.Text = DateTime.Today.ToString("yyyy.MM")
        End If

        gest_change()
        ProgressIndicator.Style = ProgressBarStyle.Blocks
    End Sub

#End Region

    Private Sub ffirma_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ffirma.SelectedIndexChanged
        ' Takes the text after the last " · " as the id, so a name that contains the separator
        ' still yields the id.
        Dim myA() As String = ffirma.Text.Split(New String() {" " & ChrW(&HB7) & " "}, StringSplitOptions.None)
        Dim myc As String = myA(myA.Length - 1)

        DataGridView1.Rows.Clear()
        If myc <> "" Then
            Dim frmc As IMongoCollection(Of CompanyProfile) = Database.GetCollection(Of CompanyProfile)("fm")
            ' Loads the profile fresh from the database. Every other handler changes this shared
            ' _currentFirm.
            _currentFirm = frmc.Find(Builders(Of CompanyProfile).Filter.Eq("_id", CLng(myc))).FirstOrDefault
            If _currentFirm.SoftwareName <> "" AndAlso fsoft.Items.Contains(_currentFirm.SoftwareName) Then
                fsoft.Text = _currentFirm.SoftwareName
            Else
                fsoft.Text = ""
            End If
            fiesiri.Checked = _currentFirm.IncludeOutgoing
            NoNuiCheckBox.Checked = _currentFirm.ZWithNui
            Dim i As Integer = 0
            For Each amef As KeyValuePair(Of String, oAmef) In _currentFirm.amefs

                ' Rows are added in step with i, which relies on the grid being empty after Clear.
                DataGridView1.Rows.Add()
                DataGridView1.Rows(i).Cells("amid").Value = amef.Key
                DataGridView1.Rows(i).Cells("amsel").Value = amef.Value.IsSelected
                DataGridView1.Rows(i).Cells("amgest").Value = amef.Value.WarehouseCode
                DataGridView1.Rows(i).Cells("amclient").Value = amef.Value.client
                DataGridView1.Rows(i).Cells("amcasalei").Value = amef.Value.casalei
                DataGridView1.Rows(i).Cells("amacti").Value = amef.Value.Activity

                ' Only the rates listed in afis_cotas get a cell, named "amtva" plus the rate.
                ' Payment and cash cells cover keys 1 through 9.
                For Each c As Integer In afis_cotas
                    If amef.Value.Quotas.ContainsKey(c) Then
                        DataGridView1.Rows(i).Cells("amtva" & c).Value = amef.Value.Quotas(c)
                    End If
                Next
                For iu = 1 To 9
                    If amef.Value.PaymentAccounts.ContainsKey(iu) Then
                        DataGridView1.Rows(i).Cells("ampl" & iu).Value = amef.Value.PaymentAccounts(iu)
                    End If
                    If amef.Value.CashLines.ContainsKey(iu) Then
                        DataGridView1.Rows(i).Cells("amcasa" & iu).Value = amef.Value.CashLines(iu)
                    End If
                Next

                Dim rgb As Color = Color.LightGray
                ' Green marks an AMEF seen in receipts during the last load.
                If amef.Value.IsUsed Then rgb = Color.PaleGreen
                DataGridView1.Rows(i).DefaultCellStyle.BackColor = rgb
                i += 1
            Next
            gest_change()
        End If

    End Sub

    Private Sub fluna_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fluna.SelectedIndexChanged
        ' The chosen item stands for the period that ends at its start. Picking month 03 gives a
        ' range from the 1st of month 02 to the 1st of month 03, each at local midnight in GTB
        ' Standard Time converted to UTC, so two hours earlier in winter. myLuna labels the
        ' earlier month as "yyyy-MM".
        selLuna = TimeZoneInfo.ConvertTime(DateTime.ParseExact(fluna.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture).AddMonths(-1), TimeZoneInfo.FindSystemTimeZoneById("GTB Standard Time"), TimeZoneInfo.Utc)
        selendLuna = TimeZoneInfo.ConvertTime(DateTime.ParseExact(fluna.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture), TimeZoneInfo.FindSystemTimeZoneById("GTB Standard Time"), TimeZoneInfo.Utc)
        myLuna = DateTime.ParseExact(fluna.Text & ".01", "yyyy.MM.dd", CultureInfo.InvariantCulture).AddMonths(-1).ToString("yyyy-MM")

        gest_change()
    End Sub

    Private Sub fluna_MouseHover(sender As Object, e As EventArgs) Handles fluna.MouseHover
        ToolTip1.AutoPopDelay = 15000
        ToolTip1.SetToolTip(sender, "Se alege luna curentă.")
    End Sub

    Private Sub fsoft_SelectedIndexChanged(sender As Object, e As EventArgs) Handles fsoft.SelectedIndexChanged
        ' Saves the chosen software name to the profile at once and then refreshes dependent
        ' views.
        _currentFirm.SoftwareName = fsoft.Text
        updatemyFm()
        gest_change()
    End Sub

    Private Sub fiesiri_Click(sender As Object, e As EventArgs) Handles fiesiri.Click
        _currentFirm.IncludeOutgoing = fiesiri.Checked
        updatemyFm()
    End Sub
    Private Sub fznui_Click(sender As Object, e As EventArgs) Handles NoNuiCheckBox.Click
        _currentFirm.ZWithNui = NoNuiCheckBox.Checked
        updatemyFm()
    End Sub

    Private Sub fzzero_Click(sender As Object, e As EventArgs) Handles fzzero.Click
        gest_change()
    End Sub
    Private Sub ploc_Click(sender As Object, e As EventArgs) Handles LocationButton.Click
        ' The dialog's result is ignored, and the view is refreshed either way.
        Dialog1.ShowDialog()
        gest_change()
    End Sub

    Sub updatemyFm()
        Dim frmc As IMongoCollection(Of CompanyProfile) = Database.GetCollection(Of CompanyProfile)("fm")
        ' Replaces the whole stored profile with the in-memory one. There is no upsert, so only an
        ' existing document is updated.
        frmc.ReplaceOne(Builders(Of CompanyProfile).Filter.Eq("_id", _currentFirm.Id), _currentFirm)
    End Sub

End Class
