' Runs one pass of a background job that signs queued declarations. It reads up to 100 documents
' from the MongoDB "de" collection that are due and in state 1. For each one it selects the
' certificate for the item's CUI, copies the stored file from GridFS into a temporary folder and
' signs it. A "SIGN" item is signed directly with iText. Other types first go through the external
' DUKIntegrator Java tool, and the PDF it produces is then signed. Each queue document is then
' replaced with its new state, or deleted when the result message starts with "»", and progress is
' reported through bgt after every item.
Imports IO = System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text.pdf.security
Imports System.Net.Mail
Imports MimeKit
Imports System.ComponentModel
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Zip
Imports SharpCompress.Common
Imports Org.BouncyCastle.Security.Certificates
Imports System.Web.Script.Serialization
Imports System.Threading
Imports System.Xml.Serialization

Partial Public Class proces
    ''' <summary>
    ''' Declaration types that are always sent to manual signing, even when a matching DUKIntegrator
    ''' jar exists.
    ''' </summary>
    Public dukex As List(Of String)

    ''' <summary>
    ''' CRON pentru semnare declarații, dacă este cazul, în baza setari
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub bgt_semnare()
        bgt.ReportProgress(0, New Object() {0, "Semnare declarații"})
        Dim collection = db.GetCollection(Of oDe)("de")
        ' Only items whose time_start is due (compared in UTC) and whose stare_tip is 1 are taken,
        ' at most 100 per pass. Any others are left for later passes.
        Dim items = collection.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Lte(Of Date)("time_start", Date.Now.ToUniversalTime), Builders(Of oDe).Filter.Eq(Of Integer)("stare_tip", 1))).Limit(100).ToList
        Dim nr As Integer = 0
        For Each item In items
            ' An empty result means the certificate was selected. Any other text is the error that
            ' ends up in stare_text.
            Dim mesaj As String = SetCurrentCertByCUI(item.cui)

            If mesaj = "" Then 'am setat certificatul (avem parola)
                'salvez fisierele pe disk
                Dim folder As String = AppData & "temp\" & item._id.ToString & "\"
                Dim filen As String = item.tip & "_" & item.cui & "_" & item.luna
                Dim exten As String = ".pdf"
                folder_clear(folder, Date.MinValue)
                Dim bucket As New GridFSBucket(db)
                Try 'salvez fișierul pt semnare
                    ' Source priority: the stored PDF for every type except D107, then the XML,
                    ' then the ZIP. A D107 item with an XML file therefore signs the XML.
                    If item.file_PDF <> Object0 AndAlso item.tip <> "D107" Then 'PDF
                        Using stream = New FileStream(folder & filen & exten, FileMode.Create, FileAccess.Write)
                            bucket.DownloadToStream(item.file_PDF, stream)
                            stream.Close()
                        End Using
                    ElseIf item.file_XML <> Object0 Then 'XML
                        exten = ".xml"
                        Using stream = New FileStream(folder & filen & exten, FileMode.Create, FileAccess.Write)
                            bucket.DownloadToStream(item.file_XML, stream)
                            stream.Close()
                        End Using
                    ElseIf item.file_ZIP <> Object0 Then 'ZIP pentru D107
                        exten = ".zip"
                        Using dst = New MemoryStream
                            bucket.DownloadToStream(item.file_ZIP, dst) 'descarc in memory pt ca urmeaza decomp
                            Using archive = ZipArchive.Open(dst)
                                Dim folderFull As String = IO.Path.GetFullPath(folder)
                                For Each entry In archive.Entries
                                    ' Each entry is resolved to an absolute path and must stay
                                    ' inside the item folder. A key such as "..\x.pdf" throws, and
                                    ' the Catch below turns that into the failure message.
                                    Dim target As String = IO.Path.GetFullPath(IO.Path.Combine(folder, entry.Key))
                                    If Not target.StartsWith(folderFull, StringComparison.OrdinalIgnoreCase) Then
                                        Throw New IOException("Cale invalidă în arhivă: " & entry.Key)
                                    End If
                                    Dim src = entry.OpenEntryStream
                                    Dim ifile = New FileStream(target, FileMode.Create, FileAccess.Write)
                                    src.CopyTo(ifile)
                                    ifile.Close()
                                    src.Close()
                                Next
                            End Using
                            ' After extraction, item.soft names the file to sign. For example,
                            ' "decl.pdf" gives filen "decl" and exten ".pdf".
                            filen = IO.Path.GetFileNameWithoutExtension(item.soft)
                            exten = IO.Path.GetExtension(item.soft)
                            dst.Close()
                        End Using
                    Else
                        mesaj = "Niciun fișier în baza de date"
                    End If
                Catch ex As Exception
                    mesaj = ex.Message
                End Try

                ' Forward-slash form of the folder, used when building the Java command line.
                Dim folderj = folder.Replace("\", "/")
                If item.tip = "SIGN" Then 'semnez pdf cu DIGISIGN
                    ' Looks up the signing token by the serial number of the certificate that
                    ' SetCurrentCertByCUI made current.
                    Dim myTkn As oTkn = myTokens(myCerts(myCurrentCert).sn)
                    Dim rect As Rectangle = Nothing
                    Dim rectx(4) As Integer 'suport semnare pdf-alte tipuri
                    If item.soft <> "" Then
                        ' For "SIGN" items, soft may hold "page,x_start,y_start,x_stop,y_stop".
                        ' For example, "1,100,100,300,150" places the box on page 1. A page of 0
                        ' leaves rect as Nothing.
                        Dim coor As String() = item.soft.Split(",")
                        If coor.Length = 5 Then
                            For coords = 0 To 4
                                rectx(coords) = Integer.Parse(coor(coords))
                            Next 'page_number, x_start,y_start,x_stop,y_stop
                            If rectx(0) > 0 Then rect = New Rectangle(CSng(coor(1)), CSng(coor(2)), CSng(coor(3)), CSng(coor(4))) 'x_start,y_start,x_stop,y_stop
                        End If
                    End If
                    Try
                        Dim stream As FileStream = New FileStream(folder & "s.pdf", FileMode.Create)
                        Dim reader As New PdfReader(folder & filen & exten)
                        Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, stream, Nothing)
                        Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance
                        ' The first empty signature field in the document wins. Otherwise the
                        ' rectangle from soft is used. With neither, no visible signature is set
                        ' and iText produces an invisible one.
                        Dim usieparafa As List(Of String) = reader.AcroFields.GetBlankSignatureNames
                        If usieparafa.Count > 0 Then
                            appearance.SetVisibleSignature(usieparafa(0))
                        ElseIf Not IsNothing(rect) Then
                            appearance.SetVisibleSignature(rect, rectx(0), "Signature1")
                        End If
                        appearance.Acro6Layers = False
                        appearance.Render = PdfSignatureAppearance.SignatureRender.Description
                        ' Detached CMS signature with no CRL, OCSP or timestamp client. An
                        ' estimated size of 0 lets iText choose the reserved space.
                        MakeSignature.SignDetached(appearance, myTkn.externalSignature, myTkn.chain, Nothing, Nothing, Nothing, 0, CryptoStandard.CMS)

                        stamper.Close()
                        reader.Close()
                    Catch ex As Exception
                        mesaj = ex.Message
                    End Try


                    If mesaj = "" Then 'fara eroare
                        ' The signed file replaces any earlier one of the same name in the output
                        ' folder, and the unsigned PDF is removed from GridFS. The "»" prefix
                        ' makes the loop delete the queue document instead of updating it.
                        Dim stampost = outfolder(True)
                        Dim stamped = stampost & item.filename & "-semnat.pdf"
                        Try
                            If File.Exists(stamped) Then File.Delete(stamped)
                            File.Move(folder & "s.pdf", stamped)
                            If item.file_PDF <> Object0 Then bucket.Delete(item.file_PDF)
                            mesaj = "»Semnat digital"
                        Catch ex As Exception
                            mesaj = ex.Message
                        End Try
                    End If
                ElseIf Not File.Exists(AppData & "dist\lib\" & item.tip & "Pdf.jar") Or dukex.Contains(item.tip) Then
                    mesaj = "Semnați manual în Adobe Reader! DUKIntegrator inexistent pentru acest tip de declarație"
                Else
                    Dim myTkn As oTkn = myTokens(myCerts(myCurrentCert).sn)
                    Dim reader As PdfReader = Nothing
                    Try
                        Dim pro As New ProcessStartInfo("java")
                        ' Arguments: -p, the declaration type, the input file, r.txt for the
                        ' tool's text result, "0 0", and p.pdf for the PDF it generates. All paths
                        ' are quoted.
                        pro.Arguments = "-jar " & Chr(34) & (AppData & "dist\DUKIntegrator.jar").Replace("\", "/") & Chr(34) &
                            " -p " & item.tip & " " & Chr(34) & folderj & filen & exten & Chr(34) & " " &
                            Chr(34) & folderj & "r.txt" & Chr(34) & " 0 0 " & Chr(34) & folderj & "p.pdf" & Chr(34)
                        pro.WindowStyle = ProcessWindowStyle.Hidden
                        Dim prSign As Process = System.Diagnostics.Process.Start(pro)
                        ' The default wait is 10 seconds. D406 gets 30 minutes and writes a status
                        ' text at once so the long run is visible. D394 gets 1 minute.
                        Dim timeout As Date = Date.Now.AddSeconds(10)
                        mesaj = ""
                        Select Case item.tip
                            Case "D406"
                                timeout = Date.Now.AddMinutes(30)
                                collection.UpdateOne(Builders(Of oDe).Filter.Eq(Of ObjectId)("_id", item._id), Builders(Of oDe).Update.Set(Of String)("stare_text", "Semnarea a început la " & Date.Now.ToString("HH:mm") & " și va dura câteva minute"))
                            Case "D394"
                                timeout = Date.Now.AddMinutes(1)
                        End Select
                        ' Waits until the tool writes either output or the timeout passes.
                        While Not File.Exists(folder & "r.txt") AndAlso Not File.Exists(folder & "p.pdf") AndAlso Date.Now < timeout
                            Thread.Sleep(100)
                        End While

                        ' r.txt can appear before p.pdf, so p.pdf gets a further 10 seconds.
                        Dim tmo As Date = Date.Now.AddSeconds(10)
                        While Not File.Exists(folder & "p.pdf") AndAlso Date.Now < tmo
                            Thread.Sleep(100)
                        End While
                        If File.Exists(folder & "p.pdf") Then 'daca am PDF,il semnez
                            ' "ok" serves as the success sentinel. Opening is retried every 100 ms
                            ' until the reader is created or the main timeout passes.
                            Do 'gestionare ocazionala eroare XREF intermit,probabil overlock cu DUKIntegrator
                                mesaj = "ok"
                                Try
                                    reader = New PdfReader(folder & "p.pdf")
                                Catch ex As Exception
                                    mesaj = ex.Message
                                End Try
                                Thread.Sleep(100)
                            Loop Until mesaj = "ok" Or Date.Now > timeout
                        ElseIf File.Exists(folder & "r.txt") Then
                            ' Read errors are ignored and the read is retried until r.txt has text
                            ' or the timeout passes. Its text becomes the error message.
                            Do
                                Try
                                    mesaj = File.ReadAllText(folder & "r.txt")
                                Catch ex As Exception
                                End Try
                                If mesaj = "" Then Thread.Sleep(100)
                            Loop Until mesaj <> "" Or Date.Now > timeout
                        End If 'captarea mesajului
                        ' The Java process is stopped whatever the outcome.
                        procstop(prSign)

                        If mesaj = "ok" Then
                            ' The PDF from DUKIntegrator is signed with a fixed box on page 1,
                            ' from (500,775) to (600,675).
                            Dim stream As FileStream = New FileStream(folder & "s.pdf", FileMode.Create)
                            Try
                            Dim stamper As PdfStamper = PdfStamper.CreateSignature(reader, stream, Nothing)
                            Dim appearance As PdfSignatureAppearance = stamper.SignatureAppearance
                            appearance.SetVisibleSignature(New Rectangle(500, 775, 600, 675), 1, "Signature1")
                            appearance.Reason = "Depunere declaratie"
                            appearance.Acro6Layers = False
                            appearance.Render = PdfSignatureAppearance.SignatureRender.Description
                            MakeSignature.SignDetached(appearance, myTkn.externalSignature, myTkn.chain, Nothing, Nothing, Nothing, 0, CryptoStandard.CMS)

                            stamper.Close()
                            Finally
                                stream.Close()
                            End Try
                            reader.Close()
                        End If

                        ' Neither output file gave a result within the waits.
                        If mesaj = "" Then
                            mesaj = "fără rezultat de la DUKIntegrator"
                        End If

                        If mesaj = "ok" Then
                            ' With savedit set and an XFA file present, the unsigned PDF is kept
                            ' as file_edit and any earlier edit copy is deleted. Otherwise the
                            ' unsigned PDF is deleted. The signed s.pdf is then uploaded as
                            ' "<id>_decl.pdf".
                            If mySet.savedit AndAlso item.file_XFA <> Object0 Then
                                If item.file_edit <> Object0 Then bucket.Delete(item.file_edit)
                                item.file_edit = item.file_PDF
                                item.file_PDF = Object0
                            End If
                            If item.file_PDF <> Object0 Then bucket.Delete(item.file_PDF)
                            Using stream = New FileStream(folder & "s.pdf", FileMode.Open, FileAccess.Read)
                                item.file_PDF = bucket.UploadFromStream(item._id.ToString & "_decl.pdf", stream)
                                stream.Close()
                            End Using
                            ' Resetting to empty routes the item into the success branch below.
                            mesaj = ""

                        End If
                    Catch ex As Exception
                        mesaj = ex.Message
                        ' This exception text is taken to mean that the java executable could not
                        ' be started.
                        If mesaj = "The system cannot find the file specified" Then mesaj = "Trebuie instalat Java"
                    Finally
                        If Not IsNothing(reader) Then reader.Close()
                    End Try

                End If

                ' On success the item gets a one-day window. It waits for verification in state 2
                ' when verifde is set, except for D406, which goes straight to decl_pregatire.
                If mesaj = "" Then 'niciun fel de eroare
                    item.time_start = Date.Now
                    item.time_stop = Date.Now.AddDays(1)
                    If mySet.verifde AndAlso item.tip <> "D406" Then
                        item.stare_tip = 2
                        item.stare_text = "Așteaptă verificarea"
                    Else
                        decl_pregatire(item)
                    End If
                ElseIf Not mesaj.StartsWith("»") Then 'eroare la semnare
                    item.time_start = Nothing
                    item.time_stop = Date.Now.AddDays(30)
                    item.stare_tip = 11
                    item.stare_text = "Semnarea a eșuat: " & mesaj
                End If
            Else 'eroare la setarea certificatului
                item.time_start = Nothing
                item.time_stop = Date.Now.AddDays(30)
                item.stare_tip = 11
                item.stare_text = "Semnarea a eșuat: " & mesaj
            End If
            ' The whole document is replaced, so every field changed on item above is written
            ' back.
            If mesaj.StartsWith("»") Then 'mesaj de semnare: stergere din coada
                collection.DeleteOne(Builders(Of oDe).Filter.Eq(Of ObjectId)("_id", item._id))
            Else 'actualizez coada
                collection.ReplaceOne(Builders(Of oDe).Filter.Eq(Of ObjectId)("_id", item._id), replacement:=item)
            End If

            nr = nr + 1
            ' Percentage of items done. For example, the 3rd of 4 items reports 75.
            bgt.ReportProgress(CInt(nr / items.Count * 100), New Object() {0, "Semnare declarații"})
            ' Cancellation is checked only after an item is finished and saved.
            If bgt.CancellationPending = True Then Exit For
        Next
        bgt.ReportProgress(100, New Object() {0, "Semnare declarații"})
    End Sub



End Class
