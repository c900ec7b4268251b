' Builds subscription invoices from MongoDB data and writes the billing state back. Pending
' activities are grouped by supplier, customer and contract. Each active customer's subscriptions
' are then walked, adding monthly lines and those activities to one fxml invoice per contract key,
' with amounts converted through cursvalutar, which must be filled before the run. Invoices are
' generated only after the walk, then changed customers, finished activities and finally the
' marker document are saved, so a run that throws midway leaves the marker as it was.
Imports System.IO.Compression
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Driver
Imports MongoDB.Driver.Core
Imports MongoDB.Driver.Core.Servers
Imports MongoDB.Driver.GridFS
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.DataValidation
Imports System.CodeDom.Compiler


Partial Public Class proces
    ''' <summary>
    ''' Maps a currency code to the multiplier applied to subscription values and activity tariffs;
    ''' subscriptions whose currency has no entry are skipped entirely.
    ''' </summary>
    Public cursvalutar As Dictionary(Of String, Decimal)

    Private Sub bgt_facturare()
        bgt.ReportProgress(0, New Object() {0, "Generare facturi"})
        Dim uc As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        Dim u As oUp = uc.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "gf")).FirstOrDefault()

        ' Runs when the last run is at least 30 minutes old or the marker is not in state 20; the
        ' marker with id "gf" must exist.
        If u.data.AddMinutes(30) <= Date.UtcNow OrElse u.stare_tip <> 20 Then
            Dim cfc As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
            Dim acc As IMongoCollection(Of oAc) = db.GetCollection(Of oAc)("ac")

            Dim perr As String = Date.Today.ToString("yyyy.MM")
            Dim perd As Date = New Date(Date.Today.Year, Date.Today.Month, 1)
            Dim cfs As New Dictionary(Of Long, oCf)
            Dim cfss As New List(Of Long)
            Dim facturi As New Dictionary(Of String, fxml)
            Dim activitati As New Dictionary(Of String, List(Of oAc))
            Dim acms As New List(Of oAc)

            ' Only activities in state 21 are billed; their key matches a subscription's key when
            ' cui equals the customer's _id and contract equals the subscription key.
            Dim acs As List(Of oAc) = acc.Find(Builders(Of oAc).Filter.Eq(Of Integer)("stare_tip", 21)).ToList()
            For Each ac As oAc In acs
                Dim cod As String = ac.furnizor & ":" & ac.cui & ":" & ac.contract
                If Not activitati.ContainsKey(cod) Then
                    activitati.Add(cod, New List(Of oAc))
                End If
                activitati(cod).Add(ac)
            Next

            Dim cs As List(Of oCf) = cfc.Find(Builders(Of oCf).Filter.Eq(Of Boolean)("activa", True)).ToList()
            For Each rs As oCf In cs
                cfs.Add(rs._id, rs)
            Next

            For Each cc As KeyValuePair(Of Long, oCf) In cfs
                For Each bb As KeyValuePair(Of String, oAbo) In cc.Value.abos
                    ' The supplier must itself be an active cf record, since it becomes the
                    ' invoice's Supplier below.
                    If cfs.ContainsKey(bb.Value.furnizor) AndAlso cursvalutar.ContainsKey(bb.Value.mon) Then
                        Dim cod As String = bb.Value.furnizor & ":" & cc.Key & ":" & bb.Key
                        ' Months are stored as "yyyy.MM"; empty values default to 2011-01 for last
                        ' billed and start, and 2099-01 for stop.
                        Dim uld As Date = If(bb.Value.ult_luna = "", #1/1/2011#, Date.ParseExact(bb.Value.ult_luna & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture))
                        Dim ls As Date = If(bb.Value.luna_start = "", #1/1/2011#, Date.ParseExact(bb.Value.luna_start & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture))
                        Dim le As Date = If(bb.Value.luna_stop = "", #1/1/2099#, Date.ParseExact(bb.Value.luna_stop & ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture))

                        ' Before the first bill, the last billed month becomes the month before
                        ' the start, so billing begins at the start month.
                        If ls > uld Then
                            uld = ls.AddMonths(-1)
                        End If

                        If bb.Value.per > 0 AndAlso uld < le Then
                            Dim ziua As Integer = bb.Value.zi
                            ' VB Mod keeps the dividend's sign, so this is zero or negative and
                            ' steps back to the month whose number is a multiple of per; e.g.
                            ' April with per 3 gives -1 (March). In arrears per+1 is added, giving
                            ' July, so the due date falls after the period ends.
                            Dim delta As Integer = -uld.Month Mod bb.Value.per
                            If Not bb.Value.avans Then
                                delta += bb.Value.per + 1
                            End If
                            Dim ul As Date = uld.AddMonths(delta)

                            ' The billing day is capped at the month's length, e.g. 31 in February
                            ' becomes 28 or 29.
                            Dim zimax As Integer = Date.DaysInMonth(ul.Year, ul.Month)
                            If bb.Value.zi > zimax Then
                                ziua = zimax
                            End If

                            ul = ul.AddDays(ziua - 1)

                            If bb.Value.avans Then
                                ' prd is the last month to bill: in advance, the end of the
                                ' current period, e.g. in May with per 3, -5 Mod 3 + 3 = 1 gives
                                ' June; in arrears, the last completed period, -4 Mod 3 - 1 = -2
                                ' gives March.
                                delta = -perd.Month Mod bb.Value.per + bb.Value.per
                            Else
                                delta = -perd.AddMonths(-1).Month Mod bb.Value.per - 1
                            End If

                            Dim prd As Date = perd.AddMonths(delta)

                            If prd > le Then
                                prd = le
                            End If

                            ' Nothing is billed before the due date; then one line per month after
                            ' uld through prd, e.g. March to June yields April, May and June.
                            If ul <= Date.Today Then
                                Dim val As Decimal = Math.Round(bb.Value.val * cursvalutar(bb.Value.mon), 2)
                                While uld < prd
                                    uld = uld.AddMonths(1)
                                    If bb.Value.val > 0 Then
                                        If Not facturi.ContainsKey(cod) Then
                                            facturi.Add(cod, New fxml)
                                        End If
                                        facturi(cod).addItem(bb.Value.nume, "Luna " & uld.ToString("MM.yyyy"), "lună", 1, val)
                                    End If
                                End While
                                ' Activities are priced at the subscription's currency rate,
                                ' marked finished and linked to the invoice; they are saved only
                                ' after the walk.
                                If activitati.ContainsKey(cod) AndAlso activitati(cod).Count > 0 Then
                                    If Not facturi.ContainsKey(cod) Then
                                        facturi.Add(cod, New fxml)
                                    End If
                                    For Each ac As oAc In activitati(cod)
                                        val = Math.Round(ac.tarif * cursvalutar(bb.Value.mon), 2)
                                        facturi(cod).addItem(ac.activitate, "", ac.um, ac.cant, val)
                                        ac.stare_tip = 20
                                        ac.stare_text = "Finalizată"
                                        ac.factura_id = facturi(cod).factura_id
                                        acms.Add(ac)
                                    Next
                                    If Not cfss.Contains(cc.Key) Then
                                        cfss.Add(cc.Key)
                                    End If
                                End If
                                ' Holds the last month billed, which the next run starts from.
                                bb.Value.ult_luna = uld.ToString("yyyy.MM")
                                cfss.Add(cc.Key)
                            End If
                        End If
                        ' Header data goes only to an invoice created for this contract key;
                        ' Supplier and Customer come from the active cf map.
                        If facturi.ContainsKey(cod) Then
                            facturi(cod).ContractID = bb.Key
                            facturi(cod).termen = bb.Value.ter
                            facturi(cod).Supplier = cfs(bb.Value.furnizor)
                            facturi(cod).Customer = cfs(cc.Key)
                        End If
                    End If
                Next

                ' Cancellation is checked once per customer; what was built so far is still
                ' generated and saved.
                If bgt.CancellationPending = True Then
                    Exit For
                End If
            Next

            For Each factura As KeyValuePair(Of String, fxml) In facturi
                ' Each invoice gets this proces instance before genxml, which runs only once all
                ' its lines are added.
                factura.Value.pr = Me
                factura.Value.genxml()
            Next

            For Each cod As Long In cfss
                ' Customer documents are replaced whole, carrying the updated ult_luna inside
                ' their abos.
                cfc.ReplaceOne(Builders(Of oCf).Filter.Eq(Of Long)("_id", cod), cfs(cod))
            Next

            For Each ac As oAc In acms
                acc.ReplaceOne(Builders(Of oAc).Filter.Eq(Of ObjectId)("_id", ac._id), ac)
            Next

            ' The marker is stamped last with local time and state 20, which the check at the top
            ' reads on the next run.
            u.data = Date.Now
            u.stare_tip = 20
            uc.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "gf"), u)
        End If
    End Sub
End Class
