' Reads data out of PDFs stored in GridFS and creates records in the "pr" collection.
' neconcordante_xls opens a stored PDF and reads the first embedded .XLS attachment. Rows that
' match the caller's cui and period become oVtva entries in sr, and the source document is noted
' in nec. decl_pregatire sets a declaration's state: it is either queued for transmission, or, for
' an A4200 with no active matching vector, its rz records are flagged. The print_* methods build
' an oPr that points at a GridFS file; some first upload a stamped or rendered copy and mark it
' delete, and getamefname supplies the device name for the stamp. get_stare_page keeps the host in
' the shared stareroot field, and f150_go hands form data to a background worker.
Imports IO = System.IO
Imports System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports MimeKit
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Net.Pop3
Imports MailKit.Net.Imap
Imports MailKit.Security
Imports ExcelLibrary.SpreadSheet
Imports ExcelLibrary
Imports System.ComponentModel

Partial Public Class proces
    ''' <summary>
    ''' The XLS sheet is expected to have data from row index 2 onward. A row is used only if column
    ''' 0 is non-empty, column 4 equals mySp.cui, column 14 is "DA", and its period equals luna (or
    ''' luna is empty). sr and nec are appended to, not reset, so one pair can gather results from
    ''' several oSp documents.
    ''' </summary>
    Public Sub neconcordante_xls(ByVal mySp As oSp, ByVal luna As String, ByRef sr As List(Of oVtva), ByRef nec As String, Optional all As Boolean = True)
        Dim gridFS As New GridFSBucket(db)
        Dim ms As New IO.MemoryStream
        gridFS.DownloadToStream(mySp.file_PDF, ms)
        Dim reader = New PdfReader(ms.ToArray)
        ms.Close()
        Dim catalog = reader.Catalog
        Dim names = catalog.GetAsDict(PdfName.NAMES)
        If names IsNot Nothing Then
            Dim embeddedFiles = names.GetAsDict(PdfName.EMBEDDEDFILES)
            If embeddedFiles IsNot Nothing Then
                Dim fileArray As PdfArray = embeddedFiles.GetAsArray(PdfName.NAMES)
                If Not IsNothing(fileArray) Then
                    ' The EmbeddedFiles Names array alternates name strings and file-spec
                    ' dictionaries, so stepping by 2 and reading fs + 1 visits each spec. For a
                    ' size-4 array, fs is 0 and 2, and the specs read are at 1 and 3.
                    For fs = 0 To fileArray.Size - 1 Step 2
                        Dim fileSpec As PdfDictionary = fileArray.GetAsDict(fs + 1)
                        ' The Unicode name (UF) is preferred; the plain F name is used when UF is
                        ' absent.
                        Dim fname As PdfString = fileSpec.GetAsString(PdfName.UF)
                        If IsNothing(fname) Then fname = fileSpec.GetAsString(PdfName.F)
                        If Not IsNothing(fname) AndAlso fname.ToString.ToUpper.EndsWith(".XLS") Then
                            Dim refs As PdfDictionary = fileSpec.GetAsDict(PdfName.EF)
                            ' Caveat: always check for nulls
                            Dim embeddedFile As PRStream = DirectCast(PdfReader.GetPdfObject(refs.GetAsIndirectObject(PdfName.UF)), PRStream)
                            ' The stream under the UF key is tried first, then the one under F,
                            ' matching how the name was chosen.
                            If IsNothing(embeddedFile) Then
                                embeddedFile = DirectCast(PdfReader.GetPdfObject(refs.GetAsIndirectObject(PdfName.F)), PRStream)
                            End If
                            Dim tgt As Byte() = PdfReader.GetStreamBytes(embeddedFile)
                            ms = New IO.MemoryStream(tgt)

                            Dim workbook = New ExcelLibrary.SpreadSheet.Workbook()
                            Dim worksheet As ExcelLibrary.SpreadSheet.Worksheet = Workbook.Load(ms).Worksheets(0)

                            For i As Integer = 2 To worksheet.Cells.LastRowIndex
                                If worksheet.Cells(i, 0).Value.ToString <> "" Then
                                    ' The period is column 1's value, a dot, then column 2 with
                                    ' its first character dropped and padded to two digits. For
                                    ' example, a column 2 value of "L7" becomes "07". This gives
                                    ' the same "xxxx.MM" shape that luna is compared against.
                                    Dim la = worksheet.Cells(i, 1).Value & "." & worksheet.Cells(i, 2).Value.ToString.Substring(1).PadLeft(2, "0")
                                    ' An empty luna accepts every period. Otherwise the built
                                    ' period must equal luna exactly.
                                    If worksheet.Cells(i, 4).Value = mySp.cui AndAlso
                                        (luna = "" Or la = luna) AndAlso
                                        worksheet.Cells(i, 14).Value = "DA" Then
                                        Dim aux As New oVtva
                                        aux.tip = worksheet.Cells(i, 6).Value.ToString
                                        aux.cota = worksheet.Cells(i, 7).Value.ToString
                                        aux.cui = worksheet.Cells(i, 10).Value.ToString
                                        aux.firma = worksheet.Cells(i, 11).Value.ToString
                                        aux.luna = la
                                        aux.baza_f = worksheet.Cells(i, 18).Value.ToString
                                        aux.baza_p = worksheet.Cells(i, 20).Value.ToString
                                        ' Each base falls back to the adjacent column when the
                                        ' preferred one is empty: baza_f uses 18 then 17, and
                                        ' baza_p uses 20 then 19.
                                        If aux.baza_f = "" Then aux.baza_f = worksheet.Cells(i, 17).Value.ToString
                                        If aux.baza_p = "" Then aux.baza_p = worksheet.Cells(i, 19).Value.ToString
                                        Dim baza_spv = worksheet.Cells(i, 21).Value.ToString
                                        Dim tva_spv = worksheet.Cells(i, 26).Value.ToString
                                        ' msg collects semicolon-separated notes. There is one
                                        ' note for each non-zero SPV value and one for each flag
                                        ' column (27, 28, 29, 31, 33, 35) holding "DA".
                                        If baza_spv <> "0" AndAlso baza_spv <> "" Then aux.msg += " bază SPV (" & baza_spv & ");"
                                        If tva_spv <> "0" AndAlso tva_spv <> "" Then aux.msg += " TVA SPV (" & tva_spv & ");"

                                        If worksheet.Cells(i, 27).Value.ToString = "DA"
                                            aux.msg += " cod firmă invalid/nealocat;"
                                        End if
                                        If worksheet.Cells(i, 28).Value.ToString = "DA"
                                            aux.msg += " cod partener invalid/nealocat;"
                                        End if
                                        If worksheet.Cells(i, 29).Value.ToString = "DA"
                                            aux.msg += " cod firmă radiat;"
                                        End if
                                        If worksheet.Cells(i, 31).Value.ToString = "DA"
                                            aux.msg += " cod partener radiat;"
                                        End if
                                        If worksheet.Cells(i, 33).Value.ToString = "DA"
                                            aux.msg += " cod firmă inactiv;"
                                        End if
                                        If worksheet.Cells(i, 35).Value.ToString = "DA"
                                            aux.msg += " cod partener inactiv;"
                                        End if

                                        ' When all is False, only rows that produced at least one
                                        ' note are kept; when True, every matching row is kept.
                                        If all or aux.msg <> "" then sr.Add(aux)
                                        ' The source id and date are recorded once per document,
                                        ' even if no row from it was added to sr. The IndexOf
                                        ' check prevents duplicates when several rows match.
                                        If nec.IndexOf(mySp._id.ToString) = -1 Then nec += mySp._id.ToString & " / " & mySp.data.ToString("yyyy-MM-dd") & " "
                                    End If
                                End If
                            Next
                            ' Only the first .XLS attachment is read; any later attachments are
                            ' ignored.
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        reader.Close()
    End Sub
    ''' <summary>
    ''' luna is the current period in "yyyy.MM" form. Because that format is fixed-width, plain
    ''' string comparison with luna_start and luna_stop orders periods correctly. An empty luna_stop
    ''' means the vector has no end.
    ''' </summary>
    Public Sub decl_pregatire(ByRef myDe As oDe)
        Dim luna As String = Date.Now.ToString("yyyy.MM")
        Dim isA4200 As Boolean = False
        Dim p4070 As Boolean = False
        If myDe.tip = "A4200" Then
            isA4200 = True
            Dim cf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", myDe.cui)).FirstOrDefault
            If Not IsNothing(cf) Then
                For Each vect As oVect In cf.vector
                    ' p4070 becomes True if any vector has cat 0, is not nec, has obe equal to the
                    ' first 10 characters of amef, and is active this month.
                    If vect.cat = 0 AndAlso
                    Not vect.nec AndAlso
                    vect.obe = myDe.amef.Substring(0, 10) AndAlso
                    vect.luna_start <= luna AndAlso
                    (vect.luna_stop >= luna Or vect.luna_stop = "") Then
                        p4070 = True
                    End If
                Next
            End If
        End If
        ' Three cases go to state 3 and get a transmission window: non-A4200 declarations, A4200
        ' declarations with an active vector, and declarations already in state 19. An A4200
        ' without an active vector instead goes to state 19, and its rz records are flagged.
        If Not isA4200 Or (isA4200 And p4070) Or myDe.stare_tip = 19 Then
            If mySet.delayuz Then
                ' With delayuz set, the window starts at the date ultimazi returns for this type
                ' and lasts one day. Otherwise it runs from now until the same time tomorrow.
                myDe.time_start = ultimazi(Date.Today, myDe.tip)
                myDe.time_stop = myDe.time_start.AddDays(1)         'aceasta sa apara in clienti ca taxa in asteptare
            Else
                myDe.time_start = Date.Now   'devreme: facem full pe stanga
                myDe.time_stop = Date.Now.AddDays(1)
            End If
            myDe.stare_tip = 3
            myDe.stare_text = "Așteaptă transmiterea"
        Else
            ' amef is read by position: characters 0–9 are nui, 11–14 are the first zet, and 16–19
            ' are the last zet. For example, "1234567890 0005-0012" selects zet 5 through 12 for
            ' that nui. Every rz record of this cui in that range gets recip_id -1 and today's
            ' date.
            db.GetCollection(Of oRz)("rz").UpdateMany(
        Builders(Of oRz).Filter.And(
        Builders(Of oRz).Filter.Eq("cui", myDe.cui),
        Builders(Of oRz).Filter.Eq("nui", CLng(myDe.amef.Substring(0, 10))),
        Builders(Of oRz).Filter.Gte("zet", CInt(myDe.amef.Substring(11, 4))),
        Builders(Of oRz).Filter.Lte("zet", CInt(myDe.amef.Substring(16, 4)))),
        Builders(Of oRz).Update _
        .Set("recip_id", -1L) _
        .Set("recip_data", Date.Today))
            myDe.recip_id = -1
            myDe.stare_tip = 19
            myDe.stare_text = "AMEF conectat online"
        End If

    End Sub
    ''' <summary>
    ''' A result starting with "!" means the server rejected the request (response with HTML
    ''' removed) or the call failed (error text). On failure the host switches to the other one and
    ''' the call is retried once. The new host stays in stareroot for later calls.
    ''' </summary>
    Public Function get_stare_page(ByVal stringdata As String) As String
        Dim myAW As New accesswebpage
        myAW.url = stareroot & "StareD112/vizualizareStare.do"
        myAW.stringdata = stringdata
        If myAW.go Then
            If myAW.raspuns.Contains("Rejected") Then
                Return "!" & html_strip.Replace(myAW.raspuns, "")
            Else
                Return myAW.raspuns
            End If
        Else
            ' Any stareroot other than the first address switches to the first, so the two hosts
            ' alternate on each failure.
            If stareroot = "https://www.anaf.ro/" Then
                stareroot = "https://epatrim.anaf.ro/"
            Else
                stareroot = "https://www.anaf.ro/"
            End If
            myAW.url = stareroot & "StareD112/vizualizareStare.do"
            If myAW.go Then
                If myAW.raspuns.Contains("Rejected") Then Return "!" & html_strip.Replace(myAW.raspuns, "")
                Return myAW.raspuns
            Else
                Return "!" & myAW.err
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the nue of the first cat-0 vector whose obe equals nui, or "" when the cf record or
    ''' a matching vector is missing. Unlike decl_pregatire, it ignores nec and the active period.
    ''' </summary>
    Public Function getamefname(ByVal cui As Long, ByVal nui As String) As String
        Dim cf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", cui)).FirstOrDefault
        If Not IsNothing(cf) Then
            For Each vect As oVect In cf.vector
                If vect.cat = 0 AndAlso
                vect.obe = nui Then
                    Return vect.nue
                End If
            Next
        End If
        Return ""
    End Function
    ''' <summary>
    ''' A declaration with no PDF creates no record. Otherwise the record points at the stored PDF.
    ''' Only when firecip is set and a label exists is a stamped copy uploaded; the record then
    ''' points at that copy and is marked delete.
    ''' </summary>
    Public Sub print_decl(ByVal myDe As oDe)
        If myDe.file_PDF = Object0 Then Exit Sub
        Dim gridFS As New GridFSBucket(db)
        Dim pr = db.GetCollection(Of oPr)("pr")
        Dim fs As New IO.MemoryStream
        Dim ms As New IO.MemoryStream
        Dim aPr As New oPr With
                {._id = ObjectId.GenerateNewId,
                .file_PDF = myDe.file_PDF,
                .srv = myPrintOnSrv,
                .usn = myUsername}
        ' The label is built only for A4200. It is the company name (left out if it contains "?"),
        ' cut to 30 characters, plus " - " and the device name when one is found. A 45-character
        ' name keeps its first 30.
        Dim viitor As String = ""
        If myDe.tip = "A4200" Then
            If Not myDe.firma.Contains("?") Then viitor = myDe.firma
            If viitor.Length > 30 Then viitor = viitor.Substring(0, 30)
            If myDe.amef.Length >= 10 Then
                Dim num As String = getamefname(myDe.cui, myDe.amef.Substring(0, 10))
                If num <> "" Then
                    viitor += " - " & num
                End If
            End If
        End If
        If mySet.firecip AndAlso viitor <> "" Then
            gridFS.DownloadToStream(myDe.file_PDF, ms)
            Dim reader = New PdfReader(ms.ToArray)
            ' The final True opens the stamper in append mode, so the stamp is added as an
            ' incremental update instead of rewriting the original content.
            Using stamper As New PdfStamper(reader, fs, "\"c, True)
                ' The stamp area runs from x 180 to 400 and y 805 to 828 points, which is near the
                ' top of an A4 page (842 points high).
                Dim rect = New Rectangle(180, 805, 400, 828)
                Dim bf = BaseFont.CreateFont(Environment.GetEnvironmentVariable("windir") & "\Fonts\" & "arial.ttf", BaseFont.IDENTITY_H, False)
                Dim T As PdfTemplate = PdfTemplate.CreateTemplate(stamper.Writer, rect.Width, rect.Height)
                T.BeginText()
                T.SetFontAndSize(bf, 10)
                T.ShowTextAligned(PdfContentByte.ALIGN_LEFT, viitor, 10, 10, 0)
                T.EndText()
                Dim annot As PdfAnnotation = PdfAnnotation.CreateStamp(stamper.Writer, rect, "firma", "nf")
                ' Flag value 4 is the PDF Print annotation flag, so the stamp appears on printed
                ' output.
                annot.Flags = 4
                annot.SetAppearance(PdfName.N, T)
                stamper.AddAnnotation(annot, 1)
            End Using
            ' The stamper's output is rewrapped in a new stream so the upload reads the full byte
            ' array from the start.
            fs = New IO.MemoryStream(fs.ToArray)
            reader.Close()
            aPr.file_PDF = gridFS.UploadFromStream(aPr._id.ToString & "_decl_print.pdf", fs)
            aPr.delete = True
        End If
        ms.Close()
        fs.Close()
        pr.InsertOne(aPr)
    End Sub
    ''' <summary>
    ''' Here the label is built whenever firecip is set, and only the device name depends on A4200.
    ''' With thepr set, the first page is shrunk onto a strip theprmm millimetres tall. Otherwise,
    ''' the page is stamped as in print_decl, with a wider area.
    ''' </summary>
    Public Sub print_recip(ByVal myDe As oDe)
        If myDe.file_recip = Object0 Then Exit Sub
        Dim gridFS As New GridFSBucket(db)
        Dim pr = db.GetCollection(Of oPr)("pr")
        Dim fs As New IO.MemoryStream
        Dim ms As New IO.MemoryStream
        Dim aPr As New oPr With
                {._id = ObjectId.GenerateNewId,
                .file_PDF = myDe.file_recip,
                .srv = myPrintOnSrv,
                .usn = myUsername}
        Dim viitor As String = ""
        If mySet.firecip Then
            If Not myDe.firma.Contains("?") Then viitor = myDe.firma
            If viitor.Length > 30 Then viitor = viitor.Substring(0, 30)
            If myDe.tip = "A4200" AndAlso myDe.amef.Length >= 10 Then
                Dim num As String = getamefname(myDe.cui, myDe.amef.Substring(0, 10))
                If num <> "" Then
                    viitor += " - " & num
                End If
            End If
        End If
        If mySet.thepr Then
            ' The scale is theprmm / 75, capped at 1; for example, 60 mm gives 0.8. The strip
            ' height converts millimetres to points (about 2.835 points per mm), so 60 mm gives
            ' 170 points, and 595 points is A4 width.
            Dim kk As Single = Math.Min(mySet.theprmm / 75, 1)
            gridFS.DownloadToStream(myDe.file_recip, ms)
            Dim reader = New PdfReader(ms.ToArray)
            Dim dim0 As New Rectangle(595, Math.Round(mySet.theprmm * 2.835))
            Dim doc0 As New Document(dim0, 0, 0, 0, 0)
            Using wrt As PdfWriter = PdfWriter.GetInstance(doc0, fs)
                doc0.Open()
                Dim cb As PdfContentByte = wrt.DirectContent
                Dim page0 As PdfImportedPage = wrt.GetImportedPage(reader, 1)
                ' The page is drawn scaled by kk and shifted so its top ends 60·kk − 15 points
                ' above the strip. For an 842-point page at 0.8 in a 170-point strip, the y offset
                ' is about −470.6 and the top lands near 203, so about 33 points are cut off
                ' above. The lower part of the page falls below the strip.
                cb.AddTemplate(page0, kk, 0F, 0F, kk, 0F, dim0.Height - ((page0.Height - 60) * kk) - 15)
                If mySet.firecip AndAlso viitor <> "" Then
                    Dim bf = BaseFont.CreateFont(Environment.GetEnvironmentVariable("windir") & "\Fonts\" & "arial.ttf", BaseFont.IDENTITY_H, False)
                    cb.BeginText()
                    cb.SetFontAndSize(bf, 8)
                    ' The label is placed 12 points below the strip's top, at x = 40·kk rounded.
                    cb.SetTextMatrix(Math.Round(40 * kk), dim0.Height - 12)
                    cb.ShowText(viitor)
                    cb.EndText()
                End If
                doc0.Close()
            End Using
            fs = New IO.MemoryStream(fs.ToArray)
            reader.Close()
            ms = fs
        ElseIf mySet.firecip AndAlso viitor <> "" Then
            ' This branch downloads the receipt itself, because only the thepr branch has already
            ' filled ms.
            If ms.Length = 0 Then gridFS.DownloadToStream(myDe.file_recip, ms)
            Dim reader = New PdfReader(ms.ToArray)
            Using stamper As New PdfStamper(reader, fs, "\"c, True)
                Dim rect = New Rectangle(180, 805, 550, 828)
                Dim bf = BaseFont.CreateFont(Environment.GetEnvironmentVariable("windir") & "\Fonts\" & "arial.ttf", BaseFont.IDENTITY_H, False)
                Dim T As PdfTemplate = PdfTemplate.CreateTemplate(stamper.Writer, rect.Width, rect.Height)
                T.BeginText()
                T.SetFontAndSize(bf, 10)
                T.ShowTextAligned(PdfContentByte.ALIGN_LEFT, viitor, 10, 10, 0)
                T.EndText()
                Dim annot As PdfAnnotation = PdfAnnotation.CreateStamp(stamper.Writer, rect, "firma", "nf")
                annot.Flags = 4
                annot.SetAppearance(PdfName.N, T)
                stamper.AddAnnotation(annot, 1)
            End Using
            fs = New IO.MemoryStream(fs.ToArray)
            reader.Close()
        End If
        ' fs holds data only if one of the branches produced a new PDF. In that case the record
        ' points at the upload and is marked delete; otherwise it keeps pointing at the stored
        ' receipt.
        If fs.Length > 0 Then
            fs.Position = 0
            aPr.file_PDF = gridFS.UploadFromStream(aPr._id.ToString & "_recip_print.pdf", fs)
            aPr.delete = True
        End If
        ms.Close()
        fs.Close()
        pr.InsertOne(aPr)
    End Sub
    ''' <summary>
    ''' Creates a record for the stored SPV PDF as it is, without a copy and without setting delete.
    ''' </summary>
    Public Sub print_spv(ByVal mySp As oSp)
        If mySp.file_PDF = Object0 Then Exit Sub
        Dim pr = db.GetCollection(Of oPr)("pr")
        Dim fs As New IO.MemoryStream
        Dim ms As New IO.MemoryStream
        Dim aPr As New oPr With
                {._id = ObjectId.GenerateNewId,
                .file_PDF = mySp.file_PDF,
                .srv = myPrintOnSrv,
                .usn = myUsername}
        pr.InsertOne(aPr)
    End Sub
    ''' <summary>
    ''' Renders an invoice PDF from the stored XML through exml, uploads it, and creates a record
    ''' for that copy marked delete. An invoice without XML is skipped.
    ''' </summary>
    Public Sub print_factura(ByVal myFa As oFa)
        If myFa.file_XML = Object0 Then Exit Sub
        Dim gridFS As New GridFSBucket(db)
        Dim pr = db.GetCollection(Of oPr)("pr")
        Dim aPr As New oPr With
                {._id = ObjectId.GenerateNewId,
                .delete = True,
                .srv = myPrintOnSrv,
                .usn = myUsername}
        Dim myExml As New exml(myFa.file_XML, db)
        myExml.myFa = myFa
        myExml.buildFacturaPDF("")
        aPr.file_PDF = gridFS.UploadFromStream(myFa._id.ToString & "_factura.pdf", myExml.ms)
        myExml.ms.Close()
        pr.InsertOne(aPr)
    End Sub
    ''' <summary>
    ''' Works like print_factura, but renders the transport document through buildTransportPDF.
    ''' </summary>
    Public Sub print_transport(ByVal myTr As oTr)
        If myTr.file_XML = Object0 Then Exit Sub
        Dim gridFS As New GridFSBucket(db)
        Dim pr = db.GetCollection(Of oPr)("pr")
        Dim aPr As New oPr With
                {._id = ObjectId.GenerateNewId,
                .delete = True,
                .srv = myPrintOnSrv,
                .usn = myUsername}
        Dim myExml As New exml(myTr.file_XML, db)
        myExml.myTr = myTr
        myExml.buildTransportPDF("")
        aPr.file_PDF = gridFS.UploadFromStream(myTr._id.ToString & "_transport.pdf", myExml.ms)
        myExml.ms.Close()
        pr.InsertOne(aPr)
    End Sub
    ''' <summary>
    ''' Dialog4's fields are read here, before RunWorkerAsync, and passed as the worker argument
    ''' inside oF150. The address joins county, locality and street with ", ". f150_bw does the work
    ''' and f150_ready handles completion.
    ''' </summary>
    Public Sub f150_go(ByVal file As ObjectId)
        Dim aBw As New BackgroundWorker
        AddHandler aBw.DoWork, AddressOf f150_bw
        AddHandler aBw.RunWorkerCompleted, AddressOf f150_ready
        Dim myP As New oF150
        myP.confirmare = file
        myP.cif = Dialog4.fcif.Text
        myP.nume = Dialog4.fnume.Text
        myP.adresa = Dialog4.fjudet.Text & ", " & Dialog4.flocalitate.Text & ", " & Dialog4.fadresa.Text
        myP.reprezentant = Dialog4.freprezentant.Text
        myP.functie = Dialog4.ffunctie.Text
        aBw.RunWorkerAsync(myP)
    End Sub

End Class
