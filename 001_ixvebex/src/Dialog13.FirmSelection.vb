' Rebuilds the dialog's firm grid for the current `tip`. Most tips query one document collection
' (de, sp, ac, fa, tr, et, em or lg), keep the fetched list in the matching field, and gather the
' distinct `cui` values into `sels`. Those values become an `_id` In filter on the cf collection.
' The other listed tips reuse the main form's cf filter directly. Active firms from that query
' fill `cfs`, the grid and the `resp` combo, and `recalcul` runs last. For "COM" the earlier `cfs`
' and `sels` are kept and the grid is only cleared.
Imports MongoDB.Driver
Imports proces

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    Private Sub chsels()
        Dim nr As Integer = 0
        ' This filter matches every cf document whose `_id` is not -1. It stays in force only when
        ' no Case branch below assigns `filtruCf`.
        Dim filtruCf As FilterDefinition(Of oCf) = Builders(Of oCf).Filter.Ne(Of Long)("_id", -1)
        ' Both limits stay at `DateTime.MinValue` unless `alist` is set and a month is typed, so
        ' each later `lima > #1/1/2011#` test then falls back to the main form's saved filters.
        Dim lima As DateTime = DateTime.MinValue
        Dim limn As DateTime = DateTime.MinValue
        If alist And fluna.Text <> "" Then
            ' `fluna` must hold a year and month in "yyyy.MM" form; any other text makes
            ' `ParseExact` throw. Appending ".01" gives the first day of that month, and `limn`
            ' becomes the first day of the next month, a half-open range.
            lima = DateTime.ParseExact(fluna.Text + ".01", "yyyy.MM.dd", Globalization.CultureInfo.InvariantCulture)
            limn = lima.AddMonths(1)
            ' Both limits are read as times in `Form1.pr.ROtime` and converted to UTC, so the
            ' range tests below compare UTC instants.
            lima = TimeZoneInfo.ConvertTime(lima, Form1.pr.ROtime, TimeZoneInfo.Utc)
            limn = TimeZoneInfo.ConvertTime(limn, Form1.pr.ROtime, TimeZoneInfo.Utc)
        End If

        ' Every tip except "COM" starts from empty `cfs` and `sels`, which the branches below
        ' refill.
        If tip <> "COM" Then
            cfs.Clear()
            sels.Clear()
        End If

        Select Case tip
            ' These tips show whatever firms the main form's cf filter selects and hide `fltcf`.
            Case "V", "S", "REC", "R", "A", "C", "VSPV", "STF", "F4109", "D100", "D112"
                fltcf.Visible = False
                filtruCf = Form1.myFiltersCf

            Case "DEC"
                Dim coll As IMongoCollection(Of oDe) = Form1.pr.db.GetCollection(Of oDe)("de")
                Dim flt As FilterDefinition(Of oDe)
                ' With a month given, this matches de documents by the `luna` text itself rather
                ' than by the date range, with `stare_tip` 20 or 21. Without a month, the main
                ' form's filter and sort apply, capped at `myLimit`.
                If lima > #1/1/2011# Then
                    flt = Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Eq(Of String)("luna", fluna.Text), Builders(Of oDe).Filter.In(Of Integer)("stare_tip", {20, 21}))
                    des = coll.Find(flt).Sort(Builders(Of oDe).Sort.Ascending("firma").Ascending("tip")).ToList
                Else
                    des = coll.Find(Form1.myFiltersDe).Sort(Form1.mySortDe).Limit(Form1.pr.myLimit).ToList
                End If
                ' Each `cui` is added once, so a firm is listed only if at least one fetched
                ' document carries its `cui`. An empty `sels` makes the cf query match nothing.
                For Each roDe In des
                    If Not sels.Contains(roDe.cui) Then sels.Add(roDe.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "SPV"
                Dim coll As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
                Dim flt As FilterDefinition(Of oSp)
                ' Keeps sp documents whose `data` falls in the chosen month and whose `stare_tip`
                ' is 20.
                If lima > #1/1/2011# Then
                    flt = Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Gte(Of DateTime)("data", lima), Builders(Of oSp).Filter.Lt(Of DateTime)("data", limn), Builders(Of oSp).Filter.Eq(Of Integer)("stare_tip", 20))
                    sps = coll.Find(flt).Sort(Builders(Of oSp).Sort.Ascending("firma").Ascending("data")).ToList
                Else
                    sps = coll.Find(Form1.myFiltersSp).Sort(Form1.mySortSp).Limit(Form1.pr.myLimit).ToList
                End If
                For Each roSp In sps
                    If Not sels.Contains(roSp.cui) Then sels.Add(roSp.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "D", "CR"
                Dim collSp As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
                ' Unlike the month branches, no `myLimit` cap is applied here; every sp document
                ' matching the main filter is scanned.
                sps = collSp.Find(Form1.myFiltersSp).Sort(Form1.mySortSp).ToList
                For Each roSp As oSp In sps
                    ' A `cui` is taken when `detalii` contains either phrase. The `sels.Contains`
                    ' check is grouped only with the second phrase, and `Or` evaluates both sides.
                    If roSp.detalii.Contains("Document Fisa Rol") Or (roSp.detalii.Contains("Obligatii de plata") AndAlso Not sels.Contains(roSp.cui)) Then
                        sels.Add(roSp.cui)
                    End If
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "TREZ"
                Dim collSp As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
                sps = collSp.Find(Form1.myFiltersSp).Sort(Form1.mySortSp).ToList
                For Each roSp As oSp In sps
                    ' Only sp documents whose `tip` equals this exact text contribute a `cui`.
                    If roSp.tip = "EXTRAS DE CONT" Then
                        If Not sels.Contains(roSp.cui) Then
                            sels.Add(roSp.cui)
                        End If
                    End If
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "NEC"
                Dim collSp As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
                sps = collSp.Find(Form1.myFiltersSp).Sort(Form1.mySortSp).ToList
                For Each roSp As oSp In sps
                    ' This is a prefix test on `detalii`, not a substring test as in the "D"/"CR"
                    ' branch.
                    If roSp.detalii.StartsWith("Document NeconcordanteD394") Then
                        If Not sels.Contains(roSp.cui) Then
                            sels.Add(roSp.cui)
                        End If
                    End If
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "BIL"
                Dim collSp As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
                sps = collSp.Find(Form1.myFiltersSp).Sort(Form1.mySortSp).ToList
                For Each roSp As oSp In sps
                    ' Any sp document whose `detalii` contains this phrase anywhere contributes
                    ' its `cui`.
                    If roSp.detalii.Contains("duplicat Istoric bilant") Then
                        If Not sels.Contains(roSp.cui) Then
                            sels.Add(roSp.cui)
                        End If
                    End If
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "ACS"
                Dim coll As IMongoCollection(Of oAc) = Form1.pr.db.GetCollection(Of oAc)("ac")
                Dim flt As FilterDefinition(Of oAc)
                ' The month range is applied to `data_init`, again limited to `stare_tip` 20.
                If lima > #1/1/2011# Then
                    flt = Builders(Of oAc).Filter.And(Builders(Of oAc).Filter.Gte(Of DateTime)("data_init", lima), Builders(Of oAc).Filter.Lt(Of DateTime)("data_init", limn), Builders(Of oAc).Filter.Eq(Of Integer)("stare_tip", 20))
                    acs = coll.Find(flt).Sort(Builders(Of oAc).Sort.Ascending("firma").Ascending("data_init")).ToList
                Else
                    acs = coll.Find(Form1.myFiltersAc).Sort(Form1.mySortAc).Limit(Form1.pr.myLimit).ToList
                End If
                For Each roAc In acs
                    If Not sels.Contains(roAc.cui) Then sels.Add(roAc.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "EFA"
                Dim coll As IMongoCollection(Of oFa) = Form1.pr.db.GetCollection(Of oFa)("fa")
                Dim perioada As String
                Dim flt As FilterDefinition(Of oFa)
                If lima > #1/1/2011# Then
                    ' When `fper` has index 1, the range uses `recip_data`; any other index uses
                    ' `fact_data`. The chosen field is also the third sort key.
                    perioada = "fact_data" : If fper.SelectedIndex = 1 Then perioada = "recip_data"
                    flt = Builders(Of oFa).Filter.And(Builders(Of oFa).Filter.Gte(Of DateTime)(perioada, lima), Builders(Of oFa).Filter.Lt(Of DateTime)(perioada, limn), Builders(Of oFa).Filter.Eq(Of Integer)("stare_tip", 20))
                    fas = coll.Find(flt).Sort(Builders(Of oFa).Sort.Ascending("firma").Ascending("tip").Ascending(perioada).Ascending("firma_f").Ascending("fact_id")).ToList
                Else
                    fas = coll.Find(Form1.myFiltersFa).Sort(Form1.mySortFa).Limit(Form1.pr.myLimit).ToList
                End If
                For Each roFa In fas
                    If Not sels.Contains(roFa.cui) Then sels.Add(roFa.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "ETR"
                Dim coll As IMongoCollection(Of oTr) = Form1.pr.db.GetCollection(Of oTr)("tr")
                Dim perioada As String
                Dim flt As FilterDefinition(Of oTr)
                If lima > #1/1/2011# Then
                    ' Same choice as the invoice branch: index 1 selects `recip_data`, otherwise
                    ' `tr_data`.
                    perioada = "tr_data" : If fper.SelectedIndex = 1 Then perioada = "recip_data"
                    flt = Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Gte(Of DateTime)(perioada, lima), Builders(Of oTr).Filter.Lt(Of DateTime)(perioada, limn), Builders(Of oTr).Filter.Eq(Of Integer)("stare_tip", 20))
                    trs = coll.Find(flt).Sort(Builders(Of oTr).Sort.Ascending("firma").Ascending(perioada).Ascending("tr_ref").Ascending("tr_vehicul")).ToList
                Else
                    trs = coll.Find(Form1.myFiltersTr).Sort(Form1.mySortTr).Limit(Form1.pr.myLimit).ToList
                End If
                For Each roTr In trs
                    If Not sels.Contains(roTr.cui) Then sels.Add(roTr.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "ETS"
                Dim coll As IMongoCollection(Of oEt) = Form1.pr.db.GetCollection(Of oEt)("et")
                ' "ETS", "EMS" and "LGS" ignore the month limits and always use the main form's
                ' filter and sort with the `myLimit` cap.
                ets = coll.Find(Form1.myFiltersEt).Sort(Form1.mySortEt).Limit(Form1.pr.myLimit).ToList
                For Each roEt In ets
                    If Not sels.Contains(roEt.cui) Then sels.Add(roEt.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "EMS"
                Dim coll As IMongoCollection(Of oEm) = Form1.pr.db.GetCollection(Of oEm)("em")
                ems = coll.Find(Form1.myFiltersEm).Sort(Form1.mySortEm).Limit(Form1.pr.myLimit).ToList
                For Each roEm In ems
                    If Not sels.Contains(roEm.cui) Then sels.Add(roEm.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)

            Case "LGS"
                Dim coll As IMongoCollection(Of oLg) = Form1.pr.db.GetCollection(Of oLg)("lg")
                lgs = coll.Find(Form1.myFiltersLg).Sort(Form1.mySortLg).Limit(Form1.pr.myLimit).ToList
                For Each roLg As oLg In lgs
                    If Not sels.Contains(roLg.cui) Then sels.Add(roLg.cui)
                Next
                filtruCf = Builders(Of oCf).Filter.In(Of Long)("_id", sels)
        End Select

        ' The grid is emptied for every tip, including "COM", which is not refilled below.
        DataGridView1.Rows.Clear()
        If tip <> "COM" Then
            resp.Items.Clear()
            ' A blank first entry lets `resp` show no particular value.
            resp.Items.Add("")
            Dim sl As New SortedList(Of String, String)
            Dim lrs As New List(Of String)
            ' Firms come back in the main form's cf sort order. Inactive firms are skipped
            ' entirely, so they reach neither the grid, `cfs` nor `resp`.
            Dim lcfs As List(Of oCf) = Form1.pr.db.GetCollection(Of oCf)("cf").Find(filtruCf).Sort(Form1.mySortCf).ToList
            For Each roCf In lcfs
                If roCf.activa Then
                    If roCf.res <> "" Then
                        If Not lrs.Contains(roCf.res) Then lrs.Add(roCf.res)
                    End If
                    ' `obs` is blanked on the loaded object before it is stored in `cfs` under its
                    ' `_id`.
                    roCf.obs = ""
                    cfs.Add(roCf._id, roCf)
                    DataGridView1.Rows.Add()
                    DataGridView1.Rows(nr).Cells("id").Value = roCf._id.ToString
                    ' A row is pre-checked only when `selected` is true and no month filter is
                    ' active. For example, `alist` true with a month typed leaves every box
                    ' unchecked.
                    DataGridView1.Rows(nr).Cells("sel").Value = selected And (Not alist Or fluna.Text = "")
                    DataGridView1.Rows(nr).Cells("firma").Value = roCf.firma
                    DataGridView1.Rows(nr).Cells("res").Value = roCf.res
                    nr += 1
                    sl.Add(roCf.firma & " " & roCf._id, "")
                End If
            Next
            DataGridView1.Rows.Add()
            ' A final row with id "0" and firma "Necunoscută" is appended after all firm rows,
            ' with the same pre-check rule. It is added even when no firm matched.
            DataGridView1.Rows(nr).Cells("id").Value = "0" : DataGridView1.Rows(nr).Cells("sel").Value = selected And (Not alist Or fluna.Text = "") : DataGridView1.Rows(nr).Cells("firma").Value = "Necunoscută" : DataGridView1.Rows(nr).Cells("res").Value = ""
            ' `resp` receives the distinct non-empty `res` values of the listed firms in sorted
            ' order, after the blank entry.
            lrs.Sort()
            For Each rss In lrs
                resp.Items.Add(rss)
            Next
        End If
        ' `recalcul` runs for every tip, including "COM" with its empty grid.
        recalcul()
    End Sub
End Class
