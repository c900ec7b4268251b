' Builds a PDF and an Excel report from one of several in-memory record lists, picked by the
' form's tip code, and then opens one of the two files. It is written as a BackgroundWorker DoWork
' handler: e.Argument carries the proces object and the selected columns, progress goes out
' through bgw.ReportProgress, and errors come back through e.Result. First, column widths are
' turned into percentages. Then, for each record whose cui is in sels, an Object() row is filled
' in column order. Those rows are written to a PDF table, with a totals row for decimals, and to
' an Excel table, before the chosen format is opened.
Imports System.ComponentModel
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MongoDB.Driver

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Element 0 of e.Argument must be the proces object and element 1 the List(Of oCol) of visible
    ''' columns. Every row array, header array and width array is sized from that column list, so
    ''' all three stay index-aligned. The caller reads the result from e.Result: it stays Nothing on
    ''' success and holds an exception message on failure.
    ''' </summary>
    Public Sub raport_declaratii_bw(sender As Object, e As DoWorkEventArgs)
        Dim c As proces = e.Argument(0)
        Dim title As String = ""
        Dim widths As Integer() = New Integer() {}
        Dim heads As String() = New String() {}
        Dim pp As New List(Of Object())
        Dim colead As List(Of oCol) = e.Argument(1)
        ' ReDim to Count - 1 gives arrays with one slot per column. An empty column list gives
        ' zero-length arrays, and the width loop below then never divides by the zero sum.
        ReDim widths(colead.Count - 1)
        ReDim heads(colead.Count - 1)
        Dim n As Integer = 0
        Dim s As Integer = 0
        ' The first pass only totals the widths, because each percentage below needs the full sum
        ' before any single column can be scaled.
        For Each col As oCol In colead
            'avoid attas type infinite lenght
            If col.head = "A" Then
                col.head = "Atașamente"
                col.width = 150
            End If
            s += col.width
        Next
        For Each col As oCol In colead
            ' Each width becomes a rounded percentage of the total. For example, widths 100, 150
            ' and 50 give s = 300 and percentages 33, 50 and 17. Rounding can make the sum differ
            ' slightly from 100, but PdfPTable.SetWidths treats the values as relative weights.
            widths(n) = Math.Round(col.width / s * 100, 0)
            heads(n) = col.head
            n += 1
        Next
        ' The "et" collection is opened once and reused for every status lookup in the loops
        ' below, each lookup being a separate Find by _id.
        Dim etc As IMongoCollection(Of proces.oEt) = c.db.GetCollection(Of proces.oEt)("et")
        ' The progress payload is a two-element array, a number and a status caption, and the same
        ' shape is used again at 100 when the work finishes.
        bgw.ReportProgress(0, {0, "Centralizare documente"})
        ' Each Case sets the output base path rf (ending in a dot, so "pdf" or "xlsx" can be
        ' appended later) and the report title, then turns the matching list into rows. For any
        ' other tip no rows are built and the title stays empty.
        Select Case tip
            Case "DEC"
                rf = c.outfolder + "raport_declaratii_" + CStr(c.timest(Date.Now)) + "."
                title = "Declarații"
                ' Only declarations whose cui appears in sels become rows, and each row gets
                ' exactly one value per column, in the order of colead.
                For Each de As proces.oDe In des
                    If sels.Contains(de.cui) = False Then Continue For
                    ' A new array is made for each record because pp keeps a reference to every
                    ' row. Reusing one array would leave all rows pointing at the last record.
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "defirma"
                                tmpp(n) = de.firma
                            Case "decui"
                                tmpp(n) = de.cui
                            Case "deluna"
                                tmpp(n) = de.luna
                            Case "detip"
                                ' The declaration type gets an "R" suffix when rect is set, so a
                                ' rectified declaration shows up in the same column as its type.
                                Dim tx As String = de.tip
                                If de.rect Then tx += "R"
                                tmpp(n) = tx
                            Case "deamef"
                                tmpp(n) = de.amef
                            Case "destare_text"
                                tmpp(n) = de.stare_text
                            Case "derecip_id"
                                tmpp(n) = de.recip_id
                            Case "derecip_data"
                                tmpp(n) = de.recip_data.toRomanianTime
                            Case "deemail_de_stare"
                                Dim sta As String = ""
                                ' The email status is filled only when email_de_id differs from
                                ' c.Object0. The cell starts as "●" and is then replaced by the
                                ' looked-up status text plus " la " and the local time when
                                ' email_de_stare is 1, or by the time alone when it is 2. Any
                                ' other status value leaves just the dot.
                                If Not de.email_de_id = c.Object0 Then
                                    sta = "●"
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", de.email_de_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    ' The stored time is converted with ToLocalTime before it is
                                    ' formatted, so the text shows the machine's local clock.
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case de.email_de_stare
                                        Case 1
                                            sta = etm.stare_text + " la " + dats
                                        Case 2
                                            sta = dats
                                    End Select
                                End If
                                tmpp(n) = sta
                            Case "deplati"
                                ' The payment cell starts from plsymbol_de. An SMS record
                                ' overwrites it, and an email record is checked afterwards, so
                                ' when both ids are set the email text is the one that remains.
                                Dim pls As String = c.plsymbol_de(de)
                                ' Here the id is tested with a greater-than comparison against
                                ' c.Object0, unlike the inequality test used for the email status
                                ' column.
                                If de.sms_pl_id > c.Object0 Then
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", de.sms_pl_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case de.sms_pl_stare
                                        Case 1
                                            pls = "SMS: " + etm.stare_text + " la " + dats
                                        Case 2
                                            pls = "Trimis SMS în " + dats
                                    End Select
                                End If
                                If de.email_pl_id > c.Object0 Then
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", de.email_pl_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case de.email_pl_stare
                                        Case 1
                                            pls = "Email: " + etm.stare_text + " la " + dats
                                        Case 2
                                            pls = "Trimis email în " + dats
                                    End Select
                                End If
                                tmpp(n) = pls
                            Case "deusn"
                                tmpp(n) = de.usn
                            ' An unknown column name is written as the name followed by "?", so a
                            ' column with no handler shows up in the report instead of leaving a
                            ' gap.
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "SPV"
                ''raport mesaje SPV
                rf = c.outfolder + "raport_mesajespv_" + CStr(c.timest(Date.Now)) + "."
                title = "Mesaje SPV"
                ' The SPV messages branch follows the same pattern as the declarations, with its
                ' own column names and the same filter on sels.
                For Each mySp In sps
                    If sels.Contains(mySp.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "spfirma"
                                tmpp(n) = mySp.firma
                            Case "spcui"
                                tmpp(n) = mySp.cui
                            Case "spdata"
                                tmpp(n) = mySp.data.toRomanianTime
                            Case "spdescarcat"
                                tmpp(n) = mySp.descarcat.ToLocalTime
                            Case "sptip"
                                tmpp(n) = mySp.tip
                            Case "spdetalii"
                                tmpp(n) = mySp.detalii
                            Case "spstare_text"
                                tmpp(n) = mySp.stare_text
                            Case "spanafId"
                                tmpp(n) = mySp.anafId
                            Case "spsolicitare"
                                ' Null-coalescing to an empty string matters because the PDF loop
                                ' calls pv.ToString on any value that is not a DateTime or
                                ' Decimal, and Nothing would throw there.
                                tmpp(n) = If(mySp.solicitare, "")
                            Case "spsolicitat"
                                tmpp(n) = mySp.solicitat.ToLocalTime
                            Case "spintrebare"
                                tmpp(n) = If(mySp.intrebare, "")
                            Case "spemail_sp_stare"
                                Dim sta As String = ""
                                ' Same email-status rule as for declarations: a dot when an id is
                                ' present, then status text with time for stare 1 or the time only
                                ' for stare 2.
                                If Not mySp.email_sp_id = c.Object0 Then
                                    sta = "●"
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", mySp.email_sp_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case mySp.email_sp_stare
                                        Case 1
                                            sta = etm.stare_text + " la " + dats
                                        Case 2
                                            sta = dats
                                    End Select
                                End If
                                tmpp(n) = sta
                            Case "spplati"
                                ' Same override order as the declaration payments: the symbol
                                ' first, then the SMS status, then the email status, which wins
                                ' when both are present.
                                Dim pls As String = c.plsymbol_sp(mySp)
                                If mySp.sms_pl_id > c.Object0 Then
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", mySp.sms_pl_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case mySp.sms_pl_stare
                                        Case 1
                                            pls = "SMS: " + etm.stare_text + " la " + dats
                                        Case 2
                                            pls = "Trimis SMS în " + dats
                                    End Select
                                End If
                                If mySp.email_pl_id > c.Object0 Then
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", mySp.email_pl_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case mySp.email_pl_stare
                                        Case 1
                                            pls = "Email: " + etm.stare_text + " la " + dats
                                        Case 2
                                            pls = "Trimis email în " + dats
                                    End Select
                                End If
                                tmpp(n) = pls
                            Case "spusn"
                                tmpp(n) = mySp.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "ACS"
                rf = c.outfolder + "raport_activitati_" + CStr(c.timest(Date.Now)) + "."
                title = "Activități"
                ' Activities keep their start and end times as DateTime values after ToLocalTime.
                ' Their headers then decide below whether the PDF shows the time of day as well.
                For Each ac As proces.oAc In acs
                    If sels.Contains(ac.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "acfirma"
                                tmpp(n) = ac.firma
                            Case "accui"
                                tmpp(n) = ac.cui
                            Case "accontract"
                                tmpp(n) = ac.contract
                            Case "acactivitate"
                                tmpp(n) = ac.activitate
                            Case "acdata_init"
                                tmpp(n) = ac.data_init.ToLocalTime
                            Case "acdata_final"
                                tmpp(n) = ac.data_final.ToLocalTime
                            Case "acres"
                                tmpp(n) = ac.res
                            Case "acstare_text"
                                tmpp(n) = ac.stare_text
                            Case "acfurnizor"
                                tmpp(n) = ac.furnizor
                            Case "acemail_ac_stare"
                                Dim sta As String = ""
                                ' Same email-status rule, keyed on email_ac_id and email_ac_stare.
                                If Not ac.email_ac_id = c.Object0 Then
                                    sta = "●"
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", ac.email_ac_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case ac.email_ac_stare
                                        Case 1
                                            sta = etm.stare_text + " la " + dats
                                        Case 2
                                            sta = dats
                                    End Select
                                End If
                                tmpp(n) = sta
                            Case "acusn"
                                tmpp(n) = ac.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "EFA"
                rf = c.outfolder + "raport_efactura_" + CStr(c.timest(Date.Now)) + "."
                title = "RO e-Factura"
                ' Invoice rows convert the three cui values to text, so they are written as
                ' strings and never picked up by the Decimal totals.
                For Each fa As proces.oFa In fas
                    If sels.Contains(fa.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "fatip"
                                Dim sta As String = ""
                                ' Only the codes T, P and E are turned into words; any other code
                                ' leaves the cell empty.
                                Select Case fa.tip
                                    Case "T"
                                        sta = "Trimis"
                                    Case "P"
                                        sta = "Primit"
                                    Case "E"
                                        sta = "Eroare"
                                End Select
                                tmpp(n) = sta
                            Case "facif"
                                tmpp(n) = fa.cui.ToString
                            Case "fafirma_f"
                                tmpp(n) = fa.firma_f
                            Case "facif_f"
                                tmpp(n) = fa.cui_f.ToString
                            Case "fafirma_c"
                                tmpp(n) = fa.firma_c
                            Case "facif_c"
                                tmpp(n) = fa.cui_c.ToString
                            Case "fafirma_l"
                                tmpp(n) = fa.firma_l
                            Case "fafact_id"
                                tmpp(n) = fa.fact_id
                            Case "fafact_data"
                                tmpp(n) = fa.fact_data.toRomanianTime
                            ' The invoice sum is stored as its original value. If it is a Decimal,
                            ' the PDF loop right-aligns it and adds it to the column total.
                            Case "fafact_sum"
                                tmpp(n) = fa.fact_sum
                            Case "fafact_mon"
                                tmpp(n) = fa.fact_mon
                            Case "fafact_ctr"
                                tmpp(n) = fa.fact_ctr
                            Case "fafact_ord"
                                tmpp(n) = fa.fact_ord
                            Case "faaviz_id"
                                tmpp(n) = fa.aviz_id
                            Case "farecip_id"
                                ' When CStr yields Nothing, the If operator puts an empty string
                                ' in its place, so the cell never holds Nothing.
                                tmpp(n) = If(CStr(fa.recip_id), "")
                            Case "famesaj_id"
                                tmpp(n) = If(CStr(fa.mesaj_id), "")
                            Case "farecip_data"
                                tmpp(n) = fa.recip_data.toRomanianTime
                            Case "faemail_fa_stare"
                                Dim sta As String = ""
                                ' Same email-status rule, keyed on email_fa_id and email_fa_stare.
                                If Not fa.email_fa_id = c.Object0 Then
                                    sta = "●"
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", fa.email_fa_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case fa.email_fa_stare
                                        Case 1
                                            sta = etm.stare_text + " la " + dats
                                        Case 2
                                            sta = dats
                                    End Select
                                End If
                                tmpp(n) = sta
                            Case "fastare_text"
                                tmpp(n) = fa.stare_text
                            Case "fausn"
                                tmpp(n) = fa.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "ETR"
                rf = c.outfolder + "raport_etransport_" + CStr(c.timest(Date.Now)) + "."
                title = "RO e-Transport"
                For Each tra As proces.oTr In trs
                    If sels.Contains(tra.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "trfirma"
                                tmpp(n) = tra.firma
                            Case "trcif"
                                tmpp(n) = tra.cui.ToString
                            Case "trfirma_p"
                                tmpp(n) = tra.firma_p
                            Case "trfirma_t"
                                tmpp(n) = tra.firma_t
                            Case "trtr_tipop"
                                tmpp(n) = tra.tr_tipop
                                ' The raw operation code is written first and replaced only when
                                ' tran_tipop has an entry for it, so codes that are not in the
                                ' dictionary still appear in the cell.
                                If c.tran_tipop.ContainsKey(tra.tr_tipop) Then
                                    tmpp(n) = c.tran_tipop(tra.tr_tipop)
                                End If
                            Case "trvehicul"
                                tmpp(n) = tra.vehicul
                            Case "trtr_data"
                                tmpp(n) = tra.tr_data.toRomanianTime
                            Case "trtr_ref"
                                tmpp(n) = tra.tr_ref
                            Case "trrecip_uit"
                                tmpp(n) = tra.recip_uit
                            Case "trrecip_id"
                                tmpp(n) = If(CStr(tra.recip_id), "")
                            Case "trrecip_data"
                                tmpp(n) = tra.recip_data.toRomanianTime
                            Case "tremail_tr_stare"
                                Dim sta As String = ""
                                ' Same email-status rule, keyed on email_tr_id and email_tr_stare.
                                If Not tra.email_tr_id = c.Object0 Then
                                    sta = "●"
                                    Dim etm As proces.oEt = etc.Find(Builders(Of proces.oEt).Filter.Eq("_id", tra.email_tr_id)).FirstOrDefault
                                    Dim dat As DateTime = etm.data
                                    dat = dat.ToLocalTime
                                    Dim dats = dat.ToString("yyyy-MM-dd HH:mm:ss")
                                    Select Case tra.email_tr_stare
                                        Case 1
                                            sta = etm.stare_text + " la " + dats
                                        Case 2
                                            sta = dats
                                    End Select
                                End If
                                tmpp(n) = sta
                            Case "trstare_text"
                                tmpp(n) = tra.stare_text
                            Case "trusn"
                                tmpp(n) = tra.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "ETS"
                rf = c.outfolder + "raport_mesajetrimise_" + CStr(c.timest(Date.Now)) + "."
                title = "Mesaje trimise"
                ' The sent-messages branch reads the ets list directly instead of looking up the
                ' "et" collection.
                For Each et As proces.oEt In ets
                    If sels.Contains(et.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "etdata"
                                tmpp(n) = et.data.ToLocalTime
                            Case "etexpe"
                                tmpp(n) = et.expe
                            Case "etdest"
                                tmpp(n) = et.dest
                            Case "etfirma"
                                tmpp(n) = et.firma
                            Case "etcui"
                                tmpp(n) = et.cui
                            Case "ettip"
                                tmpp(n) = et.tip
                            Case "etata"
                                ' The attachments are joined into a single cell, one file name per
                                ' line after a heading line. An empty list gives a fixed "no
                                ' attachments" text instead.
                                If et.attas.Count > 0 Then
                                    tmpp(n) = "Atașamente:"
                                    For Each ata As proces.oAtt In et.attas
                                        tmpp(n) &= Environment.NewLine + ata.file
                                    Next
                                Else
                                    tmpp(n) = "Fără atașamente"
                                End If
                            Case "etstare_text"
                                tmpp(n) = et.stare_text
                            Case "etusn"
                                tmpp(n) = et.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "EMS"
                rf = c.outfolder + "raport_mesajeprimite_" + CStr(c.timest(Date.Now)) + "."
                title = "Mesaje primite"
                ' The received-messages branch has no status lookups; each column maps straight to
                ' a field of the record.
                For Each em As proces.oEm In ems
                    If sels.Contains(em.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "emdata"
                                tmpp(n) = em.data.ToLocalTime
                            Case "emexpe"
                                tmpp(n) = em.expe
                            Case "emdest"
                                tmpp(n) = em.dest
                            Case "emfirma"
                                tmpp(n) = em.firma
                            Case "emcui"
                                tmpp(n) = em.cui
                            Case "emamef"
                                tmpp(n) = em.amef
                            Case "emstare_text"
                                tmpp(n) = em.stare_text
                            Case "emusn"
                                tmpp(n) = em.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
            Case "LGS"
                rf = c.outfolder + "raport_procesarefisiere_" + CStr(c.timest(Date.Now)) + "."
                title = "Procesare fișiere"
                ' Processing-log rows use their own column set; the date is converted to local
                ' time, and since this tip is in the EMS/ETS/LGS list, its "Data" column prints
                ' with hours and minutes.
                For Each lg As proces.oLg In lgs
                    If sels.Contains(lg.cui) = False Then Continue For
                    Dim tmpp(colead.Count - 1) As Object
                    n = 0
                    For Each col As oCol In colead
                        Select Case col.name
                            Case "lgdata"
                                tmpp(n) = lg.data.ToLocalTime
                            Case "lgcat"
                                tmpp(n) = lg.cat
                            Case "lgcui"
                                tmpp(n) = lg.cui
                            Case "lgdes"
                                tmpp(n) = lg.des
                            Case "lgusn"
                                tmpp(n) = lg.usn
                            Case Else
                                tmpp(n) = col.name + "?"
                        End Select
                        n += 1
                    Next
                    pp.Add(tmpp)
                Next
        End Select
        ' The document is landscape A4 with 30-point side margins, 20 on top and 30 at the bottom.
        ' The Using block disposes it even when the method exits early below.
        Using dc As New Document(PageSize.A4.Rotate, 30, 30, 20, 30)
            Dim pw As PdfWriter
            ' If the PDF file cannot be created, the message goes into e.Result and the method
            ' returns before any Excel file is written or any file is opened.
            Try
                pw = PdfWriter.GetInstance(dc, New IO.FileStream(rf + "pdf", IO.FileMode.Create))
            Catch ex As Exception
                e.Result = ex.Message
                Exit Sub
            End Try
            pw.PdfVersion = PdfWriter.VERSION_1_7
            dc.AddTitle("Raport " + title)
            dc.AddCreator("IxveBex")
            ' The page-event handler is attached before Open, so it is active from the first page.
            Dim ped As New proces.pdfevents
            pw.PageEvent = ped
            dc.Open()

            ' Registering the Windows font folder lets FontFactory resolve "Arial" by name. The
            ' Identity-H encoding keeps Romanian diacritics such as ă and ț printable.
            iTextSharp.text.FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") + "\Fonts")
            Dim titlefont As Font = FontFactory.GetFont("Arial", "Identity-H", 12)
            ' Style value 1 is iTextSharp's bold flag. It is used for the header cells and the
            ' totals row.
            Dim boldFont As Font = FontFactory.GetFont("Arial", "Identity-H", 9, 1)
            Dim headFont As Font = FontFactory.GetFont("Arial", "Identity-H", 8)
            Dim subtitleFont As Font = FontFactory.GetFont("Arial", "Identity-H", 6, 0, New BaseColor(Drawing.Color.Gray))
            Dim par As New Paragraph("Raport " + title, titlefont)
            par.Alignment = Element.ALIGN_CENTER
            dc.Add(par)
            Dim par3 As New Paragraph("BelriLix . " + Date.Now.ToString("dd.MM.yyyy HH:mm"), subtitleFont)
            par3.Alignment = Element.ALIGN_CENTER
            dc.Add(par3)
            ' The column count and relative widths come from the arrays built above. HeaderRows =
            ' 1 makes the first row repeat at the top of every page the table spans.
            Dim pt As New PdfPTable(widths.Length)
            pt.HeaderRows = 1
            pt.SetWidths(widths)
            pt.WidthPercentage = 100.0F
            pt.DefaultCell.BorderColor = New BaseColor(System.Drawing.Color.Black)
            pt.DefaultCell.Padding = 5
            Dim i As Integer
            For i = 0 To heads.Length - 1
                Dim pc As New PdfPCell(New Phrase(heads(i), boldFont))
                pc.VerticalAlignment = Element.ALIGN_MIDDLE
                pc.MinimumHeight = 20
                pt.AddCell(pc)
            Next
            ' The ro-RO culture formats the numbers below, so 1234.5 prints as 1.234,50.
            Dim ri As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("ro-RO")
            ' totals starts with no elements. When rows exist it is resized to the first row's
            ' length, which matches every row because each one was sized from colead.
            Dim totals(-1) As Double
            Dim haveTotals As Boolean = False
            If pp.Count > 0 Then
                ReDim totals(pp(0).Length - 1)
            End If
            For Each po As Object() In pp
                For j = 0 To po.Length - 1
                    Dim pv As Object = po(j)
                    Dim t As String = ""
                    Dim a As Integer = 0
                    ' Cell text depends on the runtime type: DateTime values are formatted,
                    ' Decimal values are formatted and totalled, and everything else is turned
                    ' into a string.
                    If TypeOf pv Is DateTime Then
                        Dim dv As DateTime = pv
                        ' The long date-and-time format is used for "Data" columns only in the
                        ' EMS, ETS and LGS reports, and for the Descărcat, Solicitat, Inițiată and
                        ' Finalizată columns in every report. For example, a "Data" column in ETS
                        ' prints 05.03.2024 14:20, while the same header in DEC prints only
                        ' 05.03.2024.
                        If ((heads(j).Contains("Data") AndAlso Array.IndexOf(New String() {"EMS", "ETS", "LGS"}, tip) >= 0) Or heads(j).Contains("Descărcat") Or heads(j).Contains("Solicitat") Or heads(j).Contains("Inițiată") Or heads(j).Contains("Finalizată")) Then
                            t = dv.ToString("dd.MM.yyyy HH:mm")
                        Else
                            t = dv.ToString("dd.MM.yyyy")
                        End If
                    ElseIf (TypeOf pv Is Decimal) Then
                        Dim dv As Decimal = pv
                        t = dv.ToString("#,##0.00", ri)
                        totals(j) += dv
                        a = Element.ALIGN_RIGHT
                        haveTotals = True
                    Else
                        t = pv.ToString
                    End If
                    ' a stays 0 (left alignment) for everything except decimals.
                    Dim pc As New PdfPCell(New Phrase(t, headFont))
                    pc.VerticalAlignment = Element.ALIGN_MIDDLE
                    pc.HorizontalAlignment = a
                    pt.AddCell(pc)
                Next
            Next
            ' The totals row is added only if at least one Decimal cell appeared. It has one cell
            ' per column, so it fills a whole table row, and columns that summed to zero are left
            ' blank.
            If haveTotals Then
                For j = 0 To totals.Length - 1
                    Dim tt As String = If(totals(j) = 0, "", totals(j).ToString("#,##0.00", ri))
                    Dim pc As New PdfPCell(New Phrase(tt, boldFont))
                    pc.VerticalAlignment = Element.ALIGN_MIDDLE
                    pc.HorizontalAlignment = Element.ALIGN_RIGHT
                    pt.AddCell(pc)
                Next
            End If
            ' The spacing is set before the table is added so that the gap under the subtitle
            ' takes effect.
            pt.SpacingBefore = 15
            dc.Add(pt)
            ' The document is closed inside the Using block so the PDF is written out before the
            ' Excel stage begins.
            dc.Close()
        End Using
        ' The Excel file shares the base name rf with the PDF and differs only in its extension.
        Dim fi As New IO.FileInfo(rf + "xlsx")
        Using p As New OfficeOpenXml.ExcelPackage
            Dim ws As OfficeOpenXml.ExcelWorksheet = p.Workbook.Worksheets.Add("Sheet1")
            Dim rowstart As Integer = 1
            ' Headers go in row 1 and data rows start at row 2, since rowstart is incremented
            ' before each row is written.
            ws.Row(1).Height = 30
            For i = 0 To heads.Length - 1
                ' The Excel column width is the column's percentage times 1.5, so a column at 50
                ' percent gets width 75.
                ws.Column(i + 1).Width = widths(i) * 1.5
                ws.Cells(1, i + 1).Value = heads(i)
                ' A "Data" column first gets the current culture's short date pattern. The check
                ' below can replace it with a date-and-time format, using the same header rule as
                ' the PDF.
                If heads(i).Contains("Data") Then
                    ws.Column(i + 1).Style.Numberformat.Format = Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                End If
                If ((heads(i).Contains("Data") AndAlso Array.IndexOf(New String() {"EMS", "ETS", "LGS"}, tip) >= 0) Or heads(i).Contains("Descărcat") Or heads(i).Contains("Solicitat") Or heads(i).Contains("Inițiată") Or heads(i).Contains("Finalizată")) Then
                    ws.Column(i + 1).Style.Numberformat.Format = "dd.MM.yyyy hh:mm"
                End If
                ' Headers containing "Sumă" get a two-decimal thousands format, and they are the
                ' same columns that get a Sum total further down.
                If heads(i).Contains("Sumă") Then
                    ws.Column(i + 1).Style.Numberformat.Format = "#,##0.00"
                End If
            Next
            For Each po As Object() In pp
                rowstart += 1
                For i = 0 To po.Length - 1
                    ' Raw values are written, not the PDF strings, so dates and numbers stay typed
                    ' in Excel and the column formats apply to them.
                    ws.Cells(rowstart, i + 1).Value = po(i)
                Next
            Next
            ' The range reaches at least row 2, so the table still covers a header row plus one
            ' row when pp is empty.
            Using excelRng As OfficeOpenXml.ExcelRange = ws.Cells(ws.Dimension.Start.Row, ws.Dimension.Start.Column, Math.Max(2, ws.Dimension.End.Row), ws.Dimension.End.Column)
                excelRng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center
                ' The range becomes a styled Excel table named "tbl", with filter buttons and a
                ' totals row.
                Dim et As OfficeOpenXml.Table.ExcelTable = ws.Tables.Add(excelRng, "tbl")
                et.TableStyle = OfficeOpenXml.Table.TableStyles.Light14
                et.ShowFilter = True
                et.ShowTotal = True
                ' The totals row labels the first column and counts entries in the second, so the
                ' code assumes the report has at least two columns.
                et.Columns(0).TotalsRowLabel = "Total"
                et.Columns(1).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Count
                ' Every "Sumă" column gets a Sum in the totals row, which takes the place of the
                ' PDF's computed totals.
                For i = 0 To heads.Length - 1
                    If heads(i).Contains("Sumă") Then
                        et.Columns(i).TotalsRowFunction = OfficeOpenXml.Table.RowFunctions.Sum
                    End If
                Next
            End Using
            ' xlsxfit is called with the package and the report title before saving, so whatever
            ' it changes is included in the saved file.
            c.xlsxfit(p, "Raport " + title)
            ' A failed save leaves its message in e.Result. The PDF was already written by this
            ' point, so only the Excel output is lost.
            Try
                p.SaveAs(fi)
            Catch ex As Exception
                ' A save error is recorded in the result; the Excel file is then not opened.
                e.Result = ex.Message
            End Try
        End Using
        ' format chooses which file gets opened. The PDF opens even after an Excel save error,
        ' while the Excel file opens only if e.Result is still Nothing.
        If e.Result Is Nothing OrElse format <> "xlsx" Then Process.Start(rf + format)
        ' The final progress call reports 100 with a completion caption, in the same two-element
        ' shape as the first call.
        bgw.ReportProgress(100, {0, "Gata"})
    End Sub

End Class
