' Polls for receipts of submitted declarations on the background worker. It loads up to 100 due
' records in state 5, downloads each receipt PDF by recip_id, and stores it in GridFS. It then
' analyses, saves, optionally exports and prints the record. Print choices come from per-cui
' settings loaded once from "cf" before the loop. A failed download moves time_start forward and
' saves the error text, leaving the record in state 5 for a later run.
Imports System.ComponentModel
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports System.Security.Cryptography
Imports System.Web
Imports System.IO
Partial Public Class proces

    Private Sub bgt_recipisa()
        bgt.ReportProgress(0, New Object() {0, "Obține recipise"})
        Dim mcol As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        ' Only records whose time_start is not in the future are due; postponed records drop out
        ' until their new time_start passes.
        Dim mlst As List(Of oDe) = mcol.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Lte("time_start", DateTime.Now.ToUniversalTime), Builders(Of oDe).Filter.Eq("stare_tip", 5))).Limit(100).ToList
        If mlst.Count > 0 Then
            Dim dcol As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
            ' Keyed by the cf _id, but looked up later with the record's cui.
            Dim dcfs As New Dictionary(Of Long, oCf)
            For Each ocf As oCf In dcol.Find(Builders(Of oCf).Filter.In(Of String)("prts", {"DECLARATIE", "RECIPISA"})).ToList
                dcfs.Add(ocf._id, ocf)
            Next

            For Each mde1 As oDe In mlst
                If mde1.time_init = Nothing Then mde1.time_init = DateTime.Now
                ' A record already marked with this status text skips the download and goes
                ' straight to final processing.
                Dim printfinal As Boolean = mde1.stare_text = "Recipisă descărcată din SPV"
                If Not printfinal Then
                    Dim apsp As New accesswebpage With {
                        .url = stareroot & "StareD112/ObtineRecipisa?numefisier=" & mde1.recip_id & ".pdf",
                            .metoda = "GET"
                        }
                    If apsp.go Then
                        ' A response of 100 bytes or fewer is treated as an empty file, not as a
                        ' receipt.
                        If apsp.bytearray.Length > 100 Then
                            tts.Add("dd", mde1.time_init)
                            Dim bucket As New GridFS.GridFSBucket(db)

                            ' Delete failures are ignored, and the id is reset first, so a failed
                            ' upload below cannot leave a link to the deleted file.
                            If mde1.file_recip <> Object0 Then
                                Try
                                    bucket.Delete(mde1.file_recip)
                                Catch ex As Exception

                                End Try
                                mde1.file_recip = Object0
                            End If
                            Try
                                Using fs As New MemoryStream(apsp.bytearray)
                                    mde1.file_recip = bucket.UploadFromStream(mde1._id.ToString & "_recip.pdf", fs)
                                    fs.Close()
                                End Using
                                printfinal = True
                            Catch ex As Exception
                                apsp.err = ex.Message
                            End Try
                        Else
                            apsp.err = "Serverul ANAF a returnat un fișier vid"
                        End If
                    Else
                        apsp.err = "Server ANAF: " & apsp.err
                    End If
                    ' Any error from the request, the size check or the upload ends up here; the
                    ' record is saved with its new time_start and is not processed further this
                    ' run.
                    If apsp.err <> "" Then
                        tts.Add("dd", False)
                        mde1.time_start = addDelay(mde1.time_init, 1)
                        mde1.stare_text = "Așteptare recipisă amânată (" & apsp.err & ")"
                        mcol.ReplaceOne(Builders(Of oDe).Filter.Eq("_id", mde1._id), mde1)
                    End If
                End If

                If printfinal Then
                    analyse_de(mde1)

                    ' Saved after analyse_de so the state it sets is stored before export and
                    ' printing.
                    mcol.ReplaceOne(Builders(Of oDe).Filter.Eq("_id", mde1._id), mde1)
                    If mySet.autoexpf AndAlso (mde1.stare_tip = 20 Or mde1.stare_tip = 21) Then
                        export_de(mde1, Nothing, "")
                    End If
                    If dcfs.ContainsKey(mde1.cui) AndAlso dcfs.Item(mde1.cui).prts.Contains("DECLARATIE") Then
                        print_decl(mde1)
                    End If
                    If dcfs.ContainsKey(mde1.cui) AndAlso dcfs.Item(mde1.cui).prts.Contains("RECIPISA") Then
                        print_recip(mde1)
                    End If
                End If

                ' Checked only after a record is finished, so cancelling never leaves one half
                ' processed.
                If bgt.CancellationPending Then
                    Exit For
                End If
            Next
        End If
    End Sub

End Class
