' Polls pending invoice records for their answer archive and files it. bgt_faraspuns picks records
' in state 5 whose time_start has passed, downloads the archive by mesaj_id, stores it in GridFS
' and runs analyse_fa, then may export and print it. A JSON reply or a failure either ends the
' record in state 32 or moves time_start later for another pass. Each record is written back
' before the loop checks for cancellation.
Imports IO = System.IO
Imports ixvebex.proces
Imports System.IO.Compression
Imports MimeKit
Imports MailKit
Imports System.Net.Mail
Imports MongoDB.Driver

Partial Public Class proces

    Private Sub bgt_faraspuns()
        bgt.ReportProgress(0, {0, "Răspuns facturi"})
        Dim fc = db.GetCollection(Of oFa)("fa")
        ' Only records in state 5 whose scheduled time has come are taken, at most limoauth per
        ' pass.
        Dim lstFa = fc.Find(Builders(Of oFa).Filter.And(Builders(Of oFa).Filter.Lte("time_start", Date.Now.ToUniversalTime), Builders(Of oFa).Filter.Eq("stare_tip", 5))).Limit(limoauth).ToList
        If lstFa.Count > 0 Then
            Dim fcCom = db.GetCollection(Of oCf)("cf")
            Dim dctCf As New Dictionary(Of Long, oCf)
            ' Print settings are keyed by _id, which is matched against the invoice cui below.
            ' Only settings that name one of the two print categories are loaded.
            Dim lstCf = fcCom.Find(Builders(Of oCf).Filter.In("prts", {"FACTURI PRIMITE", "FACTURI TRIMISE"})).ToList
            For Each rCf In lstCf
                dctCf.Add(rCf._id, rCf)
            Next
            For Each rFa In lstFa
                ' The certificate is chosen by the invoice cui before the request. When spike()
                ' returns True the record is left untouched for this pass.
                SetCurrentCertByCUI(rFa.cui)
                If Not spike() Then
                    Dim err As String = ""
                    ' time_init is set only on the first attempt, so the retry delay below is
                    ' counted from that first attempt.
                    If rFa.time_init = Nothing Then
                        rFa.time_init = Date.Now
                    End If
                    Dim req As New accesswebpage With {.metoda = "GET", .savecookies = False, .url = efroot & "descarcare?id=" & rFa.mesaj_id}
                    If Not req.go() Then
                        err += req.err
                    End If
                    ' A JSON object reply carries an error instead of an archive. Messages with
                    ' 'eroare tehnica' or 'facut deja' are retried. Any other message ends the
                    ' record in state 32, which skips the download branch but still reaches the
                    ' final save and the branch that records time_init.
                    If err = "" AndAlso (req.raspuns.StartsWith("{") And req.raspuns.EndsWith("}")) Then
                        Dim strjson As String = errfromjson(req.raspuns)
                        If strjson.Contains("eroare tehnica") Or strjson.Contains("facut deja") Then
                            err = strjson
                        Else
                            rFa.stare_text = "Obținerea răspunsului a eșuat: " & strjson
                            rFa.stare_tip = 32
                        End If
                    End If
                    If err = "" AndAlso rFa.stare_tip = 5 Then
                        If req.bytearray.Length > 0 Then
                            Try
                                Using memzip As New IO.MemoryStream(req.bytearray)
                                    Dim fBucket = New MongoDB.Driver.GridFS.GridFSBucket(db)
                                    ' The old archive is deleted once the new one is stored, so
                                    ' only one stays linked to the record.
                                    Dim oldZip = rFa.file_ZIP
                                    rFa.file_ZIP = fBucket.UploadFromStream(rFa._id.ToString & "_rasp.zip", memzip)
                                    If oldZip <> Object0 Then
                                        fBucket.Delete(oldZip)
                                    End If
                                    rFa.nou = True
                                    memzip.Close()
                                End Using
                                analyse_fa(rFa)
                                fc.ReplaceOne(Builders(Of oFa).Filter.Eq("_id", rFa._id), rFa)
                                ' Auto export runs only when the setting is on and analyse_fa has
                                ' moved the record to state 20.
                                If mySet.autoexpf AndAlso rFa.stare_tip = 20 Then
                                    export_fa(rFa, Nothing, "")
                                End If
                                If dctCf.ContainsKey(rFa.cui) Then
                                    ' Printing needs the settings for this cui to list the
                                    ' category that matches tip: P needs received invoices, T
                                    ' needs sent ones.
                                    If (dctCf(rFa.cui).prts.Contains("FACTURI PRIMITE") AndAlso rFa.tip = "P") Or (dctCf(rFa.cui).prts.Contains("FACTURI TRIMISE") AndAlso rFa.tip = "T") Then
                                        print_factura(rFa)
                                    End If
                                End If
                            Catch ex As Exception
                                ' A failure in storing, analysis, export or printing becomes a
                                ' retry. By then the GridFS upload may already have replaced
                                ' file_ZIP on the record.
                                err = ex.Message
                            End Try
                        Else
                            err = "nu a returnat un fișier"
                        End If
                    End If
                    If err <> "" Then
                        'ceva nu merge , masuram prin request messages count
                        tts.Add("fd", False)
                        ' Retries are rescheduled from time_init through addDelay. 'facut deja'
                        ' overrides this with midnight of the next local day.
                        rFa.time_start = addDelay(rFa.time_init, 1)
                        If err.Contains("facut deja") Then
                            rFa.time_start = Date.Today.AddDays(1)
                        End If
                        rFa.stare_text = "Așteptare răspuns amânată (" & errfromjson(err) & ")"
                    Else
                        tts.Add("fd", rFa.time_init)
                    End If
                    fc.ReplaceOne(Builders(Of oFa).Filter.Eq("_id", rFa._id), rFa)
                End If
                ' Cancellation is checked only after the current record has been handled and
                ' saved.
                If bgt.CancellationPending Then Exit Sub
            Next
        End If
    End Sub


End Class
